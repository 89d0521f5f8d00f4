' Tests of the program, run against the stand-in of stubs/ on a loopback port.
Public Class PaddleSdkTests

    Shared Sub New()
        Dim probe As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        probe.Start()
        Dim port = CType(probe.LocalEndpoint, Net.IPEndPoint).Port
        probe.Stop()
        PaddleServer.Start(port)
        Environment.SetEnvironmentVariable("PADDLE_SERVER", $"http://127.0.0.1:{port}/")
    End Sub

    ' Starts a request and waits for what it passes to its continuation.
    Private Shared Function Answer(Of T)(request As Action(Of Action(Of ApiResponse(Of T)))) As ApiResponse(Of T)
        ' SetResult is the continuation, so a second call would throw; the ten-second wait turns a
        ' continuation that is never called into a failed assertion, not a hung test.
        Dim answered As New Threading.Tasks.TaskCompletionSource(Of ApiResponse(Of T))
        request(AddressOf answered.SetResult)
        Assert.True(answered.Task.Wait(10000), "the continuation was not called")
        Return answered.Task.Result
    End Function

    Private Shared Function ProductParams(productId As String) As NameValueCollection
        Return New NameValueCollection From {{"vendor_id", "1000"}, {"product_id", productId}, {"api_key", "key"}}
    End Function

    <Fact>
    Sub Form1ShowsTheConfiguredProduct()
        Using form As New Form1
            form.Show()
            Dim until = Date.Now.AddSeconds(10)
            Do While form.ProductLabel.Text = "" AndAlso Date.Now < until
                Windows.Forms.Application.DoEvents()
            Loop
            Assert.Equal("Photo Tidy: 24.99 USD", form.ProductLabel.Text)
        End Using
    End Sub

    <Fact>
    Sub ApiRequestPassesTheProduct()
        Dim apiParams = ProductParams("500002")
        Dim response = Answer(Of PaddleProduct)(Sub(c) Call New PaddleApi().MakeApiRequestAsync("product/data", apiParams, c))
        Assert.True(response.Success)
        Assert.Equal("Photo Tidy Cloud", response.Response.ProductName)
        Assert.Equal(SubscriptionPlanType.Month, response.Response.SubscriptionPlanType)
        ' The request adds a uuid entry, the hashed machine name, to the caller's own collection.
        Assert.Equal(Cryptography.HashString(Environment.MachineName), apiParams("uuid"))
    End Sub

    <Fact>
    Sub ApiRequestErrorsReachTheContinuation()
        Dim api As New PaddleApi
        Dim unknown = Answer(Of PaddleProduct)(Sub(c) api.MakeApiRequestAsync("product/data", ProductParams("9"), c))
        Assert.False(unknown.Success)
        Assert.Equal("No product with id '9'", api.LastErrorMessage)

        ' A product object cannot read as an Integer, so the parse error reaches the continuation
        ' instead of being thrown.
        Dim unfit = Answer(Of Integer)(Sub(c) Call New PaddleApi().MakeApiRequestAsync("product/data", ProductParams("500001"), c))
        Assert.False(unfit.Success)
        Assert.IsType(Of JsonReaderException)(unfit.Exception)

        Dim server = Environment.GetEnvironmentVariable("PADDLE_SERVER")
        ' Nothing listens on loopback port 1, so the connection fails; Finally restores the
        ' address because later requests in this process read it.
        Environment.SetEnvironmentVariable("PADDLE_SERVER", "http://127.0.0.1:1/")
        Try
            Dim unreachable = Answer(Of PaddleProduct)(Sub(c) Call New PaddleApi().MakeApiRequestAsync("product/data", ProductParams("500001"), c))
            Assert.IsType(Of Net.WebException)(unreachable.Exception)
        Finally
            Environment.SetEnvironmentVariable("PADDLE_SERVER", server)
        End Try
    End Sub

    <Fact>
    Sub CheckoutApiRequestEncodesTheValues()
        Dim apiParams As New NameValueCollection From {{"product_ids", "500001,500002"}, {"coupon", "a b&c=d"}}
        Dim response = Answer(Of Dictionary(Of String, String))(Sub(c) Call New PaddleApi().MakeCheckoutApiRequestAsync("prices", apiParams, c))
        Assert.True(response.Success)
        Assert.Equal("a b&c=d", response.Response("coupon"))
        Assert.Equal("500001,500002", response.Response("product_ids"))
    End Sub

    <Fact>
    Sub PollForOrderReadsThePollUrl()
        Dim api As New PaddleApi
        ' The body comes back as unparsed JSON text; a blank checkout id gives an empty string.
        Assert.Equal("{""checkout_id"":""chk-1"",""state"":""unpaid""}", api.PollForOrder("chk-1"))
        Assert.Equal("", api.PollForOrder(" "))
    End Sub

    <Fact>
    Sub UrlManagerBuildsTheUrls()
        Dim urls = UrlManager.Instance
        Assert.Equal("https://pay.paddle.com/checkout/500001", urls.GetCheckoutPageUrl("500001"))
        Assert.Equal("https://cdn.paddle.com/sdk/checkout.html?vendor_id=1000&application_name=App&bundle_identifier=app.bundle&application_version=1.2&sdk_version=3.0&sdk_platform=windows&passthrough_base64=true",
                     urls.GetPaddleSdkInitialPageUrl("1000", "App", "app.bundle", "1.2", "3.0"))
        Assert.Equal("https://checkout.paddle.com/api/1.0/order?checkout_id=chk-1", urls.GetCheckoutCompleterPollUrl("chk-1"))
    End Sub

    <Fact>
    Sub CryptographyRoundTripsAndHashes()
        Dim data = "licence data ✓ " & New String("x"c, 100)
        ' The ✓ takes three UTF-8 bytes and the x's lengthen the text, so the round trip covers
        ' multibyte, longer input.
        Assert.Equal(data, Cryptography.DecryptData(Cryptography.EncryptData(data, "secret"), "secret"))
        Assert.Equal("900150983cd24fb0d6963f7d28e17f72", Cryptography.HashString("abc"))
    End Sub

    <Fact>
    Sub ProductFileDataCopiesEveryFieldThroughJson()
        Dim product As New PaddleProduct
        Dim i = 0
        ' Values come from the position i: strings get their own name, dates day i, booleans
        ' alternate and numbers get i. Enums get i through Integer, since ChangeType cannot target
        ' an enum; a date property past position 31 would throw.
        For Each p In GetType(PaddleProduct).GetProperties()
            i += 1
            If p.PropertyType Is GetType(String) Then
                p.SetValue(product, p.Name)
            ElseIf p.PropertyType Is GetType(Date) Then
                p.SetValue(product, New Date(2026, 1, i))
            ElseIf p.PropertyType Is GetType(Boolean) Then
                p.SetValue(product, i Mod 2 = 0)
            Else
                p.SetValue(product, Convert.ChangeType(i, If(p.PropertyType.IsEnum, GetType(Integer), p.PropertyType)))
            End If
        Next
        ' GetProperty gives Nothing for a ProductFileData property missing from PaddleProduct, so
        ' such a property fails the test rather than being skipped.
        Dim data = JsonConvert.DeserializeObject(Of ProductFileData)(JsonConvert.SerializeObject(CType(product, ProductFileData)))
        For Each p In GetType(ProductFileData).GetProperties()
            Assert.Equal(GetType(PaddleProduct).GetProperty(p.Name).GetValue(product), p.GetValue(data))
        Next
    End Sub
End Class
