Namespace Entities
''' <summary>
''' All types of gallery
''' </summary>
<Serializable()> _
Public Enum GalleryType
    ''' <summary>
    ''' Sets the upper particular Lightbox
    ''' </summary>
    Lightbox = 0

    ''' <summary>
    ''' Sets the Folder/gallery level
    ''' </summary>
    Folder = 1

    ''' <summary>
    ''' Unset Gallery
    ''' </summary>
    Unknown = 999
End Enum
End Namespace
