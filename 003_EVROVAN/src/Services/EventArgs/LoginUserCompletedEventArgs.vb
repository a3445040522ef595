' Adds a Username string to the SessionId inherited from SessionIdEventArgsBase.
Namespace Services.EventArgs
    Public Class LoginUserCompletedEventArgs
        Inherits SessionIdEventArgsBase
        Public Property Username() As String
    End Class
End Namespace
