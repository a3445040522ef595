' Turns a UserStatsType into its text code: ALL for All, and one code each for bought, downloaded,
' earned and viewed.
Namespace Entities

    <Serializable()> _
    Public NotInheritable Class UserStatsTypes
        Private Sub New()
        End Sub

        Public Shared Function GetTypeString(type As UserStatsType) As String
            Select Case type
                ' As in the time-range mapper, type.All reads the enum constant through the
                ' parameter, so the match is against a fixed member.
                Case type.All
                    Return All
                Case type.MemberBoughtPhotos
                    Return MemberBoughtPhotos
                Case type.MemberDownloadedPhotos
                    Return MemberDownloadedPhotos
                Case type.MemberEarnedCredits
                    Return MemberEarnedCredits
                Case type.MemberViewedPhotos
                    Return MemberViewedPhotos
                ' Any value outside the five listed members, such as an undefined integer cast to
                ' the enum, throws.
                Case Else
                    Throw New InvalidOperationException("Invalid type")
            End Select
        End Function

        ''' <summary>
        ''' The four member codes have the same names as the four data sets of UserAdvancedStats;
        ''' ALL has no such set.
        ''' </summary>
        Public Shared ReadOnly Property MemberViewedPhotos As String
            Get
                Return "VIEW"
            End Get
        End Property

        Public Shared ReadOnly Property MemberDownloadedPhotos As String
            Get
                Return "DOWNLOAD"
            End Get
        End Property

        Public Shared ReadOnly Property MemberBoughtPhotos As String
            Get
                Return "BUY"
            End Get
        End Property

        Public Shared ReadOnly Property MemberEarnedCredits As String
            Get
                Return "EARN"
            End Get
        End Property

        Public Shared ReadOnly Property All As String
            Get
                Return "ALL"
            End Get
        End Property
    End Class

End Namespace
