' Turns a nullable UserStatsDatePeriod into a lowercase string code through GetString. Each code
' is also exposed as a shared read-only property, so callers and GetString share one spelling per
' code. The private constructor leaves only the shared members usable.
Imports EVROVAN.Entities

Namespace Entities
<Serializable()> _
Public NotInheritable Class UserStatsDatePeriods
    Private Sub New()
        ' Cannot instantiate this class 
    End Sub

    Public Shared ReadOnly Property All As String
        Get
            Return "all"
        End Get
    End Property

    Public Shared ReadOnly Property Today As String
        Get
            Return "today"
        End Get
    End Property

    Public Shared ReadOnly Property Yesterday As String
        Get
            Return "yesterday"
        End Get
    End Property

    Public Shared ReadOnly Property OneDay As String
        Get
            Return "one_day"
        End Get
    End Property

    Public Shared ReadOnly Property TwoDays As String
        Get
            Return "two_days"
        End Get
    End Property

    Public Shared ReadOnly Property OneMonth As String
        Get
            Return "one_month"
        End Get
    End Property

    Public Shared ReadOnly Property OneWeek As String
        Get
            Return "one_week"
        End Get
    End Property

    Public Shared ReadOnly Property ThreeDays As String
        Get
            Return "three_days"
        End Get
    End Property

    ''' <summary>
    ''' Each listed enum member maps to the property of the same name. For example,
    ''' UserStatsDatePeriod.TwoDays gives "two_days".
    ''' </summary>
    Public Shared Function GetString(ByVal period As UserStatsDatePeriod?) As String

        ' A missing period gives String.Empty, which is kept apart from "all". Callers can
        ' therefore tell "no period given" from "every period".
        If period.HasValue Then

            Select Case period.Value
                Case UserStatsDatePeriod.OneDay
                    Return OneDay

                Case UserStatsDatePeriod.OneMonth
                    Return OneMonth

                Case UserStatsDatePeriod.OneWeek
                    Return OneWeek

                Case UserStatsDatePeriod.ThreeDays
                    Return ThreeDays

                Case UserStatsDatePeriod.Today
                    Return Today

                Case UserStatsDatePeriod.TwoDays
                    Return TwoDays

                Case UserStatsDatePeriod.Yesterday
                    Return Yesterday

                ' Any value not matched above falls through to "all". This includes an integer
                ' cast to the enum that names no defined member.
                Case Else
                    Return All

            End Select

        Else
            Return String.Empty
        End If

    End Function

End Class
End Namespace
