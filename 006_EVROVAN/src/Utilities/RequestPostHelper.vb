Namespace Utilities
    ''' <summary>
    ''' Builds the form bodies of the REST POST requests.
    ''' </summary>
    Friend NotInheritable Class RequestPostHelper

        ''' <summary>
        ''' The private constructor prevents instances, since every member is Shared.
        ''' </summary>
        Private Sub New()
        End Sub

        Public Shared Function GetLoginUserPost(ByVal username As String, ByVal password As String) As String
            ' Both values are percent-encoded by Uri.EscapeDataString, so an & or = inside a
            ' password cannot start a new field. For example, user "a&b" with password "x y" gives
            ' "login=a%26b&pass=x%20y".
            Return String.Format("login={0}&pass={1}", Uri.EscapeDataString(username), Uri.EscapeDataString(password))
        End Function

        Public Shared Function CreateUserGalleryPost(ByVal galleryName As String) As String
            ' A Nothing name makes Uri.EscapeDataString throw ArgumentNullException, unlike
            ' ContentPost, which tests for it.
            Return String.Format("name={0}", Uri.EscapeDataString(galleryName))
        End Function

        Public Shared Function DeleteUserGalleryPost(ByVal galleryId As String) As String
            ' As in CreateUserGalleryPost, a Nothing id throws here rather than being left out.
            Return String.Format("id={0}", Uri.EscapeDataString(galleryId))
        End Function

        Public Shared Function AddToUserGalleryPost(ByVal contentId As Integer, ByVal galleryId As String) As String
            ' The add, remove and three move methods all return the same text from ContentPost, so
            ' the body alone does not tell these operations apart.
            Return ContentPost(contentId, galleryId)
        End Function

        Public Shared Function RemoveFromUserGalleryPost(ByVal contentId As Integer, ByVal galleryId As String) As String
            Return ContentPost(contentId, galleryId)
        End Function

        Public Shared Function MoveUpMediaInUserGalleryPost(ByVal mediaId As Integer, ByVal galleryId As String) As String
            Return ContentPost(mediaId, galleryId)
        End Function

        Public Shared Function MoveDownMediaInUserGalleryPost(ByVal mediaId As Integer, ByVal galleryId As String) As String
            Return ContentPost(mediaId, galleryId)
        End Function

        Public Shared Function MoveMediaToTopInUserGalleryPost(ByVal mediaId As Integer, ByVal galleryId As String) As String
            Return ContentPost(mediaId, galleryId)
        End Function

        ''' <summary>content_id, and id only when a gallery is named (none is the root gallery).</summary>
        Private Shared Function ContentPost(ByVal contentId As Integer, ByVal galleryId As String) As String
            ' Content id 42 with gallery "g 1" gives "content_id=42&id=g%201". With Nothing or ""
            ' the result is just "content_id=42".
            Return String.Format("content_id={0}", contentId) & If(String.IsNullOrEmpty(galleryId), "", "&id=" & Uri.EscapeDataString(galleryId))
        End Function
    End Class
End Namespace
