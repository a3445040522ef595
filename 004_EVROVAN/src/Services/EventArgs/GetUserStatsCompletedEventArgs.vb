Imports EVROVAN.Entities

Namespace Services.EventArgs
''' <summary>
''' Defines the event arguments for the GetUserStatsCompleted event.
''' </summary>
Public Class GetUserStatsCompletedEventArgs
    Inherits SessionIdEventArgsBase

    ''' <summary>
    ''' Only UserStats is added here; the session id and error come from the base classes.
    ''' </summary>
    Public Property UserStats As UserStats

End Class
End Namespace
