' Wraps the user proxy's XML-RPC gallery calls: listing a gallery's media page by page, creating a
' gallery and deleting one. Each has a blocking form and an async form that starts a request and
' reports back through a completion event. Before each remote call the session id is added to the
' proxy's cookie container as a PHPSESSID cookie, and the shared Authentication value and the
' session id are passed along. Media listings go through a cache keyed by method name,
' Authentication and every paging argument. The blocking method, the async starter and its
' callback all read and write that same key.
Imports System.Diagnostics.Contracts
Imports AutoMapper
Imports CookComputing.XmlRpc
Imports EVROVAN.Entities
Imports EVROVAN.Exceptions
Imports EVROVAN.Extensions
Imports EVROVAN.Services.EventArgs
Imports EVROVAN.Services.Interfaces
Imports EVROVAN.XmlRpc.Interfaces

Namespace Services.Implementations.XmlRpc

    Partial Public Class PartnerService
        Inherits BaseService
        Implements IPartnerService

        ''' <summary>
        ''' XML-RPC client used for every gallery call here. It must be set before any method runs,
        ''' because each remote call first reads its CookieContainer. That container belongs to the
        ''' proxy, so a session cookie added by one call stays there for later calls.
        ''' </summary>
        Protected Property UserProxy As IUser

#Region "Get User Galleries"

        ''' <summary>
        ''' Raises GetUserGalleriesCompleted with this service as sender, so handlers receive the
        ''' same arguments the caller built.
        ''' </summary>
        Protected Sub OnGetUserGalleriesCompleted(e As GetUserGalleriesCompletedEventArgs)
            RaiseEvent GetUserGalleriesCompleted(Me, e)
        End Sub

#End Region

#Region "GetUserGalleryMedias"

        ''' <summary>
        ''' Returns one page of a gallery's media and, through the ByRef numberOfResults, the total
        ''' count the server reports. The result comes from the cache when an entry exists,
        ''' otherwise from the proxy. With the defaults (page 1, 32 per page, Size110, Base), a
        ''' first call reaches the server and a repeat call with the same arguments is answered from
        ''' the cache.
        ''' </summary>
        Public Function GetUserGalleryMedias(ByVal sessionId As String,
                                             ByVal galleryId As String,
                                             ByRef numberOfResults As Integer,
                                             Optional ByVal pageNumber As Integer = 1,
                                             Optional ByVal mediaPerPage As Integer = 32,
                                             Optional ByVal thumbnailSize As SearchThumbnailSize = SearchThumbnailSize.Size110,
                                             Optional ByVal detailLevel As SearchDetailLevel = SearchDetailLevel.Base) As IEnumerable(Of Media) Implements IPartnerService.GetUserGalleryMedias

            ' When contracts are enforced, a failing condition throws the named exception type. An
            ' empty session id is rejected the same as Nothing.
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(sessionId),
                                                        "SessionId must be not null.")
            ' Pages are 1-based, so 0 and negative numbers are refused before any cache or network
            ' access.
            Contract.Requires(Of ArgumentException)(pageNumber > 0,
                                                    "PageNumber must be grater then 0")
            ' Page size must lie in 1..64 inclusive: 64 passes, 65 and 0 fail.
            Contract.Requires(Of ArgumentException)((mediaPerPage > 0 And mediaPerPage <= 64),
                                                    "MediaPerPAge must be between 1 and 64")

            ' Stays Nothing if ManageException returns without throwing, so callers can get
            ' Nothing back on failure.
            Dim result As IEnumerable(Of Media) = Nothing

            Try
                ' The key order here (Authentication, sessionId, galleryId, pageNumber,
                ' mediaPerPage, thumbnailSize, detailLevel) must match the order used by
                ' SetResultInCache below and by the async callback, or entries would never be
                ' shared.
                Dim tempResult = Me.GetResultFromCache(Of Tuple(Of IEnumerable(Of Media), Integer))("GetUserGalleryMedias",
                                                                                                        Me.Authentication,
                                                                                                        sessionId,
                                                                                                        galleryId,
                                                                                                        pageNumber,
                                                                                                        mediaPerPage,
                                                                                                        thumbnailSize,
                                                                                                        detailLevel)

                ' A cache hit fills both the media list and the count. A miss leaves result
                ' Nothing and numberOfResults untouched until the server call sets it.
                If (tempResult IsNot Nothing) Then
                    result = tempResult.Item1
                    numberOfResults = tempResult.Item2
                End If

                ' This test also covers a cached entry whose media list is Nothing, which sends
                ' the request to the server again.
                If result Is Nothing Then
                    ' The session cookie must be in place before the request, because the server
                    ' receives the session through it as well as through the sessionId argument.
                    Me.UserProxy.CookieContainer.Add(New System.Net.Cookie("PHPSESSID", sessionId, "/", ".telrolin.com"))

                    ' The proxy takes its own thumbnail type, so the entity enum is converted
                    ' first. The Global prefix makes the lookup start at the root, so this
                    ' enclosing XmlRpc namespace is not picked. A Nothing galleryId is sent as an
                    ' empty string. Base detail is sent as 0 and any other level as 1.
                    Dim struct As XmlRpcStruct = Me.UserProxy.GetUserGalleryMedias(Me.Authentication,
                                                                                   sessionId,
                                                                                   pageNumber,
                                                                                   mediaPerPage,
                                                                                   Global.EVROVAN.XmlRpc.SearchThumbnailSize.FromEntitySize(thumbnailSize),
                                                                                   If(galleryId Is Nothing, String.Empty, galleryId),
                                                                                   If(detailLevel = SearchDetailLevel.Base, 0, 1))

                    ' -1 is the fallback passed for a missing nb_results entry, so callers can
                    ' tell "no count sent" apart from a real count of 0.
                    numberOfResults = struct.GetValueOrDefault("nb_results", -1)
                    ' Only values that are nested structs become Media; scalar entries such as
                    ' nb_results are skipped. For example, a response with nb_results = 120 and
                    ' two nested structs gives numberOfResults 120 and two Media objects.
                    result = AutoMapper.Mapper.Map(Of XmlRpcStruct(), IEnumerable(Of Media))(struct.Values.OfType(Of XmlRpcStruct).ToArray())

                    ' Stores the list together with the count, so a later cache hit can restore
                    ' both values.
                    Me.SetResultInCache("GetUserGalleryMedias", New Tuple(Of IEnumerable(Of Media), Integer)(result, numberOfResults),
                                        Me.Authentication,
                                        sessionId,
                                        galleryId,
                                        pageNumber,
                                        mediaPerPage,
                                        thumbnailSize,
                                        detailLevel)
                End If

            Catch ex As Exception
                ' Ill-formed XML is reported as an invalid session token with code "21", and the
                ' original exception is kept as the inner exception.
                If TypeOf ex Is XmlRpcIllFormedXmlException Then
                    Throw New TelrolinException("Invalid Session Token", ex) With {.Code = "21"}
                Else
                    ' Any other error, including XML-RPC faults, is passed to ManageException.
                    Me.ManageException(ex)
                End If
            End Try

            ' Returns Nothing when ManageException handled an error without throwing.
            Return result
        End Function

        ''' <summary>
        ''' Async form of GetUserGalleryMedias. On a cache hit, the completed event is raised
        ''' synchronously before this method returns, so handlers must be attached before calling.
        ''' On a miss, the request is started and GetUserGalleryMediasCallBack raises the event
        ''' later. userState is handed back unchanged in the event arguments.
        ''' </summary>
        Public Sub GetUserGalleryMediasAsync(ByVal sessionId As String,
                                             ByVal galleryId As String,
                                             ByVal userState As Object,
                                             Optional ByVal pageNumber As Integer = 1,
                                             Optional ByVal mediaPerPage As Integer = 32,
                                             Optional ByVal thumbnailSize As SearchThumbnailSize = SearchThumbnailSize.Size110,
                                             Optional ByVal detailLevel As SearchDetailLevel = SearchDetailLevel.Base) Implements IPartnerService.GetUserGalleryMediasAsync

            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(sessionId),
                                                        "SessionId must be not null.")
            Contract.Requires(Of ArgumentException)(pageNumber > 0,
                                                    "PageNumber must be grater then 0")
            Contract.Requires(Of ArgumentException)((mediaPerPage > 0 And mediaPerPage <= 64),
                                                    "MediaPerPAge must be between 1 and 64")

            Try
                ' Uses the same cache key order as the blocking method, so a page fetched by
                ' either form is reused by the other.
                Dim result = Me.GetResultFromCache(Of Tuple(Of IEnumerable(Of Media), Integer))("GetUserGalleryMedias",
                                                                             Me.Authentication,
                                                                             sessionId,
                                                                             galleryId,
                                                                             pageNumber,
                                                                             mediaPerPage,
                                                                             thumbnailSize,
                                                                             detailLevel)

                If result Is Nothing Then
                    Me.UserProxy.CookieContainer.Add(New System.Net.Cookie("PHPSESSID", sessionId, "/", ".telrolin.com"))
                    ' The seven-item tuple carries every cache-key argument plus userState to the
                    ' callback. Items 1–6 rebuild the cache key there, and Item7 goes back to the
                    ' caller.
                    Me.UserProxy.BeginGetUserGalleryMedias(Me.Authentication,
                                                           sessionId,
                                                           pageNumber,
                                                           mediaPerPage,
                                                           Global.EVROVAN.XmlRpc.SearchThumbnailSize.FromEntitySize(thumbnailSize),
                                                           galleryId,
                                                           detailLevel,
                                                           AddressOf GetUserGalleryMediasCallBack,
                                                           New Tuple(Of String, String, Integer, Integer, SearchThumbnailSize, SearchDetailLevel, Object)(sessionId,
                                                                                                                                                           galleryId,
                                                                                                                                                           pageNumber,
                                                                                                                                                           mediaPerPage,
                                                                                                                                                           thumbnailSize,
                                                                                                                                                           detailLevel,
                                                                                                                                                           userState))
                Else
                    ' Cache hit: reports success straight from the stored tuple, with the media
                    ' list from Item1 and the count from Item2.
                    Me.OnGetUserGalleryMediasCompleted(New GetUserGalleryMediasCompletedEventArgs() With {.Error = Nothing,
                                                                                               .Result = True,
                                                                                               .SessionId = sessionId,
                                                                                               .MediaList = result.Item1,
                                                                                               .NumberOfResults = result.Item2,
                                                                                               .MediaPerPage = mediaPerPage,
                                                                                               .PageNumber = pageNumber,
                                                                                               .UserState = userState})
                End If

            Catch ex As Exception
                ' Only failures thrown while starting the request are handled here. Faults are
                ' mapped to an Error through AutoMapper and delivered through the event with
                ' Result False.
                If TypeOf ex Is XmlRpcFaultException Then
                    Dim faultEx = DirectCast(ex, XmlRpcFaultException)
                    Me.OnGetUserGalleryMediasCompleted(New GetUserGalleryMediasCompletedEventArgs() With {.[Error] = AutoMapper.Mapper.Map(Of XmlRpcFaultException, [Error])(faultEx),
                                                                                        .Result = False,
                                                                                        .UserState = userState,
                                                                                        .SessionId = sessionId,
                                                                                        .MediaPerPage = mediaPerPage,
                                                                                        .PageNumber = pageNumber})

                ElseIf TypeOf ex Is XmlRpcIllFormedXmlException Then
                    ' Ill-formed XML becomes the same code "21" invalid-session Error that the
                    ' blocking methods throw, but it is delivered in the event.
                    Me.OnGetUserGalleryMediasCompleted(New GetUserGalleryMediasCompletedEventArgs() With {.[Error] = New [Error]() With {.Code = "21",
                                                                                                                        .Message = "Invalid Session Token"},
                                                                                        .Result = False,
                                                                                        .UserState = userState,
                                                                                        .SessionId = sessionId,
                                                                                        .MediaPerPage = mediaPerPage,
                                                                                        .PageNumber = pageNumber})
                Else
                    ' Any other exception is rethrown with its stack intact, and no completed
                    ' event is raised.
                    Throw
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Completes the request started by GetUserGalleryMediasAsync. It ends the call on the
        ''' proxy that started it, recovers the state tuple, caches the page and raises the
        ''' completed event. Every exception is caught and reported through the event, so nothing
        ''' propagates from here.
        ''' </summary>
        Private Sub GetUserGalleryMediasCallBack(ByVal asr As IAsyncResult)
            Dim pContext As XmlRpcAsyncResult = DirectCast(asr, XmlRpcAsyncResult)
            Dim proxy = DirectCast(pContext.ClientProtocol, IUser)
            ' The cast must match the tuple type built in GetUserGalleryMediasAsync exactly, or it
            ' throws before the Try block.
            Dim state = DirectCast(pContext.AsyncState, Tuple(Of String, String, Integer, Integer, SearchThumbnailSize, SearchDetailLevel, Object))

            Try
                ' EndGetUserGalleryMedias rethrows any fault or transport error from the request,
                ' and the Catch below turns it into the event.
                Dim struct = DirectCast(proxy.EndGetUserGalleryMedias(asr), XmlRpcStruct)
                Dim numberOfResult = struct.GetValueOrDefault("nb_results", -1)
                Dim mediaList = AutoMapper.Mapper.Map(Of XmlRpcStruct(), IEnumerable(Of Media))(struct.Values.OfType(Of XmlRpcStruct).ToArray())

                ' Rebuilds the cache key from state Items 1–6 in the same order as the blocking
                ' method, so a later call with the same arguments gets this result from the cache.
                Me.SetResultInCache("GetUserGalleryMedias",
                                    New Tuple(Of IEnumerable(Of Media), Integer)(mediaList, numberOfResult),
                                    Me.Authentication,
                                    state.Item1,
                                    state.Item2,
                                    state.Item3,
                                    state.Item4,
                                    state.Item5,
                                    state.Item6)

                ' The total count is cached and carried in the event arguments.
                Me.OnGetUserGalleryMediasCompleted(New GetUserGalleryMediasCompletedEventArgs() With {.Error = Nothing,
                                                                            .Result = True,
                                                                            .MediaList = mediaList,
                                                                            .NumberOfResults = numberOfResult,
                                                                            .SessionId = state.Item1,
                                                                            .PageNumber = state.Item3,
                                                                            .MediaPerPage = state.Item4,
                                                                            .UserState = state.Item7})

            Catch ex As Exception
                ' A server fault is mapped to an Error and reported with Result False. The media
                ' list and count are left unset.
                If TypeOf ex Is XmlRpcFaultException Then
                    Dim faultEx = DirectCast(ex, XmlRpcFaultException)

                    Me.OnGetUserGalleryMediasCompleted(New GetUserGalleryMediasCompletedEventArgs() With {.[Error] = AutoMapper.Mapper.Map(Of XmlRpcFaultException, [Error])(faultEx),
                                                                                        .Result = False,
                                                                                        .SessionId = state.Item1,
                                                                                        .PageNumber = state.Item3,
                                                                                        .MediaPerPage = state.Item4,
                                                                                        .UserState = state.Item7})
                ElseIf TypeOf ex Is XmlRpcIllFormedXmlException Then
                    ' Ill-formed XML is reported as the code "21" invalid-session Error, the same
                    ' as the other paths.
                    Me.OnGetUserGalleryMediasCompleted(New GetUserGalleryMediasCompletedEventArgs() With {.[Error] = New [Error]() With {.Code = "21",
                                                                                                                        .Message = "Invalid Session Token"},
                                                                                        .Result = False,
                                                                                        .SessionId = state.Item1,
                                                                                        .PageNumber = state.Item3,
                                                                                        .MediaPerPage = state.Item4,
                                                                                        .UserState = state.Item7})
                Else
                    ' Other failures are reported with their message.
                    OnGetUserGalleryMediasCompleted(New GetUserGalleryMediasCompletedEventArgs() With {.[Error] = New [Error] With {.Code = "", .Message = ex.Message},
                                                                                        .Result = False,
                                                                                        .SessionId = state.Item1,
                                                                                        .PageNumber = state.Item3,
                                                                                        .MediaPerPage = state.Item4,
                                                                                        .UserState = state.Item7})
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Completion event for the media listing. It is raised for cache hits, for callback
        ''' results, and for faults or ill-formed XML that occur while starting the request. Other
        ''' start-up exceptions are rethrown instead.
        ''' </summary>
        Public Event GetUserGalleryMediasCompleted As IPartnerService.GetUserGalleryMediasCompletedEventHandler Implements IPartnerService.GetUserGalleryMediasCompleted

        ''' <summary>
        ''' Raises GetUserGalleryMediasCompleted with this service as sender.
        ''' </summary>
        Protected Sub OnGetUserGalleryMediasCompleted(e As GetUserGalleryMediasCompletedEventArgs)
            RaiseEvent GetUserGalleryMediasCompleted(Me, e)
        End Sub

#End Region

#Region "CreateUserGallery"

        ''' <summary>
        ''' Creates a gallery with the given name and returns the id the server assigns. It returns
        ''' Nothing when the response has no "id" entry or that entry's text is empty.
        ''' </summary>
        Public Function CreateUserGallery(ByVal sessionId As String,
                                          ByVal galleryName As String) As String Implements IPartnerService.CreateUserGallery
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(sessionId),
                                            "SessionId must be not null.")
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(galleryName),
                                                        "GalleryName must be not null.")

            Dim result As String = Nothing

            Try
                ' Adds the session cookie before the request, the same as every other remote call
                ' here.
                Me.UserProxy.CookieContainer.Add(New System.Net.Cookie("PHPSESSID", sessionId, "/", ".telrolin.com"))

                Dim struct As XmlRpcStruct = Me.UserProxy.CreateUserGallery(Me.Authentication,
                                                                     sessionId,
                                                                     galleryName)

                ' Only a non-empty "id" is accepted, so an empty string is never returned as a
                ' gallery id.
                If struct.ContainsKey("id") Then
                    Dim id = struct.Item("id").ToString()
                    If (Not String.IsNullOrEmpty(id)) Then
                        result = id
                    End If
                End If
            Catch ex As Exception
                ' Ill-formed XML becomes the code "21" invalid-session exception. Other errors go
                ' to ManageException, and if that returns, the method returns Nothing.
                If TypeOf ex Is XmlRpcIllFormedXmlException Then
                    Throw New TelrolinException("Invalid Session Token", ex) With {.Code = "21"}
                Else
                    Me.ManageException(ex)
                End If
            End Try

            Return result
        End Function

        ''' <summary>
        ''' Starts gallery creation. The session id, gallery name and userState are passed as a
        ''' tuple so CreateUserGalleryCallBack can fill the event arguments.
        ''' </summary>
        Public Sub CreateUserGalleryAsync(ByVal sessionId As String,
                                          ByVal galleryName As String,
                                          ByVal userState As Object) Implements IPartnerService.CreateUserGalleryAsync
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(sessionId),
                                                        "SessionId must be not null.")
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(galleryName),
                                                        "GalleryName must be not null")

            Try
                Me.UserProxy.CookieContainer.Add(New System.Net.Cookie("PHPSESSID", sessionId, "/", ".telrolin.com"))

                Me.UserProxy.BeginCreateUserGallery(Me.Authentication,
                                                    sessionId,
                                                    galleryName,
                                                    AddressOf CreateUserGalleryCallBack,
                                                    New Tuple(Of String, String, Object)(sessionId, galleryName, userState))
            Catch ex As Exception
                ' Faults raised while starting the call are reported through
                ' CreateUserGalleryCompleted with Result False.
                If TypeOf ex Is XmlRpcFaultException Then
                    Dim faultEx = DirectCast(ex, XmlRpcFaultException)
                    Me.OnCreateUserGalleryCompleted(New CreateUserGalleryCompletedEventArgs() With {.[Error] = AutoMapper.Mapper.Map(Of XmlRpcFaultException, [Error])(faultEx),
                                                                            .Result = False,
                                                                            .UserState = userState,
                                                                            .GalleryName = galleryName,
                                                                            .SessionId = sessionId})
                Else
                    ' Other start-up exceptions are rethrown, and no event is raised for them.
                    Throw
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Completes gallery creation. It reads "id" from the response and raises
        ''' CreateUserGalleryCompleted for success and for every failure, so no exception escapes.
        ''' </summary>
        Private Sub CreateUserGalleryCallBack(ByVal asr As IAsyncResult)
            Dim pContext As XmlRpcAsyncResult = DirectCast(asr, XmlRpcAsyncResult)
            Dim proxy = DirectCast(pContext.ClientProtocol, IUser)
            Dim state = DirectCast(pContext.AsyncState, Tuple(Of String, String, Object))

            Try
                Dim result As String = Nothing

                Dim struct = proxy.EndCreateUserGallery(asr)

                ' When "id" is absent, result stays Nothing, and the event below reports Result
                ' False with no GalleryId.
                If struct.ContainsKey("id") Then
                    result = struct.Item("id").ToString()
                End If

                ' Success needs a non-whitespace id. An id of " " gives Result False here, while
                ' the blocking CreateUserGallery would return it.
                Me.OnCreateUserGalleryCompleted(New CreateUserGalleryCompletedEventArgs() With {.Error = Nothing,
                                                                                         .Result = Not String.IsNullOrWhiteSpace(result),
                                                                                         .GalleryName = state.Item2,
                                                                                         .UserState = state.Item3,
                                                                                        .SessionId = state.Item1,
                                                                                        .GalleryId = result})

            Catch ex As Exception
                If TypeOf ex Is XmlRpcFaultException Then
                    Dim faultEx = DirectCast(ex, XmlRpcFaultException)
                    Me.OnCreateUserGalleryCompleted(New CreateUserGalleryCompletedEventArgs() With {.[Error] = AutoMapper.Mapper.Map(Of XmlRpcFaultException, [Error])(faultEx),
                                                                                          .Result = False,
                                                                                          .GalleryName = state.Item2,
                                                                                          .UserState = state.Item3,
                                                                                          .SessionId = state.Item1})
                ElseIf TypeOf ex Is XmlRpcIllFormedXmlException Then
                    Me.OnCreateUserGalleryCompleted(New CreateUserGalleryCompletedEventArgs() With {.[Error] = New [Error]() With {.Code = "21", .Message = "Invalid Session Token"},
                                                                                          .Result = False,
                                                                                          .GalleryName = state.Item2,
                                                                                          .UserState = state.Item3,
                                                                                          .SessionId = state.Item1})
                Else
                    ' Errors other than faults and ill-formed XML carry an empty code and the
                    ' exception message.
                    OnCreateUserGalleryCompleted(New CreateUserGalleryCompletedEventArgs() With {.[Error] = New [Error] With {.Code = "", .Message = ex.Message},
                                                                                          .Result = False,
                                                                                          .GalleryName = state.Item2,
                                                                                          .UserState = state.Item3,
                                                                                          .SessionId = state.Item1})
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Completion event for gallery creation. It is raised from the callback, and also from
        ''' CreateUserGalleryAsync when starting the call fails with a fault.
        ''' </summary>
        Public Event CreateUserGalleryCompleted As IPartnerService.CreateUserGalleryCompletedEventHandler Implements IPartnerService.CreateUserGalleryCompleted

        ''' <summary>
        ''' Raises CreateUserGalleryCompleted with this service as sender.
        ''' </summary>
        Protected Sub OnCreateUserGalleryCompleted(e As CreateUserGalleryCompletedEventArgs)
            RaiseEvent CreateUserGalleryCompleted(Me, e)
        End Sub

#End Region

#Region "DeleteUserGallery"

        ''' <summary>
        ''' Deletes a gallery and returns True only when the server confirms it. Any other outcome
        ''' that does not throw gives False.
        ''' </summary>
        Public Function DeleteUserGallery(ByVal sessionId As String,
                                          ByVal galleryId As String) As Boolean Implements IPartnerService.DeleteUserGallery

            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(sessionId),
                                                        "SessionId must be not null.")
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(galleryId),
                                                        "GalleryId must be not null")


            Dim result As Boolean = False

            Try
                Me.UserProxy.CookieContainer.Add(New System.Net.Cookie("PHPSESSID", sessionId, "/", ".telrolin.com"))

                Dim struct As XmlRpcStruct = Me.UserProxy.DeleteUserGallery(Me.Authentication,
                                                                     sessionId,
                                                                     galleryId)

                ' The outcome is read from the "deleteUserGallery" entry. If that entry is
                ' missing, the method returns False.
                If struct.ContainsKey("deleteUserGallery") Then
                    Dim value = struct.Item("deleteUserGallery").ToString()
                    ' The comparison ignores case, so "SUCCESS" and "success" both give True.
                    ' "FAILED" or any other text gives False.
                    If (String.Compare(value, "SUCCESS", True) = 0) Then
                        result = True
                    End If
                End If
            Catch ex As Exception
                If TypeOf ex Is XmlRpcIllFormedXmlException Then
                    Throw New TelrolinException("Invalid Session Token", ex) With {.Code = "21"}
                Else
                    ' If ManageException returns, result stays False, so the caller cannot tell a
                    ' failed request from a refused deletion.
                    Me.ManageException(ex)
                End If
            End Try

            Return result
        End Function

        ''' <summary>
        ''' Starts gallery deletion and hands the session id, gallery id and userState to
        ''' DeleteUserGalleryCallBack as a tuple.
        ''' </summary>
        Public Sub DeleteUserGalleryAsync(ByVal sessionId As String,
                                          ByVal galleryId As String,
                                          ByVal userState As Object) Implements IPartnerService.DeleteUserGalleryAsync
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(sessionId),
                                                        "SessionId must be not null.")
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(galleryId),
                                                        "GalleryId must be not null")

            Try
                Me.UserProxy.CookieContainer.Add(New System.Net.Cookie("PHPSESSID", sessionId, "/", ".telrolin.com"))

                Me.UserProxy.BeginDeleteUserGallery(Me.Authentication,
                                                    sessionId,
                                                    galleryId,
                                                    AddressOf DeleteUserGalleryCallBack,
                                                    New Tuple(Of String, String, Object)(sessionId, galleryId, userState))
            Catch ex As Exception
                ' Faults raised while starting the call are reported through
                ' OnDeleteUserGalleryCompleted with Result False and the mapped Error.
                If TypeOf ex Is XmlRpcFaultException Then
                    Dim faultEx = DirectCast(ex, XmlRpcFaultException)
                    Me.OnDeleteUserGalleryCompleted(New DeleteUserGalleryCompletedEventArgs() With {.[Error] = AutoMapper.Mapper.Map(Of XmlRpcFaultException, [Error])(faultEx),
                                                                            .Result = False,
                                                                            .UserState = userState,
                                                                            .GalleryId = galleryId,
                                                                            .SessionId = sessionId})
                Else
                    ' Any other exception is rethrown unchanged.
                    Throw
                End If
            End Try
        End Sub

#End Region

    End Class

End Namespace
