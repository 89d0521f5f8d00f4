Option Explicit On

' The WebClient that PaddleApi sends its requests with. Where the environment variable
' PADDLE_SERVER is set, each request goes to that server with the same path and query.
Class PaddleWebClient
    Inherits Net.WebClient

    Protected Overrides Function GetWebRequest(address As Uri) As Net.WebRequest
        Dim server = Environment.GetEnvironmentVariable("PADDLE_SERVER")
        If Not server.IsNullOrBlank() Then address = New Uri(New Uri(server), address.PathAndQuery)
        Return MyBase.GetWebRequest(address)
    End Function
End Class

Module Extensions
    <Runtime.CompilerServices.Extension>
    Function GetBytes(data As String) As Byte()
        Return Text.Encoding.UTF8.GetBytes(data)
    End Function

    <Runtime.CompilerServices.Extension>
    Function AsString(data As Byte()) As String
        Return Text.Encoding.UTF8.GetString(data)
    End Function

    <Runtime.CompilerServices.Extension>
    Function AsHexString(data As Byte()) As String
        Return String.Concat(data.Select(Function(b) b.ToString("x2")))
    End Function

    <Runtime.CompilerServices.Extension>
    Function IsNullOrBlank(data As String) As Boolean
        Return String.IsNullOrWhiteSpace(data)
    End Function
End Module
