' Turns a UserStatsDatePeriod into the text code held by one of the shared properties. GetString
' does the mapping, and callers can also read the properties directly. The codes are literal
' strings such as MAX or 1J, and the class does not interpret them.
Namespace Entities

    <Serializable()> _
    Public NotInheritable Class UserStatsDatePeriods
        ''' <summary>
        ''' The private constructor blocks instances, so only the shared members are used.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Maps All and the seven listed periods to codes. A null period matches no Case, because
        ''' comparing Nothing gives no match, so it throws like any unlisted value.
        ''' </summary>
        Public Shared Function GetString(period As UserStatsDatePeriod?) As String
            ' Every Case is a distinct value, so their order does not matter; a new enum member
            ' needs its own Case, or it falls to Case Else and throws.
            Select Case period
                Case UserStatsDatePeriod.All
                    Return All
                Case UserStatsDatePeriod.OneDay
                    Return OneDay
                Case UserStatsDatePeriod.OneMonth
                    Return OneMonth
                Case UserStatsDatePeriod.OneWeek
                    Return OneWeek
                Case UserStatsDatePeriod.ThreeDays
                    Return ThreeDays
                Case UserStatsDatePeriod.TwoDays
                    Return TwoDays
                Case UserStatsDatePeriod.Yesterday
                    Return Yesterday
                Case UserStatsDatePeriod.Today
                    ' Today here names this class's own property, which takes precedence over the
                    ' Visual Basic Today function, so the result is the code text and not the
                    ' current date.
                    Return Today
                Case Else
                    Throw New InvalidOperationException("Invalid period")
            End Select
        End Function

        Public Shared ReadOnly Property All As String
            Get
                Return "MAX"
            End Get
        End Property

        Public Shared ReadOnly Property Today As String
            Get
                Return "NOWDATE"
            End Get
        End Property

        Public Shared ReadOnly Property Yesterday As String
            Get
                Return "YESTDATE"
            End Get
        End Property

        Public Shared ReadOnly Property OneDay As String
            Get
                Return "1J"
            End Get
        End Property

        Public Shared ReadOnly Property TwoDays As String
            Get
                Return "2J"
            End Get
        End Property

        Public Shared ReadOnly Property OneMonth As String
            Get
                Return "1M"
            End Get
        End Property

        Public Shared ReadOnly Property OneWeek As String
            Get
                Return "1S"
            End Get
        End Property

        Public Shared ReadOnly Property ThreeDays As String
            Get
                Return "3J"
            End Get
        End Property
    End Class

End Namespace
