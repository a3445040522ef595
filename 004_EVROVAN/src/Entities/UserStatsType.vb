Namespace Entities
''' <summary>
''' Types of User Statistics
''' </summary>
<Serializable()> _
Public Enum UserStatsType
    ''' <summary>
    ''' Unset User Statistic
    ''' </summary>
    All = 0

    ''' <summary>
    ''' Photos viewed by the member
    ''' </summary>
    MemberViewedPhotos = 1

    ''' <summary>
    ''' Photos downloaded by the member
    ''' </summary>
    MemberDownloadedPhotos = 2

    ''' <summary>
    ''' Photos bought by the member
    ''' </summary>
    MemberBoughtPhotos = 3

    ''' <summary>
    ''' Credits earned by the member
    ''' </summary>
    MemberEarnedCredits = 4
End Enum
End Namespace
