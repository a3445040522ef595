Namespace Entities
''' <summary>
''' represents the gallery thumbnail size
''' </summary>
<Serializable()> _
Public Enum GalleryThumbnailSize
    Size110 = 0
    Size160 = 1
    Size400 = 2
End Enum
End Namespace
