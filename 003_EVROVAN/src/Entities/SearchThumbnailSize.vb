' Three thumbnail sizes, passed as the thumbnailSize argument of the media calls.
Namespace Entities
<Serializable()>
Public Enum SearchThumbnailSize
    Size30
    Size110
    Size400
End Enum
End Namespace
