' Adds the user-gallery operations to the partner service: listing galleries, paging through a
' gallery's media, and creating or deleting a gallery. Each operation has a public start method, a
' private callback and a Completed event. A start method either answers from the shared result
' cache or passes a URL, the session id and a tuple of its arguments to _Requester. The callback
' casts that tuple back, parses the JSON with _JsonParser, maps it with AutoMapper and raises the
' event. Creating or deleting a gallery clears the cached gallery list for that session.
Imports EVROVAN.Entities
Imports EVROVAN.Services.EventArgs
Imports EVROVAN.Services.Interfaces
Imports EVROVAN.Json
Imports EVROVAN.Utilities

Namespace Services.Implementations.Rest
    Partial Public Class PartnerService
        Inherits BaseService
        Implements IPartnerService

#Region "User Stats"

        ''' <summary>
        ''' Event raised when the GetUserStats task is completed.
        ''' </summary>
        Public Event GetUserStatsCompleted As IPartnerService.GetUserStatsCompletedEventHandler Implements IPartnerService.GetUserStatsCompleted


#End Region

#Region "User Galleries"

        ''' <summary>
        ''' Retrieves asynchronously the galleries of the connected user.
        ''' GetUserGalleriesCompleted event will be raised when operation is completed.
        ''' </summary>
        ''' <param name="sessionId">The SessionId.</param>
        ''' <param name="userState">A custom object that will be used to identify the function's call when completed.</param>
        Public Sub GetUserGalleriesAsync(sessionId As String, userState As Object) Implements IPartnerService.GetUserGalleriesAsync
            Try
                ' The cache key is the operation name, the gallery-list URL and the session id, so
                ' each session has its own cached list. A stored Nothing, as written by the create
                ' and delete callbacks, counts as a miss and sends the request below.
                Dim galleries As IEnumerable(Of Gallery) = GetResultFromCache(Of IEnumerable(Of Gallery))("GetUserGalleries",
                                                                              RequestUrlHelper.GetUserGalleriesUrl(), sessionId)
                If (galleries Is Nothing) Then
                    ' The tuple carries the session id and userState to
                    ' GetUserGalleriesAsyncCallback, which casts it back to Tuple(Of String,
                    ' Object); both sides must keep the same item types and order.
                    _Requester.GetResponseAsync(RequestUrlHelper.GetUserGalleriesUrl(), sessionId,
                                                     AddressOf GetUserGalleriesAsyncCallback, Tuple.Create(sessionId, userState), "GET", Nothing)
                Else
                    ' On a cache hit the event is raised synchronously, before this method
                    ' returns, so handlers must be attached before calling it.
                    OnGetUserGalleriesCompleted(New GetUserGalleriesCompletedEventArgs() With {
                        .Error = Nothing,
                        .Result = True,
                        .SessionId = sessionId,
                        .UserState = userState,
                        .Galleries = galleries
                    })
                End If
            Catch ex As Exception
                ' Only a WebException thrown synchronously, by the cache lookup or while starting
                ' the request, becomes a failed event; any other exception propagates to the
                ' caller unchanged.
                If (TypeOf ex Is Net.WebException) Then
                    Dim httpException As Net.WebException = DirectCast(ex, Net.WebException)
                    OnGetUserGalleriesCompleted(New GetUserGalleriesCompletedEventArgs() With {
                        .Error = CreateErrorFromWebException(httpException),
                        .Result = False,
                        .SessionId = sessionId,
                        .UserState = userState,
                        .Galleries = Nothing
                    })
                Else
                    Throw
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Called by _Requester with either a response body or an exception; stateObject is the
        ''' tuple built in GetUserGalleriesAsync.
        ''' </summary>
        Private Sub GetUserGalleriesAsyncCallback(responseString As String, ex As Exception, stateObject As Object)
            ' If the tuple built at the request site ever changes shape, this DirectCast throws
            ' InvalidCastException.
            Dim values As Tuple(Of String, Object) = DirectCast(stateObject, Tuple(Of String, Object))

            If (ex Is Nothing) Then
                ' The gallery list is read as a top-level JSON array; when ParseIntoArrayObjects
                ' returns Nothing, the default-error branch below is taken instead.
                Dim jsonArray As IEnumerable(Of JsonObject) = _JsonParser.ParseIntoArrayObjects(responseString)
                If (jsonArray IsNot Nothing) Then
                    ' Each array element becomes one Gallery through AutoMapper's
                    ' JsonObject-to-Gallery mapping.
                    Dim galleries As IEnumerable(Of Gallery) = AutoMapper.Mapper.Map(Of IEnumerable(Of JsonObject), IEnumerable(Of Gallery))(jsonArray)
                    ' The list is stored before the event is raised, so a handler that calls
                    ' GetUserGalleriesAsync again gets this same result from cache.
                    ' CreateUserGalleryAsync and DeleteUserGalleryAsync clear this entry.
                    SetResultInCache("GetUserGalleries", RequestUrlHelper.GetUserGalleriesUrl(), values.Item1, galleries)

                    Dim e As GetUserGalleriesCompletedEventArgs = New GetUserGalleriesCompletedEventArgs() With {
                            .Error = Nothing,
                            .UserState = values.Item2,
                            .Result = True,
                            .Galleries = galleries,
                            .SessionId = values.Item1
                        }
                    OnGetUserGalleriesCompleted(e)
                Else
                    ' An unparsed response has no server error to pass on, so a generic message
                    ' from TelrolinErrorMessages with an empty code is reported and nothing is
                    ' cached.
                    Dim e As GetUserGalleriesCompletedEventArgs = New GetUserGalleriesCompletedEventArgs() With {
                            .Error = New [Error]() With {.Code = "", .Message = TelrolinErrorMessages.GetDefaultMessage()},
                            .UserState = values.Item2,
                            .Result = False,
                            .Galleries = Nothing,
                            .SessionId = values.Item1
                        }
                    OnGetUserGalleriesCompleted(e)
                End If
            Else
                ' Asynchronous failures follow the same rule as the synchronous ones: a
                ' WebException becomes a failed event, and anything else is rethrown from the
                ' callback.
                If (TypeOf ex Is Net.WebException) Then
                    Dim httpException As Net.WebException = DirectCast(ex, Net.WebException)
                    OnGetUserGalleriesCompleted(New GetUserGalleriesCompletedEventArgs() With {
                         .Error = CreateErrorFromWebException(httpException),
                         .UserState = values.Item2,
                         .Result = False,
                         .Galleries = Nothing,
                         .SessionId = values.Item1
                     })
                Else
                    ' Rethrown out of the callback, so no Completed event is raised for this call.
                    Throw ex
                End If
            End If
        End Sub

        ''' <summary>
        ''' Raises the GetUserGalleriesCompleted event.
        ''' </summary>
        Protected Sub OnGetUserGalleriesCompleted(e As GetUserGalleriesCompletedEventArgs)
            ' Raised with Me as sender; with no handler attached, RaiseEvent does nothing.
            RaiseEvent GetUserGalleriesCompleted(Me, e)
        End Sub

        ''' <summary>
        ''' Event raised when the GetUserGalleries task is completed.
        ''' </summary>
        Public Event GetUserGalleriesCompleted As IPartnerService.GetUserGalleriesCompletedEventHandler Implements IPartnerService.GetUserGalleriesCompleted

        ''' <summary>
        ''' Retrieves asynchronously the medias of the specified gallery.
        ''' GetUserGalleryMediasCompleted event will be raised when operation is completed.
        ''' </summary>
        ''' <param name="sessionId">The SessionId.</param>
        ''' <param name="galleryId">The gallery Id of the gallery.</param>
        ''' <param name="userState">A custom object that will be used to identify the function's call when completed.</param>
        ''' <param name="pageNumber">The page number of the searched medias.</param>
        ''' <param name="mediaPerPage">The number of gallery media per page.</param>
        ''' <param name="thumbnailSize">The thumbnail size of the returned medias.</param>
        ''' <param name="detailLevel">The detail level of the returned medias.</param>
        Public Sub GetUserGalleryMediasAsync(sessionId As String, galleryId As String, userState As Object, Optional pageNumber As Int32 = 1, Optional mediaPerPage As Int32 = 32,
                                                Optional thumbnailSize As SearchThumbnailSize = SearchThumbnailSize.Size110, Optional detailLevel As SearchDetailLevel = SearchDetailLevel.Base) Implements IPartnerService.GetUserGalleryMediasAsync
            Try
                ' medias stays Nothing unless the cache holds an entry, and Nothing is what sends
                ' the request below.
                Dim medias As IEnumerable(Of Media) = Nothing
                Dim numberOfResults As Integer
                ' The key URL includes page number, page size, thumbnail size, gallery id and
                ' detail level, so each combination is cached separately: page 2 at 32 per page is
                ' a different entry from page 1 at 32 per page of the same gallery. The cached
                ' value pairs the media list with the server's total count.
                Dim cachedValue As Tuple(Of IEnumerable(Of Media), Int32) = GetResultFromCache(Of Tuple(Of IEnumerable(Of Media), Int32))("GetUserGalleryMedias",
                                                                              RequestUrlHelper.GetUserGalleryMediasUrl(pageNumber, mediaPerPage, thumbnailSize, galleryId, detailLevel), sessionId)
                If (cachedValue IsNot Nothing) Then
                    medias = cachedValue.Item1
                    numberOfResults = cachedValue.Item2
                End If

                ' A cached tuple whose list is Nothing also counts as a miss.
                If (medias Is Nothing) Then
                    ' The seven state items are read back by position in the callback: Item1
                    ' session, Item2 gallery, Item3 page, Item4 page size, Item5 thumbnail size,
                    ' Item6 detail level, Item7 userState.
                    _Requester.GetResponseAsync(RequestUrlHelper.GetUserGalleryMediasUrl(pageNumber, mediaPerPage, thumbnailSize, galleryId, detailLevel), sessionId,
                                                     AddressOf GetUserGalleryMediasAsyncCallback, Tuple.Create(sessionId, galleryId, pageNumber, mediaPerPage, thumbnailSize, detailLevel, userState), "GET", Nothing)
                Else
                    ' Cache hits raise the event synchronously and echo the paging arguments, so a
                    ' handler can tell which page and size it received.
                    OnGetUserGalleryMediasCompleted(New GetUserGalleryMediasCompletedEventArgs() With {
                        .Error = Nothing,
                        .Result = True,
                        .MediaList = medias,
                        .UserState = userState,
                        .NumberOfResults = numberOfResults,
                        .DetailLevel = detailLevel,
                        .MediaPerPage = mediaPerPage,
                        .PageNumber = pageNumber,
                        .SessionId = sessionId,
                        .ThumbnailSize = thumbnailSize
                    })
                End If
            Catch ex As Exception
                ' Only a WebException is turned into a failed event; other exceptions propagate to
                ' the caller.
                If (TypeOf ex Is Net.WebException) Then
                    Dim httpException As Net.WebException = DirectCast(ex, Net.WebException)
                    ' -1 in NumberOfResults marks that no count is known; every failure path of
                    ' this operation uses it.
                    OnGetUserGalleryMediasCompleted(New GetUserGalleryMediasCompletedEventArgs() With {
                        .Error = CreateErrorFromWebException(httpException),
                        .Result = False,
                        .MediaList = Nothing,
                        .UserState = userState,
                        .NumberOfResults = -1,
                        .DetailLevel = detailLevel,
                        .MediaPerPage = mediaPerPage,
                        .PageNumber = pageNumber,
                        .SessionId = sessionId,
                        .ThumbnailSize = thumbnailSize
                    })
                Else
                    Throw
                End If
            End Try
        End Sub

        Private Sub GetUserGalleryMediasAsyncCallback(responseString As String, ex As Exception, stateObject As Object)
            ' The item types and their order must match the Tuple.Create call in
            ' GetUserGalleryMediasAsync, or this cast throws.
            Dim values As Tuple(Of String, String, Int32, Int32, SearchThumbnailSize, SearchDetailLevel, Object) = _
                DirectCast(stateObject, Tuple(Of String, String, Int32, Int32, SearchThumbnailSize, SearchDetailLevel, Object))

            If (ex Is Nothing) Then
                Dim json As JsonObject = _JsonParser.ParseIntoSingleObject(responseString)

                If (json IsNot Nothing) Then
                    ' nb_results is the total count from the server, read as Integer with -1
                    ' passed as the default, the same value the failure paths report.
                    Dim nbresults As Integer = json.GetValue(Of Integer)("nb_results", -1)
                    ' Each top-level value that is itself a JsonObject is taken as one media item,
                    ' in the order the object enumerates its values; scalar values such as the
                    ' count are dropped by OfType.
                    Dim mediasList As IEnumerable(Of JsonObject) = json.Values.OfType(Of JsonObject)().Select(Function(x) CType(x, JsonObject))
                    ' ToList builds the list once, so the cached list and the one handed to the
                    ' event are the same List instance.
                    Dim medias As List(Of Media) = AutoMapper.Mapper.Map(Of IEnumerable(Of JsonObject), IEnumerable(Of Media))(mediasList).ToList()
                    ' The URL is rebuilt from the tuple in the helper's parameter order (page,
                    ' size, thumbnail, gallery, detail). It must produce the same URL as the
                    ' lookup in GetUserGalleryMediasAsync, or the entry is stored under a
                    ' different key and never hit.
                    SetResultInCache("GetUserGalleryMedias",
                                     RequestUrlHelper.GetUserGalleryMediasUrl(values.Item3, values.Item4, values.Item5, values.Item2, values.Item6), values.Item1,
                                     New Tuple(Of IEnumerable(Of Media), Int32)(medias, nbresults))

                    Dim e As GetUserGalleryMediasCompletedEventArgs = New GetUserGalleryMediasCompletedEventArgs() With {
                        .Error = Nothing,
                        .Result = True,
                        .MediaList = medias,
                        .UserState = values.Item7,
                        .NumberOfResults = nbresults,
                        .DetailLevel = values.Item6,
                        .MediaPerPage = values.Item4,
                        .PageNumber = values.Item3,
                        .SessionId = values.Item1,
                        .ThumbnailSize = values.Item5
                    }
                    OnGetUserGalleryMediasCompleted(e)
                Else
                    ' An unparsed body reports the generic message; nothing is cached, so the next
                    ' call for this page goes back to the server.
                    Dim e As GetUserGalleryMediasCompletedEventArgs = New GetUserGalleryMediasCompletedEventArgs() With {
                        .Error = New [Error]() With {.Code = "", .Message = TelrolinErrorMessages.GetDefaultMessage()},
                        .Result = False,
                        .MediaList = Nothing,
                        .UserState = values.Item7,
                        .NumberOfResults = -1,
                        .DetailLevel = values.Item6,
                        .MediaPerPage = values.Item4,
                        .PageNumber = values.Item3,
                        .SessionId = values.Item1,
                        .ThumbnailSize = values.Item5
                    }
                    OnGetUserGalleryMediasCompleted(e)
                End If
            Else
                ' A WebException becomes a failed event with the paging arguments echoed back;
                ' other exceptions are rethrown.
                If (TypeOf ex Is Net.WebException) Then
                    Dim httpException As Net.WebException = DirectCast(ex, Net.WebException)
                    OnGetUserGalleryMediasCompleted(New GetUserGalleryMediasCompletedEventArgs() With {
                                                .Error = CreateErrorFromWebException(httpException),
                                                .Result = False,
                                                .MediaList = Nothing,
                                                .UserState = values.Item7,
                                                .NumberOfResults = -1,
                                                .DetailLevel = values.Item6,
                                                .MediaPerPage = values.Item4,
                                                .PageNumber = values.Item3,
                                                .SessionId = values.Item1,
                                                .ThumbnailSize = values.Item5
                                                })
                Else
                    ' Rethrown out of the callback; no Completed event is raised.
                    Throw ex
                End If
            End If
        End Sub

        ''' <summary>
        ''' Raises the GetUserGalleryMediasCompleted event.
        ''' </summary>
        Protected Sub OnGetUserGalleryMediasCompleted(e As GetUserGalleryMediasCompletedEventArgs)
            ' Raised with Me as sender; with no handler attached, RaiseEvent does nothing.
            RaiseEvent GetUserGalleryMediasCompleted(Me, e)
        End Sub

        ''' <summary>
        ''' Event raised when the GetUserGalleryMedias task is completed.
        ''' </summary>
        Public Event GetUserGalleryMediasCompleted As IPartnerService.GetUserGalleryMediasCompletedEventHandler Implements IPartnerService.GetUserGalleryMediasCompleted

        ''' <summary>
        ''' Creates asynchronously a new gallery in the account galleries.
        ''' CreateUserGalleryCompleted event will be raised when operation is completed.
        ''' </summary>
        ''' <param name="sessionId">The SessionId.</param>
        ''' <param name="galleryName">The name of the new gallery.</param>
        ''' <param name="userState">A custom object that will be used to identify the function's call when completed.</param>
        Public Sub CreateUserGalleryAsync(sessionId As String, galleryName As String, userState As Object) Implements IPartnerService.CreateUserGalleryAsync
            ' No cache is consulted: each call sends a POST whose body RequestPostHelper builds
            ' from the gallery name.
            Try
                _Requester.GetResponseAsync(RequestUrlHelper.CreateUserGalleryUrl(), sessionId,
                                            AddressOf CreateUserGalleryAsyncCallback,
                                            Tuple.Create(sessionId, galleryName, userState),
                                            "POST", RequestPostHelper.CreateUserGalleryPost(galleryName))
            Catch ex As Exception
                ' As in the read methods, a synchronous WebException becomes a failed event with
                ' GalleryId Nothing, and anything else propagates.
                If (TypeOf ex Is Net.WebException) Then
                    Dim httpException As Net.WebException = DirectCast(ex, Net.WebException)
                    OnCreateUserGalleryCompleted(New CreateUserGalleryCompletedEventArgs() With {
                        .Error = CreateErrorFromWebException(httpException),
                        .SessionId = sessionId,
                        .Result = False,
                        .UserState = userState,
                        .GalleryName = galleryName,
                        .GalleryId = Nothing
                    })
                Else
                    Throw
                End If
            End Try
        End Sub

        ''' <summary>
        ''' The state tuple is (sessionId, galleryName, userState), so GalleryName in every event
        ''' comes from Item2.
        ''' </summary>
        Private Sub CreateUserGalleryAsyncCallback(responseString As String, ex As Exception, stateObject As Object)
            Dim values As Tuple(Of String, String, Object) = DirectCast(stateObject, Tuple(Of String, String, Object))

            If (ex Is Nothing) Then
                Dim json As JsonObject = _JsonParser.ParseIntoSingleObject(responseString)

                ' Success needs both a parsed object and an id key; a body without id falls to the
                ' generic-error branch.
                If (json IsNot Nothing AndAlso json.ContainsKey("id")) Then
                    ' If id holds Nothing or an empty string, the success branch still runs, but
                    ' Result below becomes False while Error stays Nothing.
                    Dim galleryId As String = json.GetValue("id", CType(Nothing, String))
                    ' Storing Nothing under the gallery-list key makes the next
                    ' GetUserGalleriesAsync for this session miss the cache and fetch a list that
                    ' includes the new gallery. This happens whenever an id key is present, before
                    ' Result is decided. Cached media pages are left as they are.
                    SetResultInCache(Of IEnumerable(Of Gallery))("GetUserGalleries", RequestUrlHelper.GetUserGalleriesUrl(), values.Item1, Nothing)
                    Dim e As CreateUserGalleryCompletedEventArgs = New CreateUserGalleryCompletedEventArgs() With {
                        .Error = Nothing,
                        .SessionId = values.Item1,
                        .UserState = values.Item3,
                        .Result = Not String.IsNullOrEmpty(galleryId),
                        .GalleryId = galleryId,
                        .GalleryName = values.Item2
                    }
                    ' The cache is cleared before the event fires, so a handler that lists
                    ' galleries again gets fresh data.
                    OnCreateUserGalleryCompleted(e)
                Else
                    ' A missing or unparsed body gives the generic message and leaves the cache
                    ' untouched.
                    Dim e As CreateUserGalleryCompletedEventArgs = New CreateUserGalleryCompletedEventArgs() With {
                        .Error = New [Error]() With {.Code = "", .Message = TelrolinErrorMessages.GetDefaultMessage()},
                        .SessionId = values.Item1,
                        .UserState = values.Item3,
                        .Result = False,
                        .GalleryId = Nothing,
                        .GalleryName = values.Item2
                    }
                    OnCreateUserGalleryCompleted(e)
                End If
            Else
                ' A WebException becomes a failed event carrying the gallery name; other
                ' exceptions are rethrown.
                If (TypeOf ex Is Net.WebException) Then
                    Dim httpException As Net.WebException = DirectCast(ex, Net.WebException)
                    OnCreateUserGalleryCompleted(New CreateUserGalleryCompletedEventArgs() With {
                        .Error = CreateErrorFromWebException(httpException),
                        .SessionId = values.Item1,
                        .UserState = values.Item3,
                        .Result = False,
                        .GalleryId = Nothing,
                        .GalleryName = values.Item2
                    })
                Else
                    ' Rethrown out of the callback, so no Completed event is raised.
                    Throw ex
                End If
            End If
        End Sub

        ''' <summary>
        ''' Raises the CreateUserGalleryCompleted event.
        ''' </summary>
        Protected Sub OnCreateUserGalleryCompleted(e As CreateUserGalleryCompletedEventArgs)
            ' Raised with Me as sender; with no handler attached, RaiseEvent does nothing.
            RaiseEvent CreateUserGalleryCompleted(Me, e)
        End Sub

        ''' <summary>
        ''' Event raised when the CreateUserGallery task is completed.
        ''' </summary>
        Public Event CreateUserGalleryCompleted As IPartnerService.CreateUserGalleryCompletedEventHandler Implements IPartnerService.CreateUserGalleryCompleted

        ''' <summary>
        ''' Deletes asynchronously a gallery.
        ''' DeleteUserGalleryCompleted event will be raised when operation is completed.
        ''' </summary>
        ''' <param name="sessionId">The SessionId.</param>
        ''' <param name="galleryId">The gallery Id of the gallery.</param>
        ''' <param name="userState">A custom object that will be used to identify the function's call when completed.</param>
        Public Sub DeleteUserGalleryAsync(sessionId As String, galleryId As String, userState As Object) Implements IPartnerService.DeleteUserGalleryAsync
            ' Deletion is a POST to a fixed URL; the gallery id goes only in the body built by
            ' RequestPostHelper.
            Try
                _Requester.GetResponseAsync(RequestUrlHelper.DeleteUserGalleryUrl(), sessionId,
                                            AddressOf DeleteUserGalleryAsyncCallback,
                                            Tuple.Create(sessionId, galleryId, userState),
                                            "POST", RequestPostHelper.DeleteUserGalleryPost(galleryId))
            Catch ex As Exception
                ' A synchronous WebException becomes a failed event; anything else propagates to
                ' the caller.
                If (TypeOf ex Is Net.WebException) Then
                    Dim httpException As Net.WebException = DirectCast(ex, Net.WebException)
                    OnDeleteUserGalleryCompleted(New DeleteUserGalleryCompletedEventArgs() With {
                        .Error = CreateErrorFromWebException(httpException),
                        .SessionId = sessionId,
                        .Result = False,
                        .UserState = userState,
                        .GalleryId = galleryId
                    })
                Else
                    Throw
                End If
            End Try
        End Sub

        ''' <summary>
        ''' The state tuple is (sessionId, galleryId, userState); the gallery id is echoed back in
        ''' every event.
        ''' </summary>
        Private Sub DeleteUserGalleryAsyncCallback(responseString As String, ex As Exception, stateObject As Object)
            Dim values As Tuple(Of String, String, Object) = DirectCast(stateObject, Tuple(Of String, String, Object))

            If (ex Is Nothing) Then
                Dim json As JsonObject = _JsonParser.ParseIntoSingleObject(responseString)

                ' The response must contain a deleteUserGallery key, and its value decides Result.
                If (json IsNot Nothing AndAlso json.ContainsKey("deleteUserGallery")) Then
                    ' The gallery-list cache is cleared whenever the key is present, even if the
                    ' value turns out not to be success.
                    SetResultInCache(Of IEnumerable(Of Gallery))("GetUserGalleries", RequestUrlHelper.GetUserGalleriesUrl(), values.Item1, Nothing)
                    ' The value is compared with "success" ignoring case, so "Success" or
                    ' "SUCCESS" gives True. Any other value, or Nothing, gives False while Error
                    ' stays Nothing.
                    Dim e As DeleteUserGalleryCompletedEventArgs = New DeleteUserGalleryCompletedEventArgs() With {
                        .Error = Nothing,
                        .SessionId = values.Item1,
                        .UserState = values.Item3,
                        .Result = (String.Compare(json.GetValue(Of String)("deleteUserGallery", Nothing), "success", StringComparison.InvariantCultureIgnoreCase) = 0),
                        .GalleryId = values.Item2
                    }
                    OnDeleteUserGalleryCompleted(e)
                Else
                    ' No usable key means no cache change and the generic error message.
                    Dim e As DeleteUserGalleryCompletedEventArgs = New DeleteUserGalleryCompletedEventArgs() With {
                        .Error = New [Error]() With {.Code = "", .Message = TelrolinErrorMessages.GetDefaultMessage()},
                        .SessionId = values.Item1,
                        .UserState = values.Item3,
                        .Result = False,
                        .GalleryId = values.Item2
                    }
                    OnDeleteUserGalleryCompleted(e)
                End If
            Else
                ' A WebException becomes a failed event; other exceptions are rethrown from the
                ' callback.
                If (TypeOf ex Is Net.WebException) Then
                    Dim httpException As Net.WebException = DirectCast(ex, Net.WebException)
                    OnDeleteUserGalleryCompleted(New DeleteUserGalleryCompletedEventArgs() With {
                        .Error = CreateErrorFromWebException(httpException),
                        .SessionId = values.Item1,
                        .UserState = values.Item3,
                        .Result = False,
                        .GalleryId = values.Item2
                    })
                Else
                    ' Rethrown out of the callback; no Completed event is raised.
                    Throw ex
                End If
            End If
        End Sub

        ''' <summary>
        ''' Raises the DeleteUserGalleryCompleted event.
        ''' </summary>
        Protected Sub OnDeleteUserGalleryCompleted(e As DeleteUserGalleryCompletedEventArgs)
            ' Raised with Me as sender; with no handler attached, RaiseEvent does nothing.
            RaiseEvent DeleteUserGalleryCompleted(Me, e)
        End Sub

        ''' <summary>
        ''' Event raised when the DeleteUserGallery task is completed.
        ''' </summary>
        Public Event DeleteUserGalleryCompleted As IPartnerService.DeleteUserGalleryCompletedEventHandler Implements IPartnerService.DeleteUserGalleryCompleted


#End Region
    End Class
End Namespace
