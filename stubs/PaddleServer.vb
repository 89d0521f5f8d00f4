' A plain stand-in for the sales service that PaddleApi and UrlManager call, not the service itself:
' it answers on 127.0.0.1 at the port given as its argument, and the program reaches it through PADDLE_SERVER.
Public Module PaddleServer

    ' The catalogue: a one-off product and a subscription, by ProductId.
    ReadOnly Catalogue As New Dictionary(Of String, Object) From {
        {"500001", New With {.ProductId = "500001", .ProductName = "Photo Tidy", .VendorName = "Example Vendor", .BasePrice = 29.99D,
            .CurrentPrice = 24.99D, .DiscountPercent = 16.67D, .Currency = "USD", .ProductType = "OneOff"}},
        {"500002", New With {.ProductId = "500002", .ProductName = "Photo Tidy Cloud", .VendorName = "Example Vendor", .BasePrice = 4.99D,
            .CurrentPrice = 4.99D, .Currency = "EUR", .ProductType = "Subscription", .TrialType = "TimeLimited", .TrialLength = 14,
            .RecurringBasePrice = 4.99D, .SubscriptionPlanLength = 1, .SubscriptionPlanType = "Month"}}
    }

    Sub Main(args As String())
        Start(CInt(args(0)))
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

    Sub Start(port As Integer)
        Dim listener As New HttpListener
        listener.Prefixes.Add($"http://127.0.0.1:{port}/")
        listener.Start()
        Call New Threading.Thread(Sub()
                                      Do
                                          Answer(listener.GetContext())
                                      Loop
                                  End Sub) With {.IsBackground = True}.Start()
    End Sub

    Private Sub Answer(context As HttpListenerContext)
        Dim path = context.Request.Url.AbsolutePath
        Dim query = Values(context.Request.Url.Query.TrimStart("?"c))
        Dim answer As Object = Nothing
        If path = "/3.2/tools/list" Then
            answer = New With {.success = True}
        ElseIf path.StartsWith("/3.2/") Then
            Dim id = Values(New IO.StreamReader(context.Request.InputStream).ReadToEnd()).FirstOrDefault(Function(v) v.Key = "product_id").Value
            Dim product As Object = Nothing
            If Catalogue.TryGetValue(If(id, ""), product) Then
                answer = New With {.success = True, .response = product}
            Else
                answer = New With {.success = False, .error = New With {.message = $"No product with id '{id}'"}}
            End If
        ElseIf path.StartsWith("/api/2.0/") Then
            ' Each /api/2.0/ path sends the query's own names and values back as its response,
            ' while the sales service carries out the request and answers with its result.
            answer = New With {.success = True, .response = query}
        ElseIf path = "/api/1.0/order" Then
            ' The order state is always unpaid here, whatever the checkout, while the sales
            ' service reports whether that checkout has been paid.
            answer = New With {.checkout_id = query("checkout_id"), .state = "unpaid"}
        Else
            context.Response.StatusCode = 404
        End If
        Using writer As New IO.StreamWriter(context.Response.OutputStream)
            writer.Write(JsonConvert.SerializeObject(answer))
        End Using
    End Sub

    ' The names and values of a query or a posted form.
    Private Function Values(encoded As String) As Dictionary(Of String, String)
        Return encoded.Split({"&"c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(pair) pair.Split({"="c}, 2)).
            ToDictionary(Function(pair) WebUtility.UrlDecode(pair(0)), Function(pair) WebUtility.UrlDecode(pair.ElementAtOrDefault(1)))
    End Function
End Module
