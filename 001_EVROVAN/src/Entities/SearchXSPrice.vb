' Serializable price filter with All at 0 and two price bounds.
Namespace Entities
<System.SerializableAttribute()> _
Public Enum SearchXSPrice
	All = 0
	EqualsTo1 = 1
	LessThan2 = 2
End Enum
End Namespace
