' Carries one UserAdvancedStats beside Type and Range settings and an inherited SessionId; Period,
' StartDate and EndDate are nullable, so each may be Nothing.
Imports EVROVAN.Entities

Namespace Services.EventArgs
    Public Class GetUserAdvancedStatsCompletedEventArgs
        Inherits SessionIdEventArgsBase
        Public Property UserStats() As UserAdvancedStats
        Public Property Type() As UserStatsType
        Public Property Range() As UserStatsTimeRange
        Public Property Period() As UserStatsDatePeriod?
        Public Property StartDate() As Date?
        Public Property EndDate() As Date?
    End Class
End Namespace
