' Shared completion data: a success flag, an Error with code and message, and the caller's
' UserState object.
Namespace Services.EventArgs

    Public Class BaseCompletedEventArgs
        Inherits System.EventArgs

        Public Property Result As Boolean
        Public Property [Error] As [Error]
        Public Property UserState As Object
    End Class

End Namespace
