' Serializable choice of three thumbnail sizes, numbered 0 to 2.
Namespace Entities
<System.SerializableAttribute()> _
Public Enum SearchThumbnailSize
	Size30 = 0
	Size110 = 1
	Size400 = 2
End Enum
End Namespace
