Imports EVROVAN.Services.Interfaces
Imports EVROVAN.Entities
Imports EVROVAN.Services.EventArgs
Imports AutoMapper
Imports EVROVAN.Utilities
Imports EVROVAN.Json


Namespace Services.Implementations.Rest
Partial Public Class PartnerService
    Inherits BaseService
    Implements IPartnerService

#Region " Events "

    ''' <summary>
    ''' Event with the method MoveDownMediaInUserGalleryAsync has completed.
    ''' </summary>
    ''' <remarks></remarks>
    Public Event MoveDownMediaInUserGalleryCompleted As IPartnerService.MoveDownMediaInUserGalleryCompletedEventHandler Implements IPartnerService.MoveDownMediaInUserGalleryCompleted
    ''' <summary>
    ''' Event with the method MoveMediaToTopInUserGalleryAsync has completed.
    ''' </summary>
    ''' <remarks></remarks>
    Public Event MoveMediaToTopInUserGalleryCompleted As IPartnerService.MoveMediaToTopInUserGalleryCompletedEventHandler Implements IPartnerService.MoveMediaToTopInUserGalleryCompleted

#End Region

#Region " MoveDownMediaInUserGallery "

    ''' <summary>
    ''' Callback to the method MoveDownMediaInUserGalleryAsync.
    ''' </summary>
    ''' <param name="responseString"></param>
    ''' <param name="ex"></param>
    ''' <param name="stateObject"></param>
    ''' <remarks></remarks>
    Private Sub MoveDownMediaInUserGalleryAsyncCallback(ByVal responseString As String, ByVal ex As Exception, _
                                                        ByVal stateObject As Object)
        ' The cast relies on the tuple order built by the request: session id, media id, gallery
        ' id, user state. Swapping the two String items would not fail here; it would silently
        ' exchange SessionId and GalleryId.
        Dim state As Tuple(Of String, Integer, String, Object) = stateObject
        If ex Is Nothing Then
            ' Success means only that no exception arrived. responseString is never read, so the
            ' server's reply body does not affect Result.
            Dim result As New MoveDownMediaInUserGalleryCompletedEventArgs With _
           {.Error = Nothing, _
             .SessionId = state.Item1, _
             .UserState = state.Item4, _
             .Result = True, _
            .GalleryId = state.Item3, _
            .MediaId = state.Item2}
            OnMoveDownMediaInUserGalleryCompleted(result)
        Else
            ' Only web errors become a completion event with Result False. Any other exception is
            ' rethrown, and subscribers get no event for that call.
            If TypeOf ex Is Net.WebException Then
                Dim webException As Net.WebException = ex
                Dim result As New MoveDownMediaInUserGalleryCompletedEventArgs With _
                {.Error = CreateErrorFromWebException(webException), _
                  .SessionId = state.Item1, _
                  .UserState = state.Item4, _
                  .Result = False, _
                 .GalleryId = state.Item3, _
                 .MediaId = state.Item2}
                OnMoveDownMediaInUserGalleryCompleted(result)
            Else
                ' This propagates to whatever invoked the callback, not to the caller of the Async
                ' method.
                Throw ex
            End If
        End If
    End Sub

    ''' <summary>
    ''' Raises the MoveDownMediaInUserGalleryCompleted event
    ''' </summary>
    ''' <param name="e">Event data</param>
    ''' <remarks></remarks>
    Protected Sub OnMoveDownMediaInUserGalleryCompleted(ByVal e As MoveDownMediaInUserGalleryCompletedEventArgs)

        ' RaiseEvent does nothing when no handler is attached, so an outcome with no subscriber is
        ' dropped.
        RaiseEvent MoveDownMediaInUserGalleryCompleted(Me, e)

    End Sub

#End Region

#Region " MoveMediaToTopInUserGallery "

    ''' <summary>
    ''' Moves the media to the top place in the User's gallery.
    ''' </summary>
    ''' <param name="sessionId">The session ID to use for the request.</param>
    ''' <param name="mediaId">The ID of the media that is to be moved to the top.</param>
    ''' <param name="galleryId">The ID of the gallery in which the media is to be moved.</param>
    ''' <param name="userState">User state object, which will get passed back in the callback.</param>
    ''' <remarks></remarks>
    Public Sub MoveMediaToTopInUserGalleryAsync(ByVal sessionId As String, ByVal mediaId As Integer, ByVal galleryId As String, ByVal userState As Object) Implements IPartnerService.MoveMediaToTopInUserGalleryAsync


        Try
            ' The tuple order must match the reads in MoveMediaToTopInUserGalleryAsyncCallback.
            ' The POST body carries the media and gallery ids, and the session id is passed
            ' separately.
            _Requester.GetResponseAsync(RequestUrlHelper.MoveMediaToTopInUserGalleryUrl(), sessionId, AddressOf MoveMediaToTopInUserGalleryAsyncCallback, New Tuple(Of String, Integer, String, Object)(sessionId, mediaId, galleryId, userState), "POST", RequestPostHelper.MoveMediaToTopInUserGalleryPost(mediaId, galleryId))
        Catch ex As Exception
            ' A web error thrown while starting the request is reported through the same event as
            ' a late failure. Handlers may run before this method returns.
            If TypeOf ex Is Net.WebException Then
                Dim webException As Net.WebException = ex
                Dim result As New MoveMediaToTopInUserGalleryCompletedEventArgs With {.Error = CreateErrorFromWebException(webException), .SessionId = sessionId, .Result = False, .UserState = userState, .GalleryId = galleryId, .MediaId = mediaId}
                OnMoveMediaToTopInUserGalleryCompleted(result)
            Else
                ' A bare Throw keeps the original stack trace.
                Throw
            End If
        End Try


    End Sub

    ''' <summary>
    ''' Callback to the method MoveMediaToTopInUserGalleryAsync.
    ''' </summary>
    ''' <param name="responseString"></param>
    ''' <param name="ex"></param>
    ''' <param name="stateObject"></param>
    ''' <remarks></remarks>
    Private Sub MoveMediaToTopInUserGalleryAsyncCallback(ByVal responseString As String, ByVal ex As Exception, _
                                                         ByVal stateObject As Object)
        Dim state As Tuple(Of String, Integer, String, Object) = stateObject
        ' As with moving down, success rests only on ex being Nothing.
        If ex Is Nothing Then ' Success!
            Dim result As New MoveMediaToTopInUserGalleryCompletedEventArgs With _
            {.Error = Nothing, _
              .SessionId = state.Item1, _
              .UserState = state.Item4, _
              .Result = True, _
             .GalleryId = state.Item3, _
             .MediaId = state.Item2}
            OnMoveMediaToTopInUserGalleryCompleted(result)
        Else
            ' Non-web exceptions skip the event and are rethrown below.
            If TypeOf ex Is Net.WebException Then
                Dim webException As Net.WebException = ex
                Dim result As New MoveMediaToTopInUserGalleryCompletedEventArgs With _
                {.Error = CreateErrorFromWebException(webException), _
                  .SessionId = state.Item1, _
                  .UserState = state.Item4, _
                  .Result = False, _
                 .GalleryId = state.Item3, _
            .MediaId = state.Item2}
                OnMoveMediaToTopInUserGalleryCompleted(result)
            Else
                Throw ex
            End If
        End If
    End Sub

    ''' <summary>
    ''' Raises the MoveMediaToTopInUserGalleryCompleted event
    ''' </summary>
    ''' <param name="e">MoveMediaToTopInUserGalleryCompletedEventArgs object.</param>
    ''' <remarks></remarks>
    Protected Sub OnMoveMediaToTopInUserGalleryCompleted(ByVal e As MoveMediaToTopInUserGalleryCompletedEventArgs)

        RaiseEvent MoveMediaToTopInUserGalleryCompleted(Me, e)

    End Sub

#End Region

End Class
End Namespace
