' Declares no members, so it carries only the SessionId and the base members.
Namespace Services.EventArgs
    Public Class LogoutUserCompletedEventArgs
        Inherits SessionIdEventArgsBase
    End Class
End Namespace
