Option Explicit On
Imports System.Collections.Specialized
Imports Newtonsoft.Json

''' <summary>
''' Sends requests through one shared PaddleWebClient and reports each outcome to a continuation as
''' an ApiResponse; LastErrorMessage keeps the last failure message parsed from a body.
''' </summary>
Class PaddleApi


    Property LastErrorMessage As String


    ''' <summary>
    ''' Makes an async API request to the Paddle v3 backend.
    ''' Passes an ApiResponse of type T with the Response of type T to the continuation.
    ''' </summary>
    Public Sub MakeApiRequestAsync(Of T)(endpoint As String, apiParams As NameValueCollection, continuation As Action(Of ApiResponse(Of T)))
        ' Starts as a failure result; only transport or start-up errors return it, while parsed
        ' responses are built by the Process methods.
        Dim value As ApiResponse(Of T) = New ApiResponse(Of T)() With {
            .Success = False
        }
        ' Each Add appends to the caller's collection, so reusing one collection for a second call
        ' puts two values under the same key, which NameValueCollection joins with a comma.
        If apiParams IsNot Nothing Then apiParams.Add("language", System.Threading.Thread.CurrentThread.CurrentUICulture.Name)
        If apiParams IsNot Nothing Then apiParams.Add("system_os_version", System.Environment.OSVersion.Version.ToString())
        If apiParams IsNot Nothing Then apiParams.Add("system_os", "windows")
        If apiParams IsNot Nothing Then apiParams.Add("uuid", Form1.DI.GetDeviceIdentifier())
        If apiParams IsNot Nothing Then apiParams.Add("requesting_sdk_version", System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString())

        Dim url = "https://v3.paddleapi.com/3.2/" & endpoint
        Try
            Dim jsonData As String
            ' Runs after this method has returned, so exceptions thrown inside it are outside this
            ' Try; a transport error goes to the continuation with Success False, otherwise the
            ' body is routed by endpoint.
            AddHandler pwc.UploadValuesCompleted, Sub(o As Object, e As Net.UploadValuesCompletedEventArgs)
                                                      If e.Error IsNot Nothing Then value.Exception = e.Error : continuation(value) : Return
                                                      jsonData = e?.Result?.AsString()
                                                      If endpoint = "tools/list" Then
                                                          ProcessAnalyticsResponse(Of T)(jsonData, continuation)
                                                      Else
                                                          ProcessApiResponse(Of T)(jsonData, continuation)
                                                      End If
                                                  End Sub
            pwc.UploadValuesAsync(New Uri(url), "POST", apiParams, continuation)
        Catch exception As PaddleException
            Throw
        Catch wex As Net.WebException
            value.Exception = wex
            continuation(value)
        Catch ex As Exception
            value.Exception = ex
            continuation(value)
        End Try
    End Sub
    Private pwc As New PaddleWebClient
    ''' <summary>
    ''' Makes an async API request to the Paddle Checkout backend.
    ''' Passes an ApiResponse of type T with the Response of type T to the continuation.
    ''' </summary>
    Public Sub MakeCheckoutApiRequestAsync(Of T)(endpoint As String, apiParams As NameValueCollection, continuation As Action(Of ApiResponse(Of T)))
        Dim value As ApiResponse(Of T) = New ApiResponse(Of T)() With {
            .Success = False
        }

        ' apiParams must not be Nothing because Count is read before the Try. For endpoint x with
        ' a=1 and b=2 the URL ends in api/2.0/x?a=1&b=2; values pass through UrlEncode, keys are
        ' appended as they are.
        Dim url = "https://checkout.paddle.com/api/2.0/" & endpoint
        If apiParams.Count > 0 Then
            url &= "?" & String.Join("&", apiParams.AllKeys.Select(Function(a) a & "=" & UrlEncode(apiParams(a))).ToArray)
        End If

        Try
            Dim jsonData As String
            ' Like the upload handler this runs after the method returns, and the downloaded
            ' string goes straight to ProcessCheckoutApiResponse.
            AddHandler pwc.DownloadStringCompleted, Sub(o As Object, e As Net.DownloadStringCompletedEventArgs)
                                                        If e.Error IsNot Nothing Then value.Exception = e.Error : continuation(value) : Return
                                                        jsonData = e?.Result
                                                        ProcessCheckoutApiResponse(Of T)(jsonData, continuation)
                                                    End Sub
            pwc.DownloadStringAsync(New Uri(url), Nothing)
        Catch exception As PaddleException
            Throw
        Catch wex As Net.WebException
            value.Exception = wex
            continuation(value)
        Catch ex As Exception
            value.Exception = ex
            continuation(value)
        End Try
    End Sub


    ''' <summary>
    ''' Parses the body as an ApiResponse(Of T), records Error.Message when Success is False, and
    ''' passes the result on. A failure body with no error object makes that read throw, so the
    ''' caller receives the failure result carrying the exception.
    ''' </summary>
    Public Function ProcessApiResponse(Of T)(result As String, continuation As Action(Of ApiResponse(Of T))) As ApiResponse(Of T)
        Dim value As ApiResponse(Of T) = New ApiResponse(Of T)() With {
            .Success = False
        }
        Dim p = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(result)
        Try
            Dim apiResult = JsonConvert.DeserializeObject(Of ApiResponse(Of T))(result)

            If Not apiResult.Success Then
                Me.LastErrorMessage = apiResult.Error.Message
            End If
            continuation(apiResult)
            Return apiResult
        Catch ex As Exception
            value.Exception = ex
            continuation(value)
            Return value
        End Try
    End Function

    ''' <summary>
    ''' Used for tools/list: returns a success result without reading result or calling
    ''' continuation.
    ''' </summary>
    Public Function ProcessAnalyticsResponse(Of T)(result As String, continuation As Action(Of ApiResponse(Of T))) As ApiResponse(Of T)
        Dim value As ApiResponse(Of T) = New ApiResponse(Of T)() With {
            .Success = True
        }
        Return value
    End Function


    ''' <summary>
    ''' Same parsing as ProcessApiResponse but with no Try, so a parse failure or a failure body
    ''' without an error object propagates out of the download handler instead of reaching the
    ''' continuation.
    ''' </summary>
    Public Function ProcessCheckoutApiResponse(Of T)(result As String, continuation As Action(Of ApiResponse(Of T))) As ApiResponse(Of T)
        Dim apiResult = JsonConvert.DeserializeObject(Of ApiResponse(Of T))(result)

        If Not apiResult.Success Then
            Me.LastErrorMessage = apiResult.Error.Message
        End If
        continuation(apiResult)
        Return apiResult
    End Function


    ''' <summary>
    ''' Blocks while reading the poll URL and returns the whole body as text; when IsNullOrBlank
    ''' holds for the id no request is made, and read failures are rethrown. For id abc the URL ends
    ''' in checkout_id=abc, with the id unencoded.
    ''' </summary>
    Public Function PollForOrder(transactionId As String) As String
        Dim result As String = String.Empty
        If transactionId.IsNullOrBlank() Then
            Return String.Empty
        End If
        Dim pollUrl = UrlManager.Instance.GetCheckoutCompleterPollUrl(transactionId)
        Try
            Using stream As System.IO.Stream = pwc.OpenRead(pollUrl)
                result = (New System.IO.StreamReader(stream)).ReadToEnd()
            End Using
            Return result
        Catch ex As Exception
            Throw
        End Try

    End Function
End Class
