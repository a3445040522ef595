' Fetches single media records, bulk media lists, media galleries, comp images and raw image bytes
' from a REST partner API, each through the same cache-then-request pattern. Each public Async
' method first looks up a cache entry keyed by a literal operation name plus the request URL. On a
' hit it raises its completion event at once; on a miss it starts an asynchronous GET and returns.
' The JSON callbacks parse the reply, map it to entities with AutoMapper, store the mapped result
' under the same key, and then raise the event. Request parameters travel to the callback in a
' Tuple state object and are copied into the event args, so a handler can tell which call
' finished.
Imports EVROVAN.Entities
Imports EVROVAN.Json
Imports EVROVAN.Services.Interfaces
Imports EVROVAN.Services.EventArgs
Imports EVROVAN.Utilities

Namespace Services.Implementations.Rest
    Partial Public Class PartnerService
        Inherits BaseService
        Implements IPartnerService


        ''' <summary>
        ''' Every GetMediaDataAsync call shares this one event, whether the result comes from the
        ''' cache or from the callback. Handlers should match results to requests by MediaId,
        ''' LanguageId, ThumbnailSize and UserState, not by the order in which results arrive.
        ''' </summary>
        Public Event GetMediaDataCompleted As Services.Interfaces.IPartnerService.GetMediaDataCompletedEventHandler Implements Services.Interfaces.IPartnerService.GetMediaDataCompleted

        ''' <summary>
        ''' Returns nothing; the result arrives only through GetMediaDataCompleted. The cache key
        ''' pairs "GetMediaData" with a URL built from all three request values, so the same media
        ''' in another language or thumbnail size is a separate cache entry.
        ''' </summary>
        Public Sub GetMediaDataAsync(ByVal mediaId As Integer, ByVal languageId As Integer, ByVal thumbnailSize As SearchThumbnailSize, ByVal userState As Object) Implements Services.Interfaces.IPartnerService.GetMediaDataAsync
            ' Only WebException is caught. This covers failures thrown synchronously by the cache
            ' lookup or while starting the request; any other exception propagates to the caller.
            Try
                ' A Nothing result is treated as a cache miss, so a cached value is only reused
                ' when the lookup returns an actual Media.
                Dim cachedMedia = GetResultFromCache(Of Media)("GetMediaData", EVROVAN.Utilities.RequestUrlHelper.GetMediaDataUrl(mediaId, languageId, thumbnailSize), Nothing)

                If (cachedMedia Is Nothing) Then
                    ' The four request values are packed into a Tuple so the callback can rebuild
                    ' the identical URL for its cache write and echo the values back in the event.
                    ' Item4 carries the caller's userState through unchanged.
                    _Requester.GetResponseAsync(EVROVAN.Utilities.RequestUrlHelper.GetMediaDataUrl(mediaId, languageId, thumbnailSize), AddressOf GetMediaDataAsyncCallback, New Tuple(Of Integer, Integer, SearchThumbnailSize, Object)(mediaId, languageId, thumbnailSize, userState), "GET", Nothing)
                    ' Exit Sub leaves the completion event to the callback. Without it, the code
                    ' below would also raise a success event carrying a Nothing Media.
                    Exit Sub
                End If

                ' On a cache hit the event fires synchronously, before GetMediaDataAsync returns,
                ' so a handler must already be attached when the method is called.
                OnGetMediaDataCompleted(New GetMediaDataCompletedEventArgs() With {.Error = Nothing, _
                                                                                   .Result = True, _
                                                                                   .Media = cachedMedia, _
                                                                                   .UserState = userState, _
                                                                                   .MediaId = mediaId, _
                                                                                   .ThumbnailSize = thumbnailSize, _
                                                                                   .LanguageId = languageId})
            Catch ex As System.Net.WebException
                ' The network failure is converted into the service's Error type and reported as
                ' Result False with no Media. The request values are still included so the handler
                ' can identify which call failed.
                OnGetMediaDataCompleted(New GetMediaDataCompletedEventArgs() With {.Error = CreateErrorFromWebException(ex), _
                                                                                   .Result = False, _
                                                                                   .Media = Nothing, _
                                                                                   .UserState = userState, _
                                                                                   .MediaId = mediaId, _
                                                                                   .ThumbnailSize = thumbnailSize, _
                                                                                   .LanguageId = languageId})
            End Try
        End Sub

        ''' <summary>
        ''' The requester calls this with either the response text or an exception. stateObject must
        ''' be the Tuple built in GetMediaDataAsync; the CType throws InvalidCastException for any
        ''' other type.
        ''' </summary>
        Private Sub GetMediaDataAsyncCallback(ByVal responseString As String, _
                                                  ByVal ex As Exception, _
                                                  ByVal stateObject As Object)
            Dim userStateParams = CType(stateObject, Tuple(Of Integer, Integer, SearchThumbnailSize, Object))

            If ex Is Nothing Then
                ' The reply is expected to be a single JSON object. A Nothing parse result is
                ' reported below as a generic failure rather than thrown.
                Dim jsonObject = _JsonParser.ParseIntoSingleObject(responseString)

                If jsonObject IsNot Nothing Then
                    Dim mediaItem = AutoMapper.Mapper.Map(Of JsonObject, Media)(jsonObject)
                    ' The URL is rebuilt from Item1 to Item3 with the same helper used for the
                    ' lookup, so a later GetMediaDataAsync with identical arguments finds this
                    ' entry. The cache is written before the event is raised, so a handler that
                    ' requests the same media again gets a cache hit.
                    SetResultInCache(Of Media)("GetMediaData", EVROVAN.Utilities.RequestUrlHelper.GetMediaDataUrl(userStateParams.Item1, userStateParams.Item2, userStateParams.Item3), mediaItem)
                    OnGetMediaDataCompleted(New GetMediaDataCompletedEventArgs() With {.Error = Nothing, _
                                                                                       .UserState = userStateParams.Item4, _
                                                                                       .Result = True, _
                                                                                       .Media = mediaItem, _
                                                                                       .MediaId = userStateParams.Item1, _
                                                                                       .LanguageId = userStateParams.Item2, _
                                                                                       .ThumbnailSize = userStateParams.Item3})
                Else
                    ' When the reply cannot be parsed, nothing is cached, so the next call goes
                    ' back to the network. The error has an empty Code and the default message
                    ' from TelrolinErrorMessages.
                    OnGetMediaDataCompleted(New GetMediaDataCompletedEventArgs() With {.Error = New [Error]() With {.Code = "", .Message = TelrolinErrorMessages.GetDefaultMessage()}, _
                                                                                       .UserState = userStateParams.Item4, _
                                                                                       .Result = False, _
                                                                                       .Media = Nothing, _
                                                                                       .MediaId = userStateParams.Item1, _
                                                                                       .LanguageId = userStateParams.Item2, _
                                                                                       .ThumbnailSize = userStateParams.Item3})
                End If
            ElseIf TypeOf ex Is System.Net.WebException Then
                ' A network failure reported asynchronously produces the same failed-event shape
                ' as the synchronous catch in GetMediaDataAsync.
                OnGetMediaDataCompleted(New GetMediaDataCompletedEventArgs() With {.Error = CreateErrorFromWebException(ex), _
                                                                                   .UserState = userStateParams.Item4, _
                                                                                   .Result = False, _
                                                                                   .Media = Nothing, _
                                                                                   .MediaId = userStateParams.Item1, _
                                                                                   .LanguageId = userStateParams.Item2, _
                                                                                   .ThumbnailSize = userStateParams.Item3})
            Else
                ' Any other exception is not turned into an event. It leaves this callback toward
                ' the requester that invoked it, and no GetMediaDataCompleted is raised for this
                ' request.
                Throw ex
            End If
        End Sub

        ''' <summary>
        ''' Protected so derived classes can raise the event too. RaiseEvent does nothing when no
        ''' handler is attached, so results raised before a subscription are lost.
        ''' </summary>
        Protected Sub OnGetMediaDataCompleted(ByVal e As GetMediaDataCompletedEventArgs)
            RaiseEvent GetMediaDataCompleted(Me, e)
        End Sub

        ''' <summary>
        ''' Both GetBulkMediaDataAsync overloads report through this one event.
        ''' </summary>
        Public Event GetBulkMediaDataCompleted As Services.Interfaces.IPartnerService.GetBulkMediaDataCompletedEventHandler Implements Services.Interfaces.IPartnerService.GetBulkMediaDataCompleted

        ''' <summary>
        ''' The whole mapped list is stored as one cache entry under the URL built from mediaIds,
        ''' language and size. No per-ID lookup is made, so a request is served from the cache only
        ''' when its URL matches a cached one exactly.
        ''' </summary>
        Public Sub GetBulkMediaDataAsync(ByVal mediaIds As IEnumerable(Of Integer), ByVal languageId As Integer, ByVal thumbnailSize As SearchThumbnailSize, ByVal userState As Object) Implements Services.Interfaces.IPartnerService.GetBulkMediaDataAsync
            Try
                Dim cachedMedias = GetResultFromCache(Of IEnumerable(Of Media))("GetBulkMediaData", EVROVAN.Utilities.RequestUrlHelper.GetBulkMediaDataUrl(mediaIds, languageId, thumbnailSize), Nothing)

                If (cachedMedias Is Nothing) Then
                    ' mediaIds goes into the state Tuple and is read again in the callback to
                    ' rebuild the cache URL and fill MediaIds. The sequence must therefore yield
                    ' the same IDs each time it is enumerated.
                    _Requester.GetResponseAsync(EVROVAN.Utilities.RequestUrlHelper.GetBulkMediaDataUrl(mediaIds, languageId, thumbnailSize), AddressOf GetBulkMediaDataAsyncCallback, New Tuple(Of IEnumerable(Of Integer), Integer, SearchThumbnailSize, Object)(mediaIds, languageId, thumbnailSize, userState), "GET", Nothing)
                    Exit Sub
                End If

                ' On a cache hit the event is raised before this method returns, with the cached
                ' list as Medias.
                OnGetBulkMediaDataCompleted(New GetBulkMediaDataCompletedEventArgs() With {.Error = Nothing, _
                                                                                           .Result = True, _
                                                                                           .Medias = cachedMedias, _
                                                                                           .UserState = userState, _
                                                                                           .MediaIds = mediaIds, _
                                                                                           .ThumbnailSize = thumbnailSize, _
                                                                                           .LanguageId = languageId})
            Catch ex As System.Net.WebException
                ' A synchronous network failure is reported as Result False with no Medias. The
                ' requested IDs, language and size are still echoed back.
                OnGetBulkMediaDataCompleted(New GetBulkMediaDataCompletedEventArgs() With {.Error = CreateErrorFromWebException(ex), _
                                                                                           .Result = False, _
                                                                                           .Medias = Nothing, _
                                                                                           .UserState = userState, _
                                                                                           .MediaIds = mediaIds, _
                                                                                           .ThumbnailSize = thumbnailSize, _
                                                                                           .LanguageId = languageId})
            End Try
        End Sub

        ''' <summary>
        ''' The single ID is wrapped in a one-element array and handed to the bulk overload. It
        ''' therefore shares that overload's URL, cache entry and GetBulkMediaDataCompleted event,
        ''' and its handler receives a one-element MediaIds with a Medias list.
        ''' </summary>
        Public Sub GetBulkMediaDataAsync(ByVal mediaId As Integer, ByVal languageId As Integer, ByVal thumbnailSize As SearchThumbnailSize, ByVal userState As Object) Implements Services.Interfaces.IPartnerService.GetBulkMediaDataAsync
            GetBulkMediaDataAsync(New Integer() {mediaId}, languageId, thumbnailSize, userState)
        End Sub

        ''' <summary>
        ''' stateObject must be the Tuple of IDs, language, size and userState built by the bulk
        ''' overload; any other type makes the CType throw.
        ''' </summary>
        Private Sub GetBulkMediaDataAsyncCallback(ByVal responseString As String, _
                                                  ByVal ex As Exception, _
                                                  ByVal stateObject As Object)
            Dim userStateParams = CType(stateObject, Tuple(Of IEnumerable(Of Integer), Integer, SearchThumbnailSize, Object))

            If ex Is Nothing Then
                ' The bulk reply is parsed as one JSON object, not an array; its members are read
                ' by key below.
                Dim jsonArray = _JsonParser.ParseIntoSingleObject(responseString)

                If jsonArray IsNot Nothing Then
                    ' Only members whose key parses to a positive integer are kept, and each value
                    ' is mapped to a Media in key enumeration order. For example, keys "0", "12"
                    ' and "35" give two items, mapped from "12" and "35". Keys are expected to be
                    ' integer text, because Integer.Parse throws on anything else and that
                    ' exception leaves the callback. ToList runs the mapping once, so the cache
                    ' and the event share one finished list.
                    Dim medias = (From m In jsonArray.Keys Where Integer.Parse(m) > 0 Select AutoMapper.Mapper.Map(Of JsonObject, Media)(jsonArray(m))).ToList()
                    ' The list is stored under the URL rebuilt from the echoed IDs, language and
                    ' size, which matches the key checked in GetBulkMediaDataAsync.
                    SetResultInCache(Of IEnumerable(Of Media))("GetBulkMediaData", EVROVAN.Utilities.RequestUrlHelper.GetBulkMediaDataUrl(userStateParams.Item1, userStateParams.Item2, userStateParams.Item3), medias)
                    OnGetBulkMediaDataCompleted(New GetBulkMediaDataCompletedEventArgs() With {.Error = Nothing, _
                                                                                               .UserState = userStateParams.Item4, _
                                                                                               .Result = True, _
                                                                                               .Medias = medias, _
                                                                                               .MediaIds = userStateParams.Item1, _
                                                                                               .LanguageId = userStateParams.Item2, _
                                                                                               .ThumbnailSize = userStateParams.Item3})
                Else
                    ' An unparseable reply is reported with an empty Code and the default message.
                    ' Nothing is cached, so the next bulk call retries the network.
                    OnGetBulkMediaDataCompleted(New GetBulkMediaDataCompletedEventArgs() With {.Error = New [Error]() With {.Code = "", .Message = TelrolinErrorMessages.GetDefaultMessage()}, _
                                                                                               .UserState = userStateParams.Item4, _
                                                                                               .Result = False, _
                                                                                               .Medias = Nothing, _
                                                                                               .MediaIds = userStateParams.Item1, _
                                                                                               .LanguageId = userStateParams.Item2, _
                                                                                               .ThumbnailSize = userStateParams.Item3})
                End If
            ElseIf TypeOf ex Is System.Net.WebException Then
                ' A network error raised during the request becomes a failed event carrying the
                ' original IDs and userState.
                OnGetBulkMediaDataCompleted(New GetBulkMediaDataCompletedEventArgs() With {.Error = CreateErrorFromWebException(ex), _
                                                                                           .UserState = userStateParams.Item4, _
                                                                                           .Result = False, _
                                                                                           .Medias = Nothing, _
                                                                                           .MediaIds = userStateParams.Item1, _
                                                                                           .LanguageId = userStateParams.Item2, _
                                                                                           .ThumbnailSize = userStateParams.Item3})
            Else
                ' Exceptions other than WebException propagate out of the callback, and no bulk
                ' completion event is raised for them.
                Throw ex
            End If
        End Sub

        ''' <summary>
        ''' Protected raiser for the bulk event. Without a handler attached, the result is silently
        ''' dropped.
        ''' </summary>
        Protected Sub OnGetBulkMediaDataCompleted(ByVal e As GetBulkMediaDataCompletedEventArgs)
            RaiseEvent GetBulkMediaDataCompleted(Me, e)
        End Sub


        ''' <summary>
        ''' Galleries for one media are reported through this event, with MediaId, LanguageId and
        ''' ThumbnailSize echoed back for matching.
        ''' </summary>
        Public Event GetMediaGalleriesCompleted As Services.Interfaces.IPartnerService.GetMediaGalleriesCompletedEventHandler Implements Services.Interfaces.IPartnerService.GetMediaGalleriesCompleted

        ''' <summary>
        ''' The URL is built once and reused as both the cache key and the request target, so the
        ''' lookup and the request cannot drift apart.
        ''' </summary>
        Public Sub GetMediaGalleriesAsync(ByVal mediaId As Integer, ByVal languageId As Integer, ByVal thumbnailSize As SearchThumbnailSize, ByVal userState As Object) Implements Services.Interfaces.IPartnerService.GetMediaGalleriesAsync
            Dim requestUrl = EVROVAN.Utilities.RequestUrlHelper.GetMediaGalleriesUrl(mediaId, languageId, thumbnailSize)
            Try
                Dim cachedGalleries = GetResultFromCache(Of IEnumerable(Of Gallery))("GetMediaGalleries", requestUrl, Nothing)

                If (cachedGalleries Is Nothing) Then
                    ' The state Tuple has the same shape as in GetMediaDataAsync but is routed to
                    ' the galleries callback. Exit Sub below leaves the event to that callback.
                    _Requester.GetResponseAsync(requestUrl, AddressOf GetMediaGalleriesAsyncCallback, New Tuple(Of Integer, Integer, SearchThumbnailSize, Object)(mediaId, languageId, thumbnailSize, userState), "GET", Nothing)
                    Exit Sub
                End If

                ' On a cache hit the cached gallery sequence is returned synchronously as a
                ' success.
                OnGetMediaGalleriesCompleted(New GetMediaGalleriesCompletedEventArgs() With {.Error = Nothing, .Result = True, .Galleries = cachedGalleries, _
                                                                                             .UserState = userState, .MediaId = mediaId, .LanguageId = languageId, .ThumbnailSize = thumbnailSize})
            Catch ex As System.Net.WebException
                ' A synchronous network failure becomes a failed event with no Galleries.
                OnGetMediaGalleriesCompleted(New GetMediaGalleriesCompletedEventArgs() With {.Error = CreateErrorFromWebException(ex), .Result = False, .Galleries = Nothing, _
                                                                                             .UserState = userState, .MediaId = mediaId, .LanguageId = languageId, .ThumbnailSize = thumbnailSize})
            End Try
        End Sub

        Private Sub GetMediaGalleriesAsyncCallback(ByVal responseString As String, _
                                                   ByVal ex As Exception, _
                                                   ByVal stateObject As Object)
            ' Unpacks mediaId, languageId, thumbnail size and userState from the Tuple built in
            ' GetMediaGalleriesAsync.
            Dim userStateParams = CType(stateObject, Tuple(Of Integer, Integer, SearchThumbnailSize, Object))

            If ex Is Nothing Then
                ' Galleries arrive as a JSON array, so the array parser is used and the whole
                ' sequence is mapped in a single AutoMapper call.
                Dim jsonObject = _JsonParser.ParseIntoArrayObjects(responseString)

                If jsonObject IsNot Nothing Then
                    Dim galleries = AutoMapper.Mapper.Map(Of IEnumerable(Of JsonObject), IEnumerable(Of Gallery))(jsonObject)
                    ' The cache key is rebuilt from the Tuple because requestUrl was local to
                    ' GetMediaGalleriesAsync. Both come from the same helper call with the same
                    ' arguments, so the keys match.
                    SetResultInCache(Of IEnumerable(Of Gallery))("GetMediaGalleries", EVROVAN.Utilities.RequestUrlHelper.GetMediaGalleriesUrl(userStateParams.Item1, userStateParams.Item2, userStateParams.Item3), galleries)
                    OnGetMediaGalleriesCompleted(New GetMediaGalleriesCompletedEventArgs() With {.Error = Nothing, _
                                                                                                 .UserState = userStateParams.Item4, _
                                                                                                 .Result = True, _
                                                                                                 .Galleries = galleries, _
                                                                                                 .MediaId = userStateParams.Item1, _
                                                                                                 .LanguageId = userStateParams.Item2, _
                                                                                                 .ThumbnailSize = userStateParams.Item3})
                Else
                    ' A Nothing parse result is reported with an empty Code and the default
                    ' message, and nothing is cached.
                    OnGetMediaGalleriesCompleted(New GetMediaGalleriesCompletedEventArgs() With {.Error = New [Error]() With {.Code = "", .Message = TelrolinErrorMessages.GetDefaultMessage()}, _
                                                                                                 .UserState = userStateParams.Item4, _
                                                                                                 .Result = False, _
                                                                                                 .Galleries = Nothing, _
                                                                                                 .MediaId = userStateParams.Item1, _
                                                                                                 .LanguageId = userStateParams.Item2, _
                                                                                                 .ThumbnailSize = userStateParams.Item3})
                End If
            ElseIf TypeOf ex Is System.Net.WebException Then
                ' A network error during the request is reported as a failed galleries event.
                OnGetMediaGalleriesCompleted(New GetMediaGalleriesCompletedEventArgs() With {.Error = CreateErrorFromWebException(ex), _
                                                                                             .UserState = userStateParams.Item4, _
                                                                                             .Result = False, _
                                                                                             .Galleries = Nothing, _
                                                                                             .MediaId = userStateParams.Item1, _
                                                                                             .LanguageId = userStateParams.Item2, _
                                                                                             .ThumbnailSize = userStateParams.Item3})
            Else
                ' Non-network exceptions propagate from the callback without raising
                ' GetMediaGalleriesCompleted.
                Throw ex
            End If
        End Sub

        ''' <summary>
        ''' Protected raiser for the galleries event.
        ''' </summary>
        Protected Sub OnGetMediaGalleriesCompleted(ByVal e As GetMediaGalleriesCompletedEventArgs)
            RaiseEvent GetMediaGalleriesCompleted(Me, e)
        End Sub

        ''' <summary>
        ''' Raised for comp lookups, carrying only MediaId and UserState for matching because the
        ''' comp depends on nothing else.
        ''' </summary>
        Public Event GetMediaCompCompleted As Services.Interfaces.IPartnerService.GetMediaCompCompletedEventHandler Implements Services.Interfaces.IPartnerService.GetMediaCompCompleted

        ''' <summary>
        ''' The comp URL depends only on mediaId, so the cache key and the state Tuple carry just
        ''' mediaId and userState.
        ''' </summary>
        Public Sub GetMediaCompAsync(ByVal mediaId As Integer, ByVal userState As Object) Implements Services.Interfaces.IPartnerService.GetMediaCompAsync
            Try
                Dim cachedImage = GetResultFromCache(Of Image)("GetMediaComp", EVROVAN.Utilities.RequestUrlHelper.GetMediaCompUrl(mediaId), Nothing)

                If (cachedImage Is Nothing) Then
                    ' Tuple(Of Integer, Object) holds mediaId as Item1 and userState as Item2; the
                    ' callback relies on that order.
                    _Requester.GetResponseAsync(EVROVAN.Utilities.RequestUrlHelper.GetMediaCompUrl(mediaId), AddressOf GetMediaCompAsyncCallback, New Tuple(Of Integer, Object)(mediaId, userState), "GET", Nothing)
                    Exit Sub
                End If

                ' On a cache hit the cached Image is returned synchronously as a success.
                OnGetMediaCompCompleted(New GetMediaCompCompletedEventArgs() With {.Error = Nothing, _
                                                                                   .Result = True, _
                                                                                   .Image = cachedImage, _
                                                                                   .UserState = userState, _
                                                                                   .MediaId = mediaId})
            Catch ex As System.Net.WebException
                ' A synchronous network failure becomes a failed event with no Image.
                OnGetMediaCompCompleted(New GetMediaCompCompletedEventArgs() With {.Error = CreateErrorFromWebException(ex), _
                                                                                   .Result = False, _
                                                                                   .Image = Nothing, _
                                                                                   .UserState = userState, _
                                                                                   .MediaId = mediaId})
            End Try
        End Sub

        Private Sub GetMediaCompAsyncCallback(ByVal responseString As String, _
                                              ByVal ex As Exception, _
                                              ByVal stateObject As Object)
            ' Item1 is the media ID and Item2 is the caller's userState, as packed in
            ' GetMediaCompAsync.
            Dim userStateParams = CType(stateObject, Tuple(Of Integer, Object))

            If ex Is Nothing Then
                Dim jsonObject = _JsonParser.ParseIntoSingleObject(responseString)

                If jsonObject IsNot Nothing Then
                    ' The JSON object is mapped to an Image entity, and that mapped object, not
                    ' the raw response text, is what gets cached and returned.
                    Dim imagePath = AutoMapper.Mapper.Map(Of JsonObject, Image)(jsonObject)
                    ' The cache key is rebuilt from the media ID alone, matching the lookup in
                    ' GetMediaCompAsync.
                    SetResultInCache(Of Image)("GetMediaComp", EVROVAN.Utilities.RequestUrlHelper.GetMediaCompUrl(userStateParams.Item1), imagePath)
                    OnGetMediaCompCompleted(New GetMediaCompCompletedEventArgs() With {.Error = Nothing, _
                                                                                       .UserState = userStateParams.Item2, _
                                                                                       .Result = True, _
                                                                                       .Image = imagePath, _
                                                                                       .MediaId = userStateParams.Item1})
                Else
                    ' An unparseable reply produces a failure with an empty Code and the default
                    ' message, and no cache write.
                    OnGetMediaCompCompleted(New GetMediaCompCompletedEventArgs() With {.Error = New [Error]() With {.Code = "", .Message = TelrolinErrorMessages.GetDefaultMessage()}, _
                                                                                       .UserState = userStateParams.Item2, _
                                                                                       .Result = False, _
                                                                                       .Image = Nothing, _
                                                                                       .MediaId = userStateParams.Item1})
                End If
            ElseIf TypeOf ex Is System.Net.WebException Then
                ' A network failure reported by the requester becomes a failed comp event.
                OnGetMediaCompCompleted(New GetMediaCompCompletedEventArgs() With {.Error = CreateErrorFromWebException(ex), _
                                                                                   .UserState = userStateParams.Item2, _
                                                                                   .Result = False, _
                                                                                   .Image = Nothing, _
                                                                                   .MediaId = userStateParams.Item1})
            Else
                ' Other exceptions leave the callback, and no GetMediaCompCompleted is raised.
                Throw ex
            End If
        End Sub

        ''' <summary>
        ''' Protected raiser for the comp event.
        ''' </summary>
        Protected Sub OnGetMediaCompCompleted(ByVal e As GetMediaCompCompletedEventArgs)
            RaiseEvent GetMediaCompCompleted(Me, e)
        End Sub

        ''' <summary>
        ''' Fetches raw bytes from a URL supplied by the caller. The URL string itself, under
        ''' "GetMediaCompFromMediaUrl", is the cache key, so two different spellings of one address
        ''' are cached separately.
        ''' </summary>
        Public Sub GetMediaCompFromMediaUrlAsync(ByVal url As String, ByVal userState As Object) Implements Services.Interfaces.IPartnerService.GetMediaCompFromMediaUrlAsync
            Try
                Dim imageArray = GetResultFromCache(Of Byte())("GetMediaCompFromMediaUrl", url, Nothing)

                If (imageArray Is Nothing) Then
                    ' The byte-oriented requester call is used, so no JSON parsing applies here.
                    ' The (url, userState) Tuple is the state handed to
                    ' GetMediaCompFromMediaUrlAsyncCallback.
                    _Requester.GetResponseBytesAsync(url, AddressOf GetMediaCompFromMediaUrlAsyncCallback, New Tuple(Of String, Object)(url, userState), "GET", Nothing)
                    Exit Sub
                End If

                ' On a cache hit ImageArray is the cached byte array, and the event is raised
                ' before this method returns.
                OnGetMediaCompFromMediaUrlCompleted(New GetMediaCompFromMediaUrlCompletedEventArgs() With {.Error = Nothing, _
                                                                                                           .Result = True, _
                                                                                                           .ImageArray = imageArray, _
                                                                                                           .Url = url, _
                                                                                                           .UserState = userState})
            Catch ex As System.Net.WebException
                ' A synchronous network failure is reported as Result False with no bytes. The Url
                ' is echoed so the handler knows which image failed.
                OnGetMediaCompFromMediaUrlCompleted(New GetMediaCompFromMediaUrlCompletedEventArgs() With {.Error = CreateErrorFromWebException(ex), _
                                                                                                           .Result = False, _
                                                                                                           .ImageArray = Nothing, _
                                                                                                           .Url = url, _
                                                                                                           .UserState = userState})
            End Try
        End Sub
    End Class
End Namespace
