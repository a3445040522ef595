' Groups four statistics data sets for one member: bought, viewed and downloaded photos, and
' earned credits.
Namespace Entities

    <Serializable()> _
    Public Class UserAdvancedStats
        Public Property MemberBoughtPhotos As UserAdvancedStatsData
        Public Property MemberViewedPhotos As UserAdvancedStatsData
        Public Property MemberDownloadedPhotos As UserAdvancedStatsData
        Public Property MemberEarnedCredits As UserAdvancedStatsData
    End Class

End Namespace
