' Serializable kind of member statistic requested, with All as 0.
Namespace Entities
<System.SerializableAttribute()> _
Public Enum UserStatsType
	All = 0
	MemberViewedPhotos = 1
	MemberDownloadedPhotos = 2
	MemberBoughtPhotos = 3
	MemberEarnedCredits = 4
End Enum
End Namespace
