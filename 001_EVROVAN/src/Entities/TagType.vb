' Serializable tag kind, Used or Searched, chosen in tag requests.
Namespace Entities
<System.SerializableAttribute()> _
Public Enum TagType
	Used = 0
	Searched = 1
End Enum
End Namespace
