Namespace Entities
''' <summary>
''' Represents Shutterstock and Telrolin Gallery
''' </summary>
<Serializable>
Public Class Gallery
Inherits EntityBase(Of String)

    Public Sub New()
        [Type] = GalleryType.Unknown
    End Sub

    ''' <summary>
    ''' Gets or Sets the Number of Images in Gallery
    ''' </summary>
    Public Property NumberOfImages As Integer

    ''' <summary>
    ''' Gets or Sets the Thumbnail of Image in Gallery (Just shutterstock for now)
    ''' </summary>
    Public Property Thumbnail As Image

    ''' <summary>
    ''' Gets or Sets the Type of Gallery
    ''' </summary>
    Public Property [Type] As GalleryType


End Class
End Namespace
