Option Explicit On
Imports Newtonsoft.Json.Linq

Class ApiResponse(Of T)
    Inherits ApiResponseDetails
    Property Response As T
End Class

''' <summary>
''' Success and Error come from the parsed JSON body; Exception is set locally when the request or
''' parsing fails.
''' </summary>
Class ApiResponseDetails
    Property Success As Boolean
    Property [Error] As ApiError
    Property Exception As Exception
End Class

Class ApiError
    Property Message As String
End Class
