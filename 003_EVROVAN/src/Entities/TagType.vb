' Tag kinds, Used 0 and Searched 1, chosen through the tagType argument of GetTags.
Namespace Entities
<Serializable()>
Public Enum TagType

    Used
    Searched

End Enum
End Namespace
