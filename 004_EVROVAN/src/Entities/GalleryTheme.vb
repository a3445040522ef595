Namespace Entities
    ''' <summary>
    ''' Mapped by AutoMapper from the seasonal galleries JSON array, then cached.
    ''' </summary>
    <Serializable()> _
    Public Class GalleryTheme
        Inherits EntityBase(Of Integer)

        Public Property Thumbnail As Image
        Public Property Galleries As IEnumerable(Of Gallery)
    End Class
End Namespace
