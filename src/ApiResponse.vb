Option Explicit On
Imports Newtonsoft.Json.Linq

Class ApiResponse(Of T)
    Inherits ApiResponsedetails
    Property Response As T
End Class
