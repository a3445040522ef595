' Lets callers reorder media in a user gallery over XML-RPC, either by moving an item down or by
' moving it to the top. The to-top operation has a blocking form, which returns True or throws,
' and a Begin/callback form, which reports through a completion event. The async path packs the
' session id, media id, gallery id and caller state into a tuple when the call starts. The
' callback unpacks that tuple, finishes the call on the proxy that issued it, and raises the
' matching event with Result and Error filled in. Both to-top forms first attach the session id as
' a cookie on the shared user proxy.
#Region "Imports"

Imports System.Diagnostics.Contracts
Imports EVROVAN.Entities
Imports EVROVAN.Services.Interfaces
Imports EVROVAN.Services.EventArgs
Imports EVROVAN.Exceptions
Imports EVROVAN.XmlRpc.Interfaces

#End Region

Namespace Services.Implementations.XmlRpc
Partial Public Class PartnerService
    Inherits BaseService
    Implements Interfaces.IPartnerService


#Region "MoveDownMediaInUserGallery"

        ''' <summary>
        ''' Completion handler for the move-down call. It rebuilds all context from the async result
        ''' instead of from fields, so several calls can be in flight at once without sharing state.
        ''' </summary>
        Private Sub MoveDownMediaInUserGalleryCallBack(ByVal asr As IAsyncResult)

            Dim res As CookComputing.XmlRpc.XmlRpcAsyncResult = CType(asr, CookComputing.XmlRpc.XmlRpcAsyncResult)
            ' ClientProtocol is the proxy instance that issued the Begin call, so End is called on
            ' the same object.
            Dim proxy As EVROVAN.XmlRpc.Interfaces.IUser = CType(res.ClientProtocol, EVROVAN.XmlRpc.Interfaces.IUser)
            ' The tuple layout is session id, media id, gallery id, user state. These casts sit
            ' before the Try, so an unexpected AsyncState throws InvalidCastException out of the
            ' callback and no event is raised.
            Dim aState As Tuple(Of String, Integer, String, Object) = CType(res.AsyncState, Tuple(Of String, Integer, String, Object))


            Try
                ' A server fault comes back from the End call as an XmlRpcFaultException and is
                ' reported through the event with Result False. Other exceptions are reported
                ' with their message.
                proxy.EndMoveDownMediaInUserGallery(asr)
                ' On success Error is Nothing and Result is True; the original arguments are
                ' echoed back so a handler can tell which request finished.
                OnMoveDownMediaInUserGalleryCompleted(New MoveDownMediaInUserGalleryCompletedEventArgs() _
                                                                        With {.Error = Nothing,
                                                                              .Result = True,
                                                                              .UserState = aState.Item4,
                                                                              .SessionId = aState.Item1,
                                                                              .GalleryId = aState.Item3,
                                                                              .MediaId = aState.Item2})

            Catch ex As CookComputing.XmlRpc.XmlRpcFaultException

                OnMoveDownMediaInUserGalleryCompleted(New MoveDownMediaInUserGalleryCompletedEventArgs() _
                                                                        With {.Error = AutoMapper.Mapper.Map(Of CookComputing.XmlRpc.XmlRpcFaultException, [Error])(ex),
                                                                              .Result = False,
                                                                              .GalleryId = aState.Item3,
                                                                              .UserState = aState.Item4,
                                                                              .SessionId = aState.Item1,
                                                                              .MediaId = aState.Item2})

            Catch ex As Exception

                ' Any failure other than a server fault gets an empty Code and only the exception
                ' message, so handlers cannot branch on a code for these.
                OnMoveDownMediaInUserGalleryCompleted(New MoveDownMediaInUserGalleryCompletedEventArgs() _
                                                                        With {.Error = New [Error] With {.Code = "", .Message = ex.Message},
                                                                              .Result = False,
                                                                              .GalleryId = aState.Item3,
                                                                              .UserState = aState.Item4,
                                                                              .SessionId = aState.Item1,
                                                                              .MediaId = aState.Item2})

            End Try


        End Sub

        ''' <summary>
        ''' Raised from inside the completion callback, so handlers run on whatever thread completes
        ''' the call.
        ''' </summary>
        Public Event MoveDownMediaInUserGalleryCompleted As IPartnerService.MoveDownMediaInUserGalleryCompletedEventHandler Implements IPartnerService.MoveDownMediaInUserGalleryCompleted


        ''' <summary>
        ''' RaiseEvent does nothing when no handler is attached; being Protected, derived classes
        ''' can raise it too.
        ''' </summary>
        Protected Sub OnMoveDownMediaInUserGalleryCompleted(ByVal e As MoveDownMediaInUserGalleryCompletedEventArgs)

            RaiseEvent MoveDownMediaInUserGalleryCompleted(Me, e)

        End Sub


#End Region

#Region "MoveMediaToTopInUserGallery"

        'Member of: userProxy
        'Authentication: Creator

        ''' <summary>
        ''' Moves a media at the top of the list in a user gallery
        ''' </summary>
        ''' <param name="sessionId">the user's session ID.</param>
        ''' <param name="mediaId">the ID of the media to move top. If a media is locked, this method will unlock the gallery, move media and lock it again.</param>
        ''' <param name="galleryId"> The ID of the gallery. If not specified, the gallery will be automatically retrieved via search engine using the media ID</param>
        ''' <returns>Boolean True</returns>
        ''' <remarks>If the gallery has less than 2 media, the method returns an error 44 : Cannot change order in a gallery with less than 2 media
        ''' If the gallery is empty, the method returns an error 41: Empty gallery in argument
        ''' You can only move media in your own user gallery. So, if the user is not the gallery owner, the API returns error 45
        ''' </remarks>
    Public Function MoveMediaToTopInUserGallery(ByVal sessionId As String, _
                                                ByVal mediaId As Integer,
                                                ByVal galleryId As String) As Boolean Implements IPartnerService.MoveMediaToTopInUserGallery

        ' With contract checking enabled, a null or empty session id throws ArgumentNullException
        ' before any network work; a whitespace-only id still passes.
        Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(sessionId), "SessionId must be not null.")

        ' Stays False unless the remote call returns without throwing, so False is only returned
        ' when ManageException returns instead of throwing.
        Dim ret = False

        Try

            ' The session travels both as the PHPSESSID cookie and as an explicit argument; the
            ' cookie goes into the container of the proxy shared by this service, so it remains
            ' there for later calls.
            UserProxy.CookieContainer.Add(New Net.Cookie("PHPSESSID", sessionId, "/", ".telrolin.com"))

            ' A Nothing gallery id is sent as an empty string, since XML-RPC has no null value.
            UserProxy.MoveMediaToTopInUserGallery(Authentication, sessionId, mediaId, If(galleryId Is Nothing, String.Empty, galleryId))
            ret = True


        Catch ex As Exception
            ' An ill-formed XML response is treated as a bad session token. It is rethrown as the
            ' domain exception with Code "21", wrapping the original, and bypasses
            ' ManageException.
            If TypeOf (ex) Is CookComputing.XmlRpc.XmlRpcIllFormedXmlException Then

                Throw New TelrolinException("Invalid Session Token", ex) With {.Code = "21"}
            End If

            ' Every other failure, server faults included, goes to ManageException; if that
            ' returns, the method returns False.
            ManageException(ex)

        End Try

        Return ret
    End Function

        Public Sub MoveMediaToTopInUserGalleryAsync(ByVal sessionId As String,
                                                    ByVal mediaId As Integer,
                                                    ByVal galleryId As String,
                                                    ByVal userState As Object) Implements IPartnerService.MoveMediaToTopInUserGalleryAsync



            ' Same precondition as the blocking form. A failure here is thrown to the caller, not
            ' reported through the event.
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(sessionId), "SessionId must be not null.")

            Try

                UserProxy.CookieContainer.Add(New Net.Cookie("PHPSESSID", sessionId, "/", ".telrolin.com"))

                ' The state tuple keeps galleryId as given, possibly Nothing, while the request
                ' carries an empty string. The callback echoes the tuple back, so the event args
                ' show the caller's own value.
                UserProxy.BeginMoveMediaToTopInUserGallery(Authentication, sessionId, mediaId, If(galleryId Is Nothing, String.Empty, galleryId), AddressOf MoveMediaToTopInUserGalleryCallBack, New Tuple(Of String, Integer, String, Object)(sessionId, mediaId, galleryId, userState))

            Catch ex As CookComputing.XmlRpc.XmlRpcFaultException

                ' A fault raised while starting the call is reported through the same completion
                ' event, synchronously on the caller's thread. Any other exception from this
                ' block, such as a CookieException, propagates to the caller instead.
                OnMoveMediaToTopInUserGalleryCompleted(New MoveMediaToTopInUserGalleryCompletedEventArgs() _
                                                                        With {.Error = AutoMapper.Mapper.Map(Of CookComputing.XmlRpc.XmlRpcFaultException, [Error])(ex),
                                                                              .Result = False,
                                                                              .UserState = userState,
                                                                               .GalleryId = galleryId,
                                                                              .SessionId = sessionId,
                                                                              .MediaId = mediaId})
            End Try

        End Sub


        ''' <summary>
        ''' Completion handler for the to-top call, with the same shape as the move-down one. Its
        ''' casts also run before the Try, so a bad AsyncState throws with no event.
        ''' </summary>
        Private Sub MoveMediaToTopInUserGalleryCallBack(ByVal asr As IAsyncResult)

            Dim res As CookComputing.XmlRpc.XmlRpcAsyncResult = CType(asr, CookComputing.XmlRpc.XmlRpcAsyncResult)
            Dim proxy As EVROVAN.XmlRpc.Interfaces.IUser = CType(res.ClientProtocol, EVROVAN.XmlRpc.Interfaces.IUser)
            Dim aState As Tuple(Of String, Integer, String, Object) = CType(res.AsyncState, Tuple(Of String, Integer, String, Object))

            Try
                ' End rethrows whatever error the remote call produced, which is why it sits
                ' inside the Try ahead of the success event.
                proxy.EndMoveMediaToTopInUserGallery(asr)
                OnMoveMediaToTopInUserGalleryCompleted(New MoveMediaToTopInUserGalleryCompletedEventArgs() _
                                                                        With {.Error = Nothing,
                                                                              .Result = True,
                                                                               .UserState = aState.Item4,
                                                                              .SessionId = aState.Item1,
                                                                              .GalleryId = aState.Item3,
                                                                              .MediaId = aState.Item2})

            Catch ex As CookComputing.XmlRpc.XmlRpcFaultException

                ' The fault is converted to the Error entity through AutoMapper, so a mapping from
                ' XmlRpcFaultException to Error must be configured before any callback runs.
                OnMoveMediaToTopInUserGalleryCompleted(New MoveMediaToTopInUserGalleryCompletedEventArgs() _
                                                                        With {.Error = AutoMapper.Mapper.Map(Of CookComputing.XmlRpc.XmlRpcFaultException, [Error])(ex),
                                                                              .Result = False,
                                                                              .GalleryId = aState.Item3,
                                                                              .UserState = aState.Item4,
                                                                              .SessionId = aState.Item1,
                                                                              .MediaId = aState.Item2})

            Catch ex As Exception

                ' Non-fault failures keep only the message, with an empty Code, matching the
                ' move-down callback.
                OnMoveMediaToTopInUserGalleryCompleted(New MoveMediaToTopInUserGalleryCompletedEventArgs() _
                                                                        With {.Error = New [Error] With {.Code = "", .Message = ex.Message},
                                                                              .Result = False,
                                                                              .GalleryId = aState.Item3,
                                                                              .UserState = aState.Item4,
                                                                              .SessionId = aState.Item1,
                                                                              .MediaId = aState.Item2})

            End Try


        End Sub

        ''' <summary>
        ''' Carries the result, the echoed arguments and the caller's user state for both the
        ''' Begin-time fault path and the callback.
        ''' </summary>
        Public Event MoveMediaToTopInUserGalleryCompleted As IPartnerService.MoveMediaToTopInUserGalleryCompletedEventHandler Implements IPartnerService.MoveMediaToTopInUserGalleryCompleted


        ''' <summary>
        ''' Called from both the Async method and the callback, so a handler may run on the caller's
        ''' thread or on the completing one.
        ''' </summary>
        Protected Sub OnMoveMediaToTopInUserGalleryCompleted(ByVal e As MoveMediaToTopInUserGalleryCompletedEventArgs)

            RaiseEvent MoveMediaToTopInUserGalleryCompleted(Me, e)

        End Sub


#End Region

End Class
End Namespace
