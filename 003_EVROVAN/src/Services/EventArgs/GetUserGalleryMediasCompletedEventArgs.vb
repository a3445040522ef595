' Carries a Media sequence with NumberOfResults, PageNumber and MediaPerPage integers and an
' inherited SessionId; nothing here checks that these values agree.
Imports EVROVAN.Entities

Namespace Services.EventArgs
    Public Class GetUserGalleryMediasCompletedEventArgs
        Inherits SessionIdEventArgsBase
        Public Property NumberOfResults() As Integer
        Public Property MediaList() As IEnumerable(Of Media)
        Public Property PageNumber() As Integer
        Public Property MediaPerPage() As Integer
    End Class
End Namespace
