' Fetches galleries, seasonal gallery themes, countries and search results from a REST backend
' using an event-based asynchronous pattern. Each public ...Async method first looks up a cache
' keyed by an operation name plus the request URL, and on a hit raises its Completed event at
' once. On a miss it starts a GET through _Requester, passing a Tuple that carries the call's
' arguments and userState. The matching private callback parses the JSON, maps it to entity types
' with AutoMapper, stores the mapped result under the same key and raises the same Completed event
' through its protected On... method. A WebException, whether thrown while starting the request or
' handed to the callback, becomes a Completed event with Result False and an Error from
' CreateErrorFromWebException, while other exceptions are rethrown.
Imports EVROVAN.Entities
Imports EVROVAN.Json
Imports EVROVAN.Services.EventArgs
Imports EVROVAN.Services.Interfaces
Imports EVROVAN.Utilities
Imports System.Linq
Imports System.Net

Namespace Services.Implementations.Rest
Partial Public Class PartnerService
    Inherits BaseService
    Implements IPartnerService

#Region "GetGalleries"
    ''' <summary>
    ''' Results reach callers only through this event: it is raised on a cache hit, after a parsed
    ''' response, on an unparsed response and on a web failure.
    ''' </summary>
    Public Event GetGalleriesCompleted As Interfaces.IPartnerService.GetGalleriesCompletedEventHandler Implements Interfaces.IPartnerService.GetGalleriesCompleted
    ''' <summary>
    ''' On a cache hit the event is raised synchronously before this method returns, so handlers
    ''' must be attached before the call.
    ''' </summary>
    Public Sub GetGalleriesAsync(languageId As Integer, thumbnailSize As GalleryThumbnailSize, userState As Object) Implements Interfaces.IPartnerService.GetGalleriesAsync
        Try
            ' The key pairs the fixed name "GetGalleries" with the URL built from languageId and
            ' thumbnailSize, so each language and size combination is cached separately; the
            ' callback must rebuild this identical key when storing.
            Dim cachedResult = GetResultFromCache(Of IEnumerable(Of Gallery))("GetGalleries", RequestUrlHelper.GetGalleriesUrl(languageId, thumbnailSize), Nothing)
            If (cachedResult Is Nothing) Then
                ' The Tuple carries languageId and thumbnailSize so the callback can rebuild the
                ' cache key, and userState so it can be echoed back in the event args.
                _Requester.GetResponseAsync(RequestUrlHelper.GetGalleriesUrl(languageId, thumbnailSize), AddressOf GetGalleriesAsyncCallback, New Tuple(Of Integer, GalleryThumbnailSize, Object)(languageId, thumbnailSize, userState), "GET", Nothing)
            Else
                OnGetGalleriesCompleted(New GetGalleriesCompletedEventArgs() With {.Galleries = cachedResult, .Error = Nothing, .UserState = userState, .Result = True, .LanguageId = languageId})
            End If
        Catch ex As Exception
            ' Only a WebException becomes a failed event; anything else thrown while building the
            ' URL, reading the cache or starting the request reaches the caller.
            If TypeOf (ex) Is WebException Then
                OnGetGalleriesCompleted(New GetGalleriesCompletedEventArgs() With {.Galleries = Nothing, .Error = CreateErrorFromWebException(DirectCast(ex, WebException)), .UserState = userState, .Result = False, .LanguageId = languageId})
            Else
                Throw
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Invoked by _Requester with either a response body or an exception; stateObject has to be the
    ''' three-item Tuple built in GetGalleriesAsync, since the assignment below converts it to that
    ''' type.
    ''' </summary>
    Private Sub GetGalleriesAsyncCallback(ByVal responseString As String, ByVal ex As Exception, ByVal stateObject As Object)
        Dim state As Tuple(Of Integer, GalleryThumbnailSize, Object) = stateObject
        If (ex Is Nothing) Then
            ' When the parser returns Nothing, nothing is mapped or cached, and a failed event
            ' carrying the default message from TelrolinErrorMessages is raised instead.
            Dim result = _JsonParser.ParseIntoArrayObjects(responseString)
            If (result IsNot Nothing) Then
                Dim galleries As IEnumerable(Of Gallery) = AutoMapper.Mapper.Map(Of IEnumerable(Of JsonObject), IEnumerable(Of Gallery))(result)
                ' Only successfully mapped results are stored, so a later call with the same
                ' language and size is answered from cache without a request.
                SetResultInCache("GetGalleries", RequestUrlHelper.GetGalleriesUrl(state.Item1, state.Item2), galleries)
                OnGetGalleriesCompleted(New GetGalleriesCompletedEventArgs() With {.Galleries = galleries, .Error = Nothing, .UserState = state.Item3, .Result = True, .LanguageId = state.Item1})
            Else
                OnGetGalleriesCompleted(New GetGalleriesCompletedEventArgs() With {.Galleries = Nothing, .Error = New [Error]() With {.Code = "", .Message = TelrolinErrorMessages.GetDefaultMessage()}, .UserState = state.Item3, .Result = False, .LanguageId = state.Item1})
            End If
        Else
            ' A non-web exception is rethrown from inside the callback, so it surfaces wherever
            ' _Requester invokes the callback rather than at the original caller.
            If (TypeOf (ex) Is WebException) Then
                OnGetGalleriesCompleted(New GetGalleriesCompletedEventArgs() With {.Galleries = Nothing, .Error = CreateErrorFromWebException(DirectCast(ex, WebException)), .UserState = state.Item3, .Result = False, .LanguageId = state.Item1})
            Else
                Throw ex
            End If
        End If
    End Sub
    ''' <summary>
    ''' Single point that raises GetGalleriesCompleted, used by the cache, response and error paths
    ''' alike.
    ''' </summary>
    Protected Sub OnGetGalleriesCompleted(e As GetGalleriesCompletedEventArgs)
        RaiseEvent GetGalleriesCompleted(Me, e)
    End Sub
#End Region

#Region "GetSeasonalGalleries"
    Public Event GetSeasonalGalleriesCompleted As Interfaces.IPartnerService.GetSeasonalGalleriesCompletedEventHandler Implements Interfaces.IPartnerService.GetSeasonalGalleriesCompleted
    ''' <summary>
    ''' Same cache-then-request flow as GetGalleriesAsync, with themeId added to both the URL-based
    ''' cache key and the state Tuple; a Nothing themeId is passed on to the URL helper as is.
    ''' </summary>
    Public Sub GetSeasonalGalleriesAsync(languageId As Integer, thumbnailSize As GalleryThumbnailSize, themeId As Integer?, userState As Object) Implements Interfaces.IPartnerService.GetSeasonalGalleriesAsync
        Try
            Dim cachedResult = Me.GetResultFromCache(Of IEnumerable(Of GalleryTheme))("GetSeasonalGalleries", RequestUrlHelper.GetSeasonalGalleriesUrl(languageId, thumbnailSize, themeId), Nothing)
            If cachedResult Is Nothing Then
                _Requester.GetResponseAsync(RequestUrlHelper.GetSeasonalGalleriesUrl(languageId, thumbnailSize, themeId), AddressOf GetSeasonalGalleriesAsyncCallback, New Tuple(Of Integer, GalleryThumbnailSize, Integer?, Object)(languageId, thumbnailSize, themeId, userState), "GET", Nothing)
            Else
                ' Unlike the galleries args, these echo thumbnailSize and themeId as well as
                ' languageId, on every path, so handlers can tell which request completed.
                Me.OnGetSeasonalGalleriesCompleted(New GetSeasonalGalleriesCompletedEventArgs() With {.Error = Nothing, .UserState = userState, .Result = True, .GalleryThemes = cachedResult, .LanguageId = languageId, .ThemeId = themeId, .ThumbnailSize = thumbnailSize})
            End If
        Catch ex As Exception
            If TypeOf ex Is WebException Then
                Me.OnGetSeasonalGalleriesCompleted(New GetSeasonalGalleriesCompletedEventArgs() With {.Error = Me.CreateErrorFromWebException(DirectCast(ex, WebException)), .UserState = userState, .Result = False, .GalleryThemes = Nothing, .LanguageId = languageId, .ThemeId = themeId, .ThumbnailSize = thumbnailSize})
            Else
                Throw
            End If
        End Try
    End Sub

    Protected Sub OnGetSeasonalGalleriesCompleted(ByVal e As GetSeasonalGalleriesCompletedEventArgs)
        RaiseEvent GetSeasonalGalleriesCompleted(Me, e)
    End Sub

    ''' <summary>
    ''' The state unpacks as Item1 language, Item2 thumbnail size, Item3 optional theme and Item4
    ''' userState; this order must match the Tuple built in GetSeasonalGalleriesAsync.
    ''' </summary>
    Private Sub GetSeasonalGalleriesAsyncCallback(responseString As String, ex As Exception, stateObject As Object)
        Dim state As Tuple(Of Integer, GalleryThumbnailSize, Integer?, Object) = stateObject
        If ex Is Nothing Then
            Dim result = _JsonParser.ParseIntoArrayObjects(responseString)
            If result IsNot Nothing Then
                Dim themes = AutoMapper.Mapper.Map(Of IEnumerable(Of JsonObject), IEnumerable(Of GalleryTheme))(result)
                ' The key is rebuilt from the state Tuple; if these three values differed from the
                ' ones used in the lookup, the stored themes would never be found.
                Me.SetResultInCache("GetSeasonalGalleries", RequestUrlHelper.GetSeasonalGalleriesUrl(state.Item1, state.Item2, state.Item3), themes)
                Me.OnGetSeasonalGalleriesCompleted(New GetSeasonalGalleriesCompletedEventArgs() With {.Error = Nothing, .UserState = state.Item4, .Result = True, .GalleryThemes = themes, .LanguageId = state.Item1, .ThumbnailSize = state.Item2, .ThemeId = state.Item3})
            Else
                ' An unparsed response yields Result False with a generic Error holding the
                ' default message, not a WebException-derived one.
                Me.OnGetSeasonalGalleriesCompleted(New GetSeasonalGalleriesCompletedEventArgs() With {.Error = New [Error]() With {.Code = "", .Message = TelrolinErrorMessages.GetDefaultMessage()}, .UserState = state.Item4, .Result = False, .GalleryThemes = Nothing, .LanguageId = state.Item1, .ThumbnailSize = state.Item2, .ThemeId = state.Item3})
            End If
        Else
            If TypeOf ex Is WebException Then
                Me.OnGetSeasonalGalleriesCompleted(New GetSeasonalGalleriesCompletedEventArgs() With {.Error = Me.CreateErrorFromWebException(DirectCast(ex, WebException)), .UserState = state.Item4, .Result = False, .GalleryThemes = Nothing, .LanguageId = state.Item1, .ThumbnailSize = state.Item2, .ThemeId = state.Item3})
            Else
                Throw ex
            End If
        End If
    End Sub
#End Region

#Region "GetCountries"
    Public Event GetCountriesCompleted As Interfaces.IPartnerService.GetCountriesCompletedEventHandler Implements Interfaces.IPartnerService.GetCountriesCompleted


    ''' <summary>
    ''' Countries depend only on languageId, so there is one cache entry per language.
    ''' </summary>
    Public Sub GetCountriesAsync(ByVal languageId As Integer, ByVal userState As Object) Implements Interfaces.IPartnerService.GetCountriesAsync
        Try
            Dim cachedResult = Me.GetResultFromCache(Of IEnumerable(Of Country))("GetCountries", RequestUrlHelper.GetCountriesUrl(languageId), Nothing)
            If cachedResult Is Nothing Then
                ' The state Tuple holds just languageId and userState, which is all the callback
                ' needs for the key and the event args.
                _Requester.GetResponseAsync(RequestUrlHelper.GetCountriesUrl(languageId), AddressOf GetCountriesAsyncCallback, New Tuple(Of Integer, Object)(languageId, userState), "GET", Nothing)
            Else
                Me.OnGetCountriesCompleted(New GetCountriesCompletedEventArgs() With {.Error = Nothing, .UserState = userState, .Result = True, .Countries = cachedResult, .LanguageId = languageId})
            End If
        Catch ex As Exception
            If TypeOf ex Is WebException Then
                Me.OnGetCountriesCompleted(New GetCountriesCompletedEventArgs() With {.Error = Me.CreateErrorFromWebException(DirectCast(ex, WebException)), .UserState = userState, .Result = False, .Countries = Nothing, .LanguageId = languageId})
            Else
                Throw
            End If
        End Try
    End Sub

    ''' <summary>
    ''' stateObject must be the Tuple(Of Integer, Object) from GetCountriesAsync: Item1 rebuilds the
    ''' key and Item2 is handed back as UserState.
    ''' </summary>
    Private Sub GetCountriesAsyncCallback(responseString As String, ex As Exception, stateObject As Object)
        Dim state As Tuple(Of Integer, Object) = stateObject
        If ex Is Nothing Then
            Dim result = _JsonParser.ParseIntoArrayObjects(responseString)
            If result IsNot Nothing Then
                Dim countries = AutoMapper.Mapper.Map(Of IEnumerable(Of JsonObject), IEnumerable(Of Country))(result)
                ' Successful country lists are cached under the same name and URL used by the
                ' lookup in GetCountriesAsync.
                Me.SetResultInCache("GetCountries", RequestUrlHelper.GetCountriesUrl(state.Item1), countries)
                Me.OnGetCountriesCompleted(New GetCountriesCompletedEventArgs() With {.Error = Nothing, .UserState = state.Item2, .Result = True, .Countries = countries, .LanguageId = state.Item1})
            Else
                Me.OnGetCountriesCompleted(New GetCountriesCompletedEventArgs() With {.Error = New [Error]() With {.Code = "", .Message = TelrolinErrorMessages.GetDefaultMessage()}, .UserState = state.Item2, .Result = False, .Countries = Nothing, .LanguageId = state.Item1})
            End If
        Else
            If TypeOf ex Is WebException Then
                Me.OnGetCountriesCompleted(New GetCountriesCompletedEventArgs() With {.Error = Me.CreateErrorFromWebException(DirectCast(ex, WebException)), .UserState = state.Item2, .Result = False, .Countries = Nothing, .LanguageId = state.Item1})
            Else
                Throw ex
            End If
        End If
    End Sub

    Protected Sub OnGetCountriesCompleted(ByVal e As GetCountriesCompletedEventArgs)
        RaiseEvent GetCountriesCompleted(Me, e)
    End Sub
#End Region

#Region "GetSearchResults"
    ''' <summary>
    ''' Args for this event carry the original request and columns, plus NumberOfResults alongside
    ''' the media list.
    ''' </summary>
    Public Event GetSearchResultsCompleted As Interfaces.IPartnerService.GetSearchResultsCompletedEventHandler Implements Interfaces.IPartnerService.GetSearchResultsCompleted

    Public Sub GetSearchResultsAsync(ByVal request As SearchRequest, ByVal userState As Object, Optional usecache As Boolean = False) Implements Interfaces.IPartnerService.GetSearchResultsAsync
        ' Without explicit columns, SearchResultsColumns.All is requested. It is also part
        ' of the cache key.
        Me.GetSearchResultsAsync(request, SearchResultsColumns.All, userState, usecache)
    End Sub

    ''' <summary>
    ''' usecache only governs the lookup; the callback stores every successful result regardless, so
    ''' a later call with usecache True can reuse a result fetched with usecache False.
    ''' </summary>
    Public Sub GetSearchResultsAsync(ByVal request As SearchRequest, ByVal columns As SearchResultsColumns, ByVal userState As Object, Optional usecache As Boolean = False) Implements Interfaces.IPartnerService.GetSearchResultsAsync
        Try
            ' The cached value pairs the media list with the total count, since both come from one
            ' response and must be returned together.
            Dim cachedResult As Tuple(Of IEnumerable(Of Media), Integer), numberOfResults As Integer
            Dim mediaList As IEnumerable(Of Media) = Nothing

            If (usecache) Then
                cachedResult = Me.GetResultFromCache(Of Tuple(Of IEnumerable(Of Media), Integer))("GetSearchResults", RequestUrlHelper.GetSearchResultsUrl(request, columns), Nothing)
                If cachedResult IsNot Nothing Then
                    mediaList = cachedResult.Item1
                    numberOfResults = cachedResult.Item2
                End If
            End If


            ' The request is sent when caching is off, when nothing is cached, or when a cached
            ' tuple holds a Nothing list.
            If mediaList Is Nothing Then
                _Requester.GetResponseAsync(RequestUrlHelper.GetSearchResultsUrl(request, columns), AddressOf GetSearchResultsAsyncCallback, New Tuple(Of SearchRequest, SearchResultsColumns, Object)(request, columns, userState), "GET", Nothing)
            Else
                    Me.OnGetSearchResultsCompleted(New GetSearchResultsCompletedEventArgs() With {.Error = Nothing, .UserState = userState, .Result = True, .MediaList = mediaList, .NumberOfResults = numberOfResults, .Request = request, .Columns = columns})
            End If
        Catch ex As Exception
            If TypeOf ex Is WebException Then
                ' NumberOfResults is -1 on every failure path, which keeps it distinct from a real
                ' count of zero.
                Me.OnGetSearchResultsCompleted(New GetSearchResultsCompletedEventArgs() With {.Error = Me.CreateErrorFromWebException(DirectCast(ex, WebException)), .UserState = userState, .Result = False, .MediaList = Nothing, .NumberOfResults = -1, .Request = request, .Columns = columns})
            Else
                Throw
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The state Tuple supplies request and columns for the cache key and event args, and userState
    ''' for the caller.
    ''' </summary>
    Private Sub GetSearchResultsAsyncCallback(responseString As String, ex As Exception, stateObject As Object)
        Dim state As Tuple(Of SearchRequest, SearchResultsColumns, Object) = stateObject
        If ex Is Nothing Then
            ' A search response is read as a single JSON object, not as the array the other
            ' operations parse.
            Dim result = _JsonParser.ParseIntoSingleObject(responseString)
            If result IsNot Nothing Then
                ' A missing nb_results yields -1, the same value the failure paths report.
                Dim numberOfResults As Integer = result.GetValue(Of Integer)("nb_results", -1)
                ' Every value of the object that is itself a JsonObject is taken as one media
                ' entry, so scalar members such as nb_results are skipped; for example, an object
                ' with nb_results 2 and two nested objects yields NumberOfResults 2 and two Media.
                Dim jsonMediaList = From mediaData As JsonObject In result.Values.OfType(Of JsonObject)() Select mediaData
                Dim mediaList As IEnumerable(Of Media) = AutoMapper.Mapper.Map(Of IEnumerable(Of JsonObject), IEnumerable(Of Media))(jsonMediaList)
                ' The key is built from both request and columns, so the same request with
                ' different columns is cached separately.
                Me.SetResultInCache("GetSearchResults", RequestUrlHelper.GetSearchResultsUrl(state.Item1, state.Item2), New Tuple(Of IEnumerable(Of Media), Integer)(mediaList, numberOfResults))
                Me.OnGetSearchResultsCompleted(New GetSearchResultsCompletedEventArgs() With {.Error = Nothing, .UserState = state.Item3, .Result = True, .MediaList = mediaList, .NumberOfResults = numberOfResults, .Request = state.Item1, .Columns = state.Item2})
            Else
                ' Parsing returned Nothing, so the event reports a generic default-message Error
                ' and a count of -1.
                Me.OnGetSearchResultsCompleted(New GetSearchResultsCompletedEventArgs() With {.Error = New [Error]() With {.Code = "", .Message = TelrolinErrorMessages.GetDefaultMessage()}, .UserState = state.Item3, .Result = False, .MediaList = Nothing, .NumberOfResults = -1, .Request = state.Item1, .Columns = state.Item2})
            End If
        Else
            If TypeOf ex Is WebException Then
                Me.OnGetSearchResultsCompleted(New GetSearchResultsCompletedEventArgs() With {.Error = Me.CreateErrorFromWebException(DirectCast(ex, WebException)), .UserState = state.Item3, .Result = False, .MediaList = Nothing, .NumberOfResults = -1, .Request = state.Item1, .Columns = state.Item2})
            Else
                Throw ex
            End If
        End If
    End Sub

    ''' <summary>
    ''' Single point that raises GetSearchResultsCompleted for both overloads and the callback.
    ''' </summary>
    Protected Sub OnGetSearchResultsCompleted(ByVal e As GetSearchResultsCompletedEventArgs)
        RaiseEvent GetSearchResultsCompleted(Me, e)
    End Sub
#End Region
End Class
End Namespace
