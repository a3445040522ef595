' Turns a UserStatsType into a lowercase string code through GetTypeString. Each code is exposed
' as a shared read-only property, and the private constructor leaves only shared members usable.
' The value "all" matches the "all" code in UserStatsDatePeriods, but the two are separate
' properties.
Imports EVROVAN.Entities

Namespace Entities
<Serializable()> _
Public NotInheritable Class UserStatsTypes
    Private Sub New()
        ' Cannot instantiate this class 
    End Sub

    Public Shared ReadOnly Property MemberViewedPhotos As String
        Get
            Return "member_viewed_photos"
        End Get
    End Property

    Public Shared ReadOnly Property MemberDownloadedPhotos As String
        Get
            Return "member_downloaded_photos"
        End Get
    End Property

    Public Shared ReadOnly Property MemberBoughtPhotos As String
        Get
            Return "member_bought_photos"
        End Get
    End Property

    Public Shared ReadOnly Property MemberEarnedCredits As String
        Get
            Return "member_earned_credits"
        End Get
    End Property


    ''' <summary>
    ''' No Case in GetTypeString names this value directly. It is reached only through the Case Else
    ''' fallback.
    ''' </summary>
    Public Shared ReadOnly Property All As String
        Get
            Return "all"
        End Get
    End Property

    Public Shared Function GetTypeString(ByVal type As UserStatsType) As String
        Select Case type
            Case UserStatsType.MemberBoughtPhotos
                Return MemberBoughtPhotos

            Case UserStatsType.MemberDownloadedPhotos
                Return MemberDownloadedPhotos

            Case UserStatsType.MemberEarnedCredits
                Return MemberEarnedCredits

            Case UserStatsType.MemberViewedPhotos
                Return MemberViewedPhotos

            ' Every value not matched above returns "all". This includes an integer cast to the
            ' enum that names no defined member.
            Case Else
                Return All
        End Select
    End Function

End Class
End Namespace
