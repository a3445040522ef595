' Serializable duration filter with All at 0 and four second ranges.
Namespace Entities
<System.SerializableAttribute()> _
Public Enum SearchVideoDuration
	All = 0
	From0To10Seconds = 1
	From10To20Seconds = 2
	From20To30Seconds = 3
	MoreThan30Seconds = 4
End Enum
End Namespace
