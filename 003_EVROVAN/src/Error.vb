''' <summary>
''' Pairs an error code with a message; the brackets escape the keyword Error.
''' </summary>
Public Class [Error]
    Public Property Code As String
    Public Property Message As String
End Class
