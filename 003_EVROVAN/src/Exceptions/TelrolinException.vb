' Application exception that carries a string Code in addition to its message.
Namespace Exceptions
    Public Class TelrolinException
        Inherits ApplicationException

        Public Property Code As String
    End Class
End Namespace
