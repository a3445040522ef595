' Carries one page of a user gallery's media, together with the total result count, page number
' and page size. ThumbnailSize and DetailLevel start as Size110 and Base unless they are set.
Imports EVROVAN.Entities

Namespace Services.EventArgs
''' <summary>
''' Defines the event arguments for the GetUserGalleries Completed event.
''' </summary>
Public Class GetUserGalleryMediasCompletedEventArgs
    Inherits SessionIdEventArgsBase

    Public Property NumberOfResults As Integer
    Public Property MediaList As IEnumerable(Of Media)
    Public Property PageNumber As Integer
    Public Property MediaPerPage As Integer
    Public Property ThumbnailSize As SearchThumbnailSize = SearchThumbnailSize.Size110
    Public Property DetailLevel As SearchDetailLevel = SearchDetailLevel.Base

End Class
End Namespace
