' User statistics kinds, All (0) through MemberEarnedCredits (4), passed as type.
Namespace Entities
<Serializable()>
Public Enum UserStatsType
    All
    MemberViewedPhotos
    MemberDownloadedPhotos
    MemberBoughtPhotos
    MemberEarnedCredits
End Enum
End Namespace
