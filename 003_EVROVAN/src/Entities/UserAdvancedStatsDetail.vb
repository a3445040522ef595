' Defines a row of a value and a year, with subclasses that add a quarter, month text, week, or
' day and month numbers.
Namespace Entities

    <Serializable()> _
    Public MustInherit Class UserAdvancedStatsDetail
        Public Property Value As Double
        Public Property Year As Integer
    End Class

    <Serializable()> Public Class UserAdvancedStatsYearDetail
        Inherits UserAdvancedStatsDetail

    End Class

    <Serializable()> Public Class UserAdvancedStatsQuarterDetail
        Inherits UserAdvancedStatsDetail

        Property Quarter As Integer
    End Class

    <Serializable()> Public Class UserAdvancedStatsMonthDetail
        Inherits UserAdvancedStatsDetail

        Property Month As String
    End Class

    <Serializable()> Public Class UserAdvancedStatsWeekDetail
        Inherits UserAdvancedStatsDetail

        Property Week As Integer
    End Class

    <Serializable()> Public Class UserAdvancedStatsDayDetail
        Inherits UserAdvancedStatsDetail

        Property Day As Integer
        Property Month As Integer

        ''' <summary>
        ''' Builds the date from Year, Month and Day on every read and never yields Nothing; an
        ''' out-of-range part throws ArgumentOutOfRangeException, for example Month 2 with Day 30,
        ''' or the zeros of a row whose fields were never set.
        ''' </summary>
        ReadOnly Property [Date] As Date?
            Get
                Return New Date(Year, Month, Day)
            End Get
        End Property
    End Class

End Namespace
