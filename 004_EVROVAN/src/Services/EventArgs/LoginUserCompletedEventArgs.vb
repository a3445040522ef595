Namespace Services.EventArgs
''' <summary>
''' Defines the event arguments for the LoginUserCompleted event
''' </summary>
Public Class LoginUserCompletedEventArgs
    Inherits SessionIdEventArgsBase

    ''' <summary>
    ''' Username is added beside the inherited SessionId.
    ''' </summary>
    Public Property Username As String


End Class
End Namespace
