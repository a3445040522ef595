' Serializable time grouping, Day through Year, for advanced stats requests.
Namespace Entities
<System.SerializableAttribute()> _
Public Enum UserStatsTimeRange
	Day = 0
	Week = 1
	Month = 2
	Quarter = 3
	Year = 4
End Enum
End Namespace
