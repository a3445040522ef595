' Gallery kinds: Lightbox is 0, Folder is 1, and Unknown is fixed at 999.
Namespace Entities
<Serializable()>
Public Enum GalleryType

    Lightbox
    Folder
    Unknown = 999

End Enum
End Namespace
