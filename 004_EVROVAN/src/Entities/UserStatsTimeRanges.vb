' Turns a UserStatsTimeRange into a lowercase string code through GetString. Each code is also a
' shared read-only property, and the private constructor leaves only shared members usable. Unlike
' the date period, the range is not nullable, so there is no empty-string result.
Imports EVROVAN.Entities

Namespace Entities
<Serializable()> _
Public NotInheritable Class UserStatsTimeRanges

    Private Sub New()
        ' Cannot instantiate this class 
    End Sub

    Public Shared ReadOnly Property Day As String
        Get
            Return "day"
        End Get
    End Property

    Public Shared ReadOnly Property Week As String
        Get
            Return "week"
        End Get
    End Property

    Public Shared ReadOnly Property Month As String
        Get
            Return "month"
        End Get
    End Property

    Public Shared ReadOnly Property Quarter As String
        Get
            Return "quarter"
        End Get
    End Property

    Public Shared ReadOnly Property Year As String
        Get
            Return "year"
        End Get
    End Property

    Public Shared Function GetString(ByVal type As UserStatsTimeRange) As String
        Select Case type
            Case UserStatsTimeRange.Day
                Return Day

            Case UserStatsTimeRange.Week
                Return Week

            Case UserStatsTimeRange.Month
                Return Month

            Case UserStatsTimeRange.Quarter
                Return Quarter

            ' Year is also the fallback, so any unmatched value returns "year". For example, an
            ' integer cast to the enum outside its members gives "year", never an error.
            Case Else
                Return Year
        End Select
    End Function

End Class
End Namespace
