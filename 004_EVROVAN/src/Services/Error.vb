Namespace Services
''' <summary>
''' A plain code and message pair carried by the completed-event arguments; it is not thrown like
''' TelrolinException.
''' </summary>
Public Class [Error]

    Public Property Code() As String

    Public Property Message() As String

End Class
End Namespace
