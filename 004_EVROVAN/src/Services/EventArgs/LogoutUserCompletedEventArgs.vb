Namespace Services.EventArgs
''' <summary>
''' Defines the event arguments for the LogoutUserCompleted event
''' </summary>
Public Class LogoutUserCompletedEventArgs
    Inherits SessionIdEventArgsBase

End Class
End Namespace
