Namespace Entities
''' <summary>
''' Types of Time Range
''' </summary>
<Serializable()> _
Public Enum UserStatsTimeRange
    ''' <summary>
    ''' Select a one day time range
    ''' </summary>
    Day = 0

    ''' <summary>
    ''' Select a one week time range
    ''' </summary>
    Week = 1

    ''' <summary>
    ''' Select a one month time range
    ''' </summary>
    Month = 2

    ''' <summary>
    ''' Select a one three months time range
    ''' </summary>
    Quarter = 3

    ''' <summary>
    ''' Select a one year time range
    ''' </summary>
    Year = 4
End Enum
End Namespace
