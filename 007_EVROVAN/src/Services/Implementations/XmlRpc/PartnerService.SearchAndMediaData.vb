' Fetches country lists, search results, media data and media galleries from an XML-RPC backend
' and maps each response to entity objects with AutoMapper. Synchronous methods call a proxy
' directly or through ExecuteQuery and hand any exception to ManageException. Asynchronous methods
' first look in the result cache: on a hit they raise the completed event at once, and on a miss
' they start a Begin call whose callback maps the response, stores it in the cache and raises the
' same event. Each callback gets back the original arguments from a tuple passed as async state,
' so that tuple's type and item order must match what the callback casts to. XML-RPC faults become
' mapped Error objects; other exceptions become an Error with an empty code in callbacks but are
' rethrown when starting a call.
Imports System.Diagnostics.Contracts
Imports AutoMapper
Imports CookComputing.XmlRpc
Imports EVROVAN.Entities
Imports EVROVAN.Extensions
Imports EVROVAN.Services.EventArgs
Imports EVROVAN.XmlRpc.Interfaces
Imports EVROVAN.Services.Interfaces

Namespace Services.Implementations.XmlRpc
Partial Public Class PartnerService
    Inherits BaseService
    Implements IPartnerService


    ''' <summary>
    ''' Completes a country request by ending the call on the ISearch client that began it and
    ''' mapping the returned struct array to Country entities. The async state must be a Tuple(Of
    ''' Integer, Object); only its second item, the caller's user state, is passed on. Unlike the
    ''' other callbacks, nothing is written to the cache here.
    ''' </summary>
    Private Sub GetCountriesCallBack(asr As IAsyncResult)
        Dim result = DirectCast(asr, XmlRpcAsyncResult)
        Dim searchClient = DirectCast(result.ClientProtocol, ISearch)
        Dim state = DirectCast(result.AsyncState, Tuple(Of Integer, Object))
        Try
            Dim response = searchClient.EndGetCountries(asr)
            Dim countries = Mapper.Map(Of XmlRpcStruct(), IEnumerable(Of Country))(response)
            OnGetCountriesCompleted(New GetCountriesCompletedEventArgs() With {.Error = Nothing, .Result = True, .Countries = countries, .UserState = state.Item2})
        Catch ex As Exception
            ' Server faults carry their own code and message, so they are mapped through
            ' AutoMapper rather than built by hand.
            If TypeOf ex Is XmlRpcFaultException Then
                Dim xmlRpcException = DirectCast(ex, XmlRpcFaultException)
                OnGetCountriesCompleted(New GetCountriesCompletedEventArgs() With {.Error = Mapper.Map(Of XmlRpcFaultException, [Error])(xmlRpcException), .Result = False, .UserState = state.Item2})
            Else
                ' Any other exception is reported with its message and an empty code.
                OnGetCountriesCompleted(New GetCountriesCompletedEventArgs() With {.Error = New [Error] With {.Code = "", .Message = ex.Message}, .Result = False, .UserState = state.Item2})
            End If
        End Try
    End Sub

    Public Event GetCountriesCompleted As IPartnerService.GetCountriesCompletedEventHandler Implements IPartnerService.GetCountriesCompleted

    Protected Sub OnGetCountriesCompleted(e As GetCountriesCompletedEventArgs)
        ' RaiseEvent does nothing when no handler is attached, so a completion with no subscriber
        ' is silently dropped.
        RaiseEvent GetCountriesCompleted(Me, e)
    End Sub

    Public Event GetSearchResultsCompleted As IPartnerService.GetSearchResultsCompletedEventHandler Implements IPartnerService.GetSearchResultsCompleted

    ''' <summary>
    ''' Returns the search results and sets numberOfResults through ByRef. If an exception reaches
    ''' ManageException and it returns, the result is Nothing and numberOfResults keeps whatever
    ''' value it had when the exception was thrown.
    ''' </summary>
    Public Function GetSearchResults(request As SearchRequest, ByRef numberOfResults As Integer, Optional columns As SearchResultsColumns = SearchResultsColumns.Base, Optional useCache As Boolean = False) As IEnumerable(Of Media) Implements IPartnerService.GetSearchResults
        Contract.Requires(Of ArgumentNullException)(request IsNot Nothing, "request must be not null!")

        Dim result As IEnumerable(Of Media) = Nothing
        Dim cachedResults As Tuple(Of IEnumerable(Of Media), Integer)
        Try
            If useCache Then
                ' The cache key is the method name plus the request and the columns. useCache only
                ' controls this read: the write below happens either way.
                cachedResults = Me.GetResultFromCache(Of Tuple(Of IEnumerable(Of Media), Integer))("GetSearchResults", request, columns)
                If (cachedResults IsNot Nothing) Then
                    result = cachedResults.Item1
                    numberOfResults = cachedResults.Item2
                End If
            End If
            If (result Is Nothing) Then
                Dim req = Mapper.Map(Of EVROVAN.Entities.SearchRequest, EVROVAN.XmlRpc.SearchRequest)(request)
                Dim response = SearchProxy.GetSearchResults(Authentication, req, EVROVAN.XmlRpc.SearchResultColumns.FromEntityColumns(columns))
                ' Falls back to -1 when the response has no nb_results entry, so callers can tell
                ' a missing count from zero hits.
                numberOfResults = response.GetValueOrDefault("nb_results", -1)
                ' Only struct values become Media, which drops the nb_results number. For example,
                ' a response holding nb_results = 2 and two struct values yields two Media and a
                ' count of 2.
                result = Mapper.Map(Of XmlRpcStruct(), IEnumerable(Of Media))(response.Values.OfType(Of XmlRpcStruct).ToArray)
                ' The result is stored even when useCache is False, so a later call with useCache
                ' True can be served from it.
                Me.SetResultInCache(Of Tuple(Of IEnumerable(Of Media), Integer))("GetSearchResults", New Tuple(Of IEnumerable(Of Media), Integer)(result, numberOfResults), request, columns)
            End If
        Catch ex As Exception
            ManageException(ex)
        End Try
        Return result
    End Function

    Public Sub GetSearchResultsAsync(request As SearchRequest, userState As Object, Optional useCache As Boolean = False) Implements IPartnerService.GetSearchResultsAsync
        Contract.Requires(Of ArgumentNullException)(request IsNot Nothing, "request must be not null!")

        ' Uses the Base column set when the caller gives none.
        GetSearchResultsAsync(request, SearchResultsColumns.Base, userState, useCache)
    End Sub

    ''' <summary>
    ''' On a cache hit the completed event is raised before this method returns, on the caller's
    ''' thread. On a miss the request and columns travel in the async state so the callback can
    ''' rebuild the same cache key.
    ''' </summary>
    Public Sub GetSearchResultsAsync(request As SearchRequest, columns As SearchResultsColumns, userState As Object, Optional useCache As Boolean = False) Implements IPartnerService.GetSearchResultsAsync
        Contract.Requires(Of ArgumentNullException)(request IsNot Nothing, "request must be not null!")

        Try
            Dim numOfResults As Integer
            Dim resultColumns() As String
            Dim mediaList As IEnumerable(Of Media) = Nothing
            ' -1 matches the missing-count value used when a response has no nb_results entry.
            numOfResults = -1
            If useCache Then
                Dim cachedResult = Me.GetResultFromCache(Of Tuple(Of IEnumerable(Of Media), Integer))("GetSearchResults", request, columns)
                If cachedResult IsNot Nothing Then
                    mediaList = cachedResult.Item1
                    numOfResults = cachedResult.Item2
                End If
            End If
            If mediaList Is Nothing Then
                Dim req = Mapper.Map(Of EVROVAN.Entities.SearchRequest, EVROVAN.XmlRpc.SearchRequest)(request)
                resultColumns = EVROVAN.XmlRpc.SearchResultColumns.FromEntityColumns(columns)
                SearchProxy.BeginGetSearchResults(Authentication, req, resultColumns, AddressOf GetSearchResultsCallBack, New Tuple(Of SearchRequest, SearchResultsColumns, Object)(request, columns, userState))
            Else
                OnGetSearchResultsCompleted(New GetSearchResultsCompletedEventArgs() With {.Error = Nothing, .Result = True, .MediaList = mediaList, .NumberOfResults = numOfResults, .UserState = userState})
            End If
        Catch ex As Exception
            ' Only XML-RPC faults raised while starting the call are reported through the event,
            ' with no MediaList or count. Any other exception propagates to the caller.
            If TypeOf ex Is XmlRpcFaultException Then
                Dim xmlRpcException As XmlRpcFaultException = ex
                OnGetSearchResultsCompleted(New GetSearchResultsCompletedEventArgs() With {.Error = Mapper.Map(Of XmlRpcFaultException, [Error])(xmlRpcException), .Result = False, .UserState = userState})
            Else
                Throw
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Ends the search call, then maps and caches the results the same way as the synchronous path.
    ''' </summary>
    Private Sub GetSearchResultsCallBack(asr As IAsyncResult)
        Dim result = DirectCast(asr, XmlRpcAsyncResult)
        Dim searchClient = DirectCast(result.ClientProtocol, ISearch)
        Dim state = DirectCast(result.AsyncState, Tuple(Of SearchRequest, SearchResultsColumns, Object))
        Try
            Dim response = searchClient.EndGetSearchResults(asr)
            Dim numberOfResults = response.GetValueOrDefault("nb_results", -1)
            Dim medias = Mapper.Map(Of XmlRpcStruct(), IEnumerable(Of Media))(response.Values.OfType(Of XmlRpcStruct).ToArray)
            ' The key is rebuilt from state items 1 and 2, matching the read in both
            ' GetSearchResults methods, so async results also serve later synchronous lookups.
            Me.SetResultInCache(Of Tuple(Of IEnumerable(Of Media), Integer))("GetSearchResults", New Tuple(Of IEnumerable(Of Media), Integer)(medias, numberOfResults), state.Item1, state.Item2)
            OnGetSearchResultsCompleted(New GetSearchResultsCompletedEventArgs() With {.Error = Nothing, .Result = True, .MediaList = medias, .NumberOfResults = numberOfResults, .UserState = state.Item3})
        Catch ex As Exception
            If TypeOf ex Is XmlRpcFaultException Then
                Dim xmlRpcException As XmlRpcFaultException = ex
                OnGetSearchResultsCompleted(New GetSearchResultsCompletedEventArgs() With {.Error = Mapper.Map(Of XmlRpcFaultException, [Error])(xmlRpcException), .Result = False, .UserState = state.Item3})
            Else
                ' A non-fault failure is turned into an Error with an empty code, so the exception
                ' never escapes the callback.
                OnGetSearchResultsCompleted(New GetSearchResultsCompletedEventArgs() With {.Error = New [Error] With {.Code = "", .Message = ex.Message}, .Result = False, .UserState = state.Item3})
            End If
        End Try

    End Sub

    Protected Sub OnGetSearchResultsCompleted(e As GetSearchResultsCompletedEventArgs)
        RaiseEvent GetSearchResultsCompleted(Me, e)
    End Sub

    ''' <summary>
    ''' Both ids must be positive. ExecuteQuery receives the method name, the delegate that calls
    ''' the proxy, and the key values Authentication, mediaId, languageId and thumbnailSize.
    ''' </summary>
    Public Function GetMediaData(mediaId As Integer, languageId As Integer, thumbnailSize As SearchThumbnailSize) As Media Implements IPartnerService.GetMediaData
        Contract.Requires(Of ArgumentException)(languageId > 0, "languageId must be grater then zero!")
        Contract.Requires(Of ArgumentException)(mediaId > 0, "mediaId must be grater then zero!")

        Dim result As Media = Nothing
        Try
            ' The entity thumbnail size is converted to its XML-RPC form before the call. This
            ' proxy takes the size before languageId.
            result = Me.ExecuteQuery(Of Media)("GetMediaData", Function() MediaDataProxy.GetMediaData(Authentication, mediaId, EVROVAN.XmlRpc.SearchThumbnailSize.FromEntitySize(thumbnailSize), languageId), Authentication, mediaId, languageId, thumbnailSize)
        Catch ex As Exception
            ManageException(ex)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Always consults the cache, because there is no useCache flag. The key values are the same
    ''' ones passed to ExecuteQuery in GetMediaData.
    ''' </summary>
    Public Sub GetMediaDataAsync(mediaId As Integer, languageId As Integer, thumbnailSize As SearchThumbnailSize, userState As Object) Implements IPartnerService.GetMediaDataAsync
        Contract.Requires(Of ArgumentException)(languageId > 0, "languageId must be grater then zero!")
        Contract.Requires(Of ArgumentException)(mediaId > 0, "mediaId must be grater then zero!")

        Try

            Dim cachedMedia = Me.GetResultFromCache(Of Media)("GetMediaData", Authentication, mediaId, languageId, thumbnailSize)
            If cachedMedia Is Nothing Then
                ' The callback reads the ids and size back from Item1 to Item3 to rebuild the
                ' cache key, so reordering this tuple would store entries under a different key.
                MediaDataProxy.BeginGetMediaData(Authentication, mediaId, EVROVAN.XmlRpc.SearchThumbnailSize.FromEntitySize(thumbnailSize), languageId, AddressOf GetMediaDataCallBack, New Tuple(Of Integer, Integer, SearchThumbnailSize, Object)(mediaId, languageId, thumbnailSize, userState))
            Else
                ' A cached media is delivered synchronously, before this method returns.
                OnGetMediaDataCompleted(New GetMediaDataCompletedEventArgs() With {.Error = Nothing, .Result = True, .Media = cachedMedia, .UserState = userState})
            End If
        Catch ex As Exception
            If TypeOf ex Is XmlRpcFaultException Then
                Dim xmlRpcException As XmlRpcFaultException = ex
                OnGetMediaDataCompleted(New GetMediaDataCompletedEventArgs() With {.Error = Mapper.Map(Of XmlRpcFaultException, [Error])(xmlRpcException), .Result = False, .UserState = userState})
            Else
                Throw
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Authentication is read again here rather than carried in the state, so the cache entry uses
    ''' its value at completion time.
    ''' </summary>
    Private Sub GetMediaDataCallBack(asr As IAsyncResult)
        Dim result = DirectCast(asr, XmlRpcAsyncResult)
        Dim mediaProxy = DirectCast(result.ClientProtocol, IMediaData)
        Dim state = DirectCast(result.AsyncState, Tuple(Of Integer, Integer, SearchThumbnailSize, Object))
        Try
            Dim response = mediaProxy.EndGetMediaData(asr)
            Dim mappedMedia = Mapper.Map(Of XmlRpcStruct, Media)(response)
            Me.SetResultInCache(Of Media)("GetMediaData", mappedMedia, Authentication, state.Item1, state.Item2, state.Item3)
            OnGetMediaDataCompleted(New GetMediaDataCompletedEventArgs() With {.Error = Nothing, .Result = True, .Media = mappedMedia, .UserState = state.Item4})
        Catch ex As Exception
            If TypeOf ex Is XmlRpcFaultException Then
                Dim xmlRpcException As XmlRpcFaultException = ex
                OnGetMediaDataCompleted(New GetMediaDataCompletedEventArgs() With {.Error = Mapper.Map(Of XmlRpcFaultException, [Error])(xmlRpcException), .Result = False, .UserState = state.Item4})
            Else
                ' As in the other callbacks, a non-fault error keeps only the exception message.
                OnGetMediaDataCompleted(New GetMediaDataCompletedEventArgs() With {.Error = New [Error] With {.Code = "", .Message = ex.Message}, .Result = False, .UserState = state.Item4})
            End If
        End Try
    End Sub

    Public Event GetMediaDataCompleted As IPartnerService.GetMediaDataCompletedEventHandler Implements IPartnerService.GetMediaDataCompleted

    Protected Sub OnGetMediaDataCompleted(e As GetMediaDataCompletedEventArgs)
        RaiseEvent GetMediaDataCompleted(Me, e)
    End Sub

    ''' <summary>
    ''' Same validation as GetMediaData, but this proxy takes languageId before the thumbnail size.
    ''' </summary>
    Public Function GetMediaGalleries(mediaId As Integer, languageId As Integer, thumbnailSize As SearchThumbnailSize) As IEnumerable(Of Gallery) Implements IPartnerService.GetMediaGalleries
        Contract.Requires(Of ArgumentException)(languageId > 0, "languageId must be grater then zero!")
        Contract.Requires(Of ArgumentException)(mediaId > 0, "mediaId must be grater then zero!")

        Dim result As IEnumerable(Of Gallery) = Nothing
        Try
            result = Me.ExecuteQuery(Of IEnumerable(Of Gallery))("GetMediaGalleries", Function() MediaDataProxy.GetMediaGalleries(Authentication, mediaId, languageId, EVROVAN.XmlRpc.SearchThumbnailSize.FromEntitySize(thumbnailSize)), Authentication, mediaId, languageId, thumbnailSize)
        Catch ex As Exception
            ManageException(ex)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' The event arguments always carry the MediaId, including on faults, so a handler can tell
    ''' which media a result belongs to when several requests are pending.
    ''' </summary>
    Public Sub GetMediaGalleriesAsync(mediaId As Integer, languageId As Integer, thumbnailSize As SearchThumbnailSize, userState As Object) Implements IPartnerService.GetMediaGalleriesAsync
        Contract.Requires(Of ArgumentException)(languageId > 0, "languageId must be grater then zero!")
        Contract.Requires(Of ArgumentException)(mediaId > 0, "mediaId must be grater then zero!")

        Try
            Dim galleries As IEnumerable(Of Gallery) = Me.GetResultFromCache(Of IEnumerable(Of Gallery))("GetMediaGalleries", Authentication, mediaId, languageId, thumbnailSize)
            If galleries Is Nothing Then
                ' The state tuple has the same shape and order as the one used for media data.
                MediaDataProxy.BeginGetMediaGalleries(Authentication, mediaId, languageId, EVROVAN.XmlRpc.SearchThumbnailSize.FromEntitySize(thumbnailSize), AddressOf GetMediaGalleriesCallBack, New Tuple(Of Integer, Integer, SearchThumbnailSize, Object)(mediaId, languageId, thumbnailSize, userState))
            Else
                ' A cache hit is raised synchronously.
                OnGetMediaGalleriesCompleted(New GetMediaGalleriesCompletedEventArgs() With {.Error = Nothing, .Result = True, .Galleries = galleries, .MediaId = mediaId, .UserState = userState})
            End If
        Catch ex As Exception
            If TypeOf ex Is XmlRpcFaultException Then
                Dim xmlRpcException As XmlRpcFaultException = ex
                ' A fault at start is reported with its MediaId but no galleries; any other
                ' exception is rethrown.
                OnGetMediaGalleriesCompleted(New GetMediaGalleriesCompletedEventArgs() With {.Error = Mapper.Map(Of XmlRpcFaultException, [Error])(xmlRpcException), .Result = False, .UserState = userState, .MediaId = mediaId})
            Else
                Throw
            End If
        End Try
    End Sub

End Class
End Namespace
