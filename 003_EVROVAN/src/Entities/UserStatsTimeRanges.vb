' Turns a UserStatsTimeRange into the text code of the matching shared property, and throws for
' any value it does not list.
Namespace Entities

    <Serializable()> _
    Public NotInheritable Class UserStatsTimeRanges
        Private Sub New()
        End Sub

        Public Shared Function GetString(type As UserStatsTimeRange) As String
            Select Case type
                ' type.Day reads the enum constant through the parameter, so each Case compares
                ' the argument with a fixed member and not with itself.
                Case type.Day
                    ' Day, Week, Month, Quarter and Year here resolve to this class's properties,
                    ' not to the Visual Basic date functions with the same names, so they return
                    ' text codes.
                    Return Day
                Case type.Week
                    Return Week
                Case type.Month
                    Return Month
                Case type.Quarter
                    Return Quarter
                Case type.Year
                    Return Year
                Case Else
                    Throw New InvalidOperationException("Invalid type")
            End Select
        End Function

        Public Shared ReadOnly Property Day As String
            Get
                Return "DAY"
            End Get
        End Property

        Public Shared ReadOnly Property Week As String
            Get
                Return "WEEK"
            End Get
        End Property

        Public Shared ReadOnly Property Month As String
            Get
                Return "MONTH"
            End Get
        End Property

        Public Shared ReadOnly Property Quarter As String
            Get
                Return "QUARTER"
            End Get
        End Property

        Public Shared ReadOnly Property Year As String
            Get
                Return "YEAR"
            End Get
        End Property
    End Class

End Namespace
