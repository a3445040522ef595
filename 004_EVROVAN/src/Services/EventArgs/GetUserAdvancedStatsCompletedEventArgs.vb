Imports EVROVAN.Entities

Namespace Services.EventArgs
''' <summary>
''' Defines the event arguments for the GetUserAdvancedStatsCompleted event.
''' </summary>
Public Class GetUserAdvancedStatsCompletedEventArgs
    Inherits SessionIdEventArgsBase

    Public Property UserStats As UserAdvancedStats
    Public Property Type As UserStatsType
    Public Property Range As UserStatsTimeRange
    ''' <summary>
    ''' Period, StartDate and EndDate are nullable. A missing Period maps to an empty string in
    ''' UserStatsDatePeriods.GetString.
    ''' </summary>
    Public Property Period As UserStatsDatePeriod?
    Public Property StartDate As DateTime?
    Public Property EndDate As DateTime?


End Class
End Namespace
