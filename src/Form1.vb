''' <summary>
''' When the form loads, it asks the sales API for the product named in the application settings. It
''' shows that product's name, current price and currency in ProductLabel, or why the request
''' failed; the Paddle field keeps the settings and, on success, the product.
''' </summary>
Public Class Form1

    Friend Shared ReadOnly Property DI As New DeviceIdentifier

    Private ReadOnly Paddle As New Paddle(ConfigurationManager.AppSettings("ApiKey"), ConfigurationManager.AppSettings("VendorId"), ConfigurationManager.AppSettings("ProductId"))
    Private ReadOnly Api As New PaddleApi

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim apiParams As New NameValueCollection From {{"vendor_id", Paddle.VendorId}, {"product_id", Paddle.ProductId}, {"api_key", Paddle.ApiKey}}
        Api.MakeApiRequestAsync(Of PaddleProduct)("product/data", apiParams,
            Sub(response)
                If response.Success Then
                    Paddle.Product = response.Response
                    ProductLabel.Text = $"{Paddle.Product.ProductName}: {Paddle.Product.CurrentPrice} {Paddle.Product.Currency}"
                ElseIf response.Exception IsNot Nothing Then
                    ProductLabel.Text = response.Exception.Message
                Else
                    ProductLabel.Text = Api.LastErrorMessage
                End If
            End Sub)
    End Sub
End Class

' Identifies this machine to the API: the MD5 of its name.
Class DeviceIdentifier
    Function GetDeviceIdentifier() As String
        Return Cryptography.HashString(Environment.MachineName)
    End Function
End Class
