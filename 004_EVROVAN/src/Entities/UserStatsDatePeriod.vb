Namespace Entities
''' <summary>
''' Types of Date Period
''' </summary>
<Serializable()> _
Public Enum UserStatsDatePeriod
    ''' <summary>
    ''' All time period
    ''' </summary>
    All = 0

    ''' <summary>
    ''' Today's period
    ''' </summary>
    Today = 1

    ''' <summary>
    ''' Yesterday's period
    ''' </summary>
    Yesterday = 2

    ''' <summary>
    ''' Substract one day from today
    ''' </summary>
    OneDay = 3

    ''' <summary>
    ''' Substract two days from today
    ''' </summary>
    TwoDays = 4

    ''' <summary>
    ''' Substract three days from today
    ''' </summary>
    ThreeDays = 5

    ''' <summary>
    ''' Substract one week from today
    ''' </summary>
    OneWeek = 6

    ''' <summary>
    ''' Substract one month from today
    ''' </summary>
    OneMonth = 7
End Enum
End Namespace
