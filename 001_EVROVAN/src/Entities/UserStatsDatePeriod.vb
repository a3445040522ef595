' Serializable preset period for advanced user stats, All being 0.
Namespace Entities
<System.SerializableAttribute()> _
Public Enum UserStatsDatePeriod
	All = 0
	Today = 1
	Yesterday = 2
	OneDay = 3
	TwoDays = 4
	ThreeDays = 5
	OneWeek = 6
	OneMonth = 7
End Enum
End Namespace
