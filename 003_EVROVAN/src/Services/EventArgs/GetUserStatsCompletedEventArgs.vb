' Carries one UserStats beside the SessionId inherited from SessionIdEventArgsBase.
Imports EVROVAN.Entities

Namespace Services.EventArgs
    Public Class GetUserStatsCompletedEventArgs
        Inherits SessionIdEventArgsBase
        Public Property UserStats() As UserStats
    End Class
End Namespace
