Imports EVROVAN.Entities

Namespace Services.EventArgs
''' <summary>
''' Defines the event arguments for the GetSeasonalGalleriesCompleted event.
''' </summary>
Public Class GetSeasonalGalleriesCompletedEventArgs
    Inherits BaseCompletedEventArgs

    Public Property GalleryThemes As IEnumerable(Of GalleryTheme)
    Public Property LanguageId As Integer
    Public Property ThemeId As Integer?
    Public Property ThumbnailSize As GalleryThumbnailSize

End Class
End Namespace
