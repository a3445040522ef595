' Exposes the IPartnerService contract through the imported CookComputing.XmlRpc library, on top
' of BaseService. It covers categories, tags, galleries, colors, countries, search, media data and
' user accounts. Each operation appears as a blocking Function plus one or more ...Async Subs that
' take a caller-supplied userState object. Beside them sit a Private callback shaped like
' System.AsyncCallback, a Protected On...Completed method taking the matching event-args type, and
' a Public ...Completed event typed by a delegate nested in IPartnerService. The only state the
' class declares is two Protected proxy properties, typed IMediaData and IUser.
Imports EVROVAN.Entities
Imports EVROVAN.Exceptions
Imports EVROVAN.Services
Imports EVROVAN.Services.EventArgs
Imports EVROVAN.Services.Interfaces
Imports EVROVAN.XmlRpc.Interfaces

Imports CookComputing.XmlRpc

Namespace Services.Implementations.XmlRpc

  ''' <summary>
  ''' Instances can be built with an API key string, an ICacheAdapter, both or neither; these four
  ''' instance constructors are the only overloads, and each also runs the BaseService construction
  ''' chain.
  ''' </summary>
  Public Class PartnerService
    Inherits BaseService
    Implements IPartnerService

#Region "Constructors"

    ''' <summary>
    ''' A Shared constructor runs once per application domain, before the first instance is created
    ''' or any shared member is touched, whichever instance constructor is later chosen.
    ''' </summary>
    Shared Sub New()
    End Sub

    ''' <summary>
    ''' Overload taking only the cache adapter; the next one takes the key and the adapter together,
    ''' while the parameterless and key-only overloads take no adapter.
    ''' </summary>
    Public Sub New(cacheAdapter As ICacheAdapter)
    End Sub

    Public Sub New(apiKey As String, cacheAdapter As ICacheAdapter)
    End Sub

    Public Sub New()
    End Sub

    Public Sub New(apiKey As String)
    End Sub

    ''' <summary>
    ''' Being Private, it can be called only from members of this class, so a derived class cannot
    ''' invoke it directly.
    ''' </summary>
    Private Sub CreateProxies()
    End Sub

#End Region

#Region "Proxies creation"

    ''' <summary>
    ''' Protected read/write auto-property, so a derived class may read it or assign another
    ''' IMediaData implementation in place of the current one.
    ''' </summary>
    Protected Property MediaDataProxy As IMediaData

    ''' <summary>
    ''' Same access rules as MediaDataProxy, but typed IUser.
    ''' </summary>
    Protected Property UserProxy As IUser

#End Region

#Region "Public methods"

#Region "Categories"

#Region "Get Representative Categories"
    ''' <summary>
    ''' idCategoryParent is a nullable Integer that defaults to Nothing, so leaving it out is
    ''' distinguishable from passing an explicit parent of 0.
    ''' </summary>
    Public Function GetRepresentativeCategories(languageId As Integer, Optional idCategoryParent As Integer? = Nothing) As IEnumerable(Of Category) Implements IPartnerService.GetRepresentativeCategories
    End Function

    ''' <summary>
    ''' The single IAsyncResult parameter matches the System.AsyncCallback delegate, so this method
    ''' can serve as the completion callback of a Begin/End style call.
    ''' </summary>
    Private Sub GetRepresentativeCategoriesCallBack(asr As IAsyncResult)
    End Sub

    ''' <summary>
    ''' It is Protected but not Overridable, so a subclass can call it but cannot replace it. VB
    ''' allows RaiseEvent only inside the declaring class, so a subclass needs a protected member
    ''' like this to reach the event.
    ''' </summary>
    Protected Sub OnGetRepresentativeCategoriesCompleted(e As GetRepresentativeCategoriesCompletedEventArgs)
    End Sub

    ''' <summary>
    ''' The overload without a parent id; it and the next overload both implement the same interface
    ''' member name, differing only in idCategoryParent.
    ''' </summary>
    Public Sub GetRepresentativeCategoriesAsync(languageId As Integer, userState As Object) Implements IPartnerService.GetRepresentativeCategoriesAsync
    End Sub

    Public Sub GetRepresentativeCategoriesAsync(languageId As Integer, idCategoryParent As Integer, userState As Object) Implements IPartnerService.GetRepresentativeCategoriesAsync
    End Sub

    ''' <summary>
    ''' The nullable idCategoryParent here can carry both public overloads' cases: Nothing for the
    ''' one without a parent and a concrete value for the one with it.
    ''' </summary>
    Protected Sub GetRepresentativeCategoriesAsyncInternal(languageId As Integer, idCategoryParent As Integer?, userState As Object)
    End Sub

    ''' <summary>
    ''' The handler type is the delegate declared inside IPartnerService, so subscribers written
    ''' against the interface and against this class see the same signature.
    ''' </summary>
    Public Event GetRepresentativeCategoriesCompleted As IPartnerService.GetRepresentativeCategoriesCompletedEventHandler Implements IPartnerService.GetRepresentativeCategoriesCompleted

#End Region

#Region "Get Conceptual Categories"
    ''' <summary>
    ''' Same shape as the representative-category group: optional nullable parent, two Async
    ''' overloads, an Internal variant with Integer?, a callback, an On method and an event.
    ''' </summary>
    Public Function GetConceptualCategories(languageId As Integer, Optional idCategoryParent As Integer? = Nothing) As IEnumerable(Of Category) Implements IPartnerService.GetConceptualCategories
    End Function

    Private Sub GetConceptualCategoriesCallBack(asr As IAsyncResult)
    End Sub

    Protected Sub OnGetConceptualCategoriesCompleted(e As GetConceptualCategoriesCompletedEventArgs)
    End Sub

    Public Sub GetConceptualCategoriesAsync(languageId As Integer, userState As Object) Implements IPartnerService.GetConceptualCategoriesAsync
    End Sub

    Public Sub GetConceptualCategoriesAsync(languageId As Integer, idCategoryParent As Integer, userState As Object) Implements IPartnerService.GetConceptualCategoriesAsync
    End Sub

    ''' <summary>
    ''' As with the representative variant, Integer? lets one method stand for both public Async
    ''' overloads.
    ''' </summary>
    Protected Sub GetConceptualCategoriesAsyncInternal(languageId As Integer, idCategoryParent As Integer?, userState As Object)
    End Sub

    Public Event GetConceptualCategoriesCompleted As IPartnerService.GetConceptualCategoriesCompletedEventHandler Implements IPartnerService.GetConceptualCategoriesCompleted

#End Region

#Region "Tags"

    ''' <summary>
    ''' Unlike the category lookups, tags take a required TagType and have no parent parameter, and
    ''' there is only one Async overload.
    ''' </summary>
    Public Function GetTags(languageId As Integer, tagType As TagType) As IEnumerable(Of Tag) Implements IPartnerService.GetTags
    End Function

    Public Sub GetTagsAsync(languageId As Integer, tagType As TagType, userState As Object) Implements IPartnerService.GetTagsAsync
    End Sub

    Private Sub GetTagsCallBack(asr As IAsyncResult)
    End Sub

    Public Event GetTagsCompleted As IPartnerService.GetTagsCompletedEventHandler Implements IPartnerService.GetTagsCompleted

    Protected Sub OnGetTagsCompleted(getTagsCompletedEventArgs As GetTagsCompletedEventArgs)
    End Sub

#End Region

#Region "Galleries"

    ''' <summary>
    ''' Galleries are requested by language alone; the per-media and per-user gallery lookups
    ''' further down use other parameters.
    ''' </summary>
    Public Function GetGalleries(languageId As Integer) As IEnumerable(Of Gallery) Implements IPartnerService.GetGalleries
    End Function

    Public Sub GetGalleriesAsync(languageId As Integer, userState As Object) Implements IPartnerService.GetGalleriesAsync
    End Sub

    Private Sub GetGalleriesCallBack(asr As IAsyncResult)
    End Sub

    Public Event GetGalleriesCompleted As IPartnerService.GetGalleriesCompletedEventHandler Implements IPartnerService.GetGalleriesCompleted

    Protected Sub OnGetGalleriesCompleted(e As GetGalleriesCompletedEventArgs)
    End Sub

#End Region

#Region "Colors"

    ''' <summary>
    ''' Colors take no language id, only an optional nullable parent; Nothing is distinguishable
    ''' from a parent of 0.
    ''' </summary>
    Public Function GetColors(Optional idColorParent As Integer? = Nothing) As IEnumerable(Of Color) Implements IPartnerService.GetColors
    End Function

    ''' <summary>
    ''' This overload takes a plain Integer, so a parent is always supplied; the next overload takes
    ''' none.
    ''' </summary>
    Public Sub GetColorsAsync(idColorParent As Integer, userState As Object) Implements IPartnerService.GetColorsAsync
    End Sub

    Public Sub GetColorsAsync(userState As Object) Implements IPartnerService.GetColorsAsync
    End Sub

    Private Sub GetColorsCallBack(asr As IAsyncResult)
    End Sub

    Public Event GetColorsCompleted As IPartnerService.GetColorsCompletedEventHandler Implements IPartnerService.GetColorsCompleted

    Protected Sub OnGetColorsCompleted(e As GetColorsCompletedEventArgs)
    End Sub

#End Region

#End Region

#Region "Countries"

    ''' <summary>
    ''' Countries follow the same single-overload pattern as galleries: language id in, sequence
    ''' out, one Async overload and one event.
    ''' </summary>
    Public Function GetCountries(languageId As Integer) As IEnumerable(Of Country) Implements IPartnerService.GetCountries
    End Function

    Public Sub GetCountriesAsync(languageId As Integer, userState As Object) Implements IPartnerService.GetCountriesAsync
    End Sub

    Private Sub GetCountriesCallBack(asr As IAsyncResult)
    End Sub

    Public Event GetCountriesCompleted As IPartnerService.GetCountriesCompletedEventHandler Implements IPartnerService.GetCountriesCompleted

    Protected Sub OnGetCountriesCompleted(e As GetCountriesCompletedEventArgs)
    End Sub

#End Region

#Region "Search"

    ''' <summary>
    ''' The item count comes back through the ByRef numberOfResults argument, apart from the
    ''' returned sequence. columns defaults to SearchResultsColumns.Base, and useCache defaults to
    ''' False, so a caller must opt in to caching on each call.
    ''' </summary>
    Public Function GetSearchResults(request As SearchRequest, ByRef numberOfResults As Integer, Optional columns As SearchResultsColumns = SearchResultsColumns.Base, Optional useCache As Boolean = False) As IEnumerable(Of Media) Implements IPartnerService.GetSearchResults
    End Function

    ''' <summary>
    ''' userState comes before the Optional useCache because VB requires optional parameters to be
    ''' last. This overload has no columns argument; the next one takes it explicitly.
    ''' </summary>
    Public Sub GetSearchResultsAsync(request As SearchRequest, userState As Object, Optional useCache As Boolean = False) Implements IPartnerService.GetSearchResultsAsync
    End Sub

    Public Sub GetSearchResultsAsync(request As SearchRequest, columns As SearchResultsColumns, userState As Object, Optional useCache As Boolean = False) Implements IPartnerService.GetSearchResultsAsync
    End Sub

    ''' <summary>
    ''' Shared completion callback shape for both GetSearchResultsAsync overloads; the IAsyncResult
    ''' it receives is the only parameter.
    ''' </summary>
    Private Sub GetSearchResultsCallBack(asr As IAsyncResult)
    End Sub

    Public Event GetSearchResultsCompleted As IPartnerService.GetSearchResultsCompletedEventHandler Implements IPartnerService.GetSearchResultsCompleted

    Protected Sub OnGetSearchResultsCompleted(e As GetSearchResultsCompletedEventArgs)
    End Sub

#End Region

#Region "Media Data"

    ''' <summary>
    ''' Returns a single Media rather than a sequence, selected by media id, language and
    ''' SearchThumbnailSize.
    ''' </summary>
    Public Function GetMediaData(mediaId As Integer, languageId As Integer, thumbnailSize As SearchThumbnailSize) As Media Implements IPartnerService.GetMediaData
    End Function

    Public Sub GetMediaDataAsync(mediaId As Integer, languageId As Integer, thumbnailSize As SearchThumbnailSize, userState As Object) Implements IPartnerService.GetMediaDataAsync
    End Sub

    Private Sub GetMediaDataCallBack(asr As IAsyncResult)
    End Sub

    Public Event GetMediaDataCompleted As IPartnerService.GetMediaDataCompletedEventHandler Implements IPartnerService.GetMediaDataCompleted

    Protected Sub OnGetMediaDataCompleted(e As GetMediaDataCompletedEventArgs)
    End Sub

    ''' <summary>
    ''' Takes the same three inputs as GetMediaData but yields a sequence of Gallery instead of one
    ''' Media.
    ''' </summary>
    Public Function GetMediaGalleries(mediaId As Integer, languageId As Integer, thumbnailSize As SearchThumbnailSize) As IEnumerable(Of Gallery) Implements IPartnerService.GetMediaGalleries
    End Function

    Public Sub GetMediaGalleriesAsync(mediaId As Integer, languageId As Integer, thumbnailSize As SearchThumbnailSize, userState As Object) Implements IPartnerService.GetMediaGalleriesAsync
    End Sub

    Private Sub GetMediaGalleriesCallBack(asr As IAsyncResult)
    End Sub

    Public Event GetMediaGalleriesCompleted As IPartnerService.GetMediaGalleriesCompletedEventHandler Implements IPartnerService.GetMediaGalleriesCompleted

    Protected Sub OnGetMediaGalleriesCompleted(e As GetMediaGalleriesCompletedEventArgs)
    End Sub

    ''' <summary>
    ''' Keyed only by media id and returns an Image. The URL-based variant below returns raw bytes
    ''' instead.
    ''' </summary>
    Public Function GetMediaComp(mediaId As Integer) As Image Implements IPartnerService.GetMediaComp
    End Function

    Public Sub GetMediaCompAsync(mediaId As Integer, userState As Object) Implements IPartnerService.GetMediaCompAsync
    End Sub

    Private Sub GetMediaCompCallBack(asr As IAsyncResult)
    End Sub

    Protected Sub OnGetMediaCompCompleted(e As GetMediaCompCompletedEventArgs)
    End Sub

    Public Event GetMediaCompCompleted As IPartnerService.GetMediaCompCompletedEventHandler Implements IPartnerService.GetMediaCompCompleted

    ''' <summary>
    ''' Takes a URL string instead of a media id and returns a Byte array, so callers must do any
    ''' image decoding themselves.
    ''' </summary>
    Public Function GetMediaCompFromMediaUrl(url As String) As Byte() Implements IPartnerService.GetMediaCompFromMediaUrl
    End Function

    ''' <summary>
    ''' Async counterpart of the URL-based fetch, with the same userState convention as the other
    ''' Async members.
    ''' </summary>
    Public Sub GetMediaCompFromMediaUrlAsync(url As String, userState As Object) Implements IPartnerService.GetMediaCompFromMediaUrlAsync
    End Sub

    Public Event GetMediaCompFromMediaUrlCompleted As IPartnerService.GetMediaCompFromMediaUrlCompletedEventHandler Implements IPartnerService.GetMediaCompFromMediaUrlCompleted

#End Region

#Region "Users"

    ''' <summary>
    ''' Takes a username and password and returns a String. Every user member after it, including
    ''' LogoutUser, takes a sessionId String instead of credentials.
    ''' </summary>
    Public Function LoginUser(username As String, password As String) As String Implements IPartnerService.LoginUser
    End Function

    Public Sub LoginUserAsync(username As String, password As String, userState As Object) Implements IPartnerService.LoginUserAsync
    End Sub

    Private Sub LoginUserCallBack(asr As IAsyncResult)
    End Sub

    Public Event LoginUserCompleted As IPartnerService.LoginUserCompletedEventHandler Implements IPartnerService.LoginUserCompleted

    Protected Sub OnLoginUserCompleted(e As LoginUserCompletedEventArgs)
    End Sub

    ''' <summary>
    ''' The Boolean result, not an exception type, is what the signature offers for reporting the
    ''' logout outcome.
    ''' </summary>
    Public Function LogoutUser(sessionId As String) As Boolean Implements IPartnerService.LogoutUser
    End Function

    Public Sub LogoutUserAsync(sessionId As String, userState As Object) Implements IPartnerService.LogoutUserAsync
    End Sub

    Private Sub LogoutUserCallBack(asr As IAsyncResult)
    End Sub

    Public Event LogoutUserCompleted As IPartnerService.LogoutUserCompletedEventHandler Implements IPartnerService.LogoutUserCompleted

    Protected Sub OnLogoutUserCompleted(e As LogoutUserCompletedEventArgs)
    End Sub

    ''' <summary>
    ''' Single UserData for the given session; GetUserStats below has the same shape but returns
    ''' UserStats.
    ''' </summary>
    Public Function GetUserData(sessionId As String) As UserData Implements IPartnerService.GetUserData
    End Function

    Public Sub GetUserDataAsync(sessionId As String, userState As Object) Implements IPartnerService.GetUserDataAsync
    End Sub

    Private Sub GetUserDataCallBack(asr As IAsyncResult)
    End Sub

    Public Event GetUserDataCompleted As IPartnerService.GetUserDataCompletedEventHandler Implements IPartnerService.GetUserDataCompleted

    Protected Sub OnGetUserDataCompleted(e As GetUserDataCompletedEventArgs)
    End Sub

    Public Function GetUserStats(sessionId As String) As UserStats Implements IPartnerService.GetUserStats
    End Function

    Public Sub GetUserStatsAsync(sessionId As String, userState As Object) Implements IPartnerService.GetUserStatsAsync
    End Sub

    Private Sub GetUserStatsCallBack(asr As IAsyncResult)
    End Sub

    Public Event GetUserStatsCompleted As IPartnerService.GetUserStatsCompletedEventHandler Implements IPartnerService.GetUserStatsCompleted

    Protected Sub OnGetUserStatsCompleted(e As GetUserStatsCompletedEventArgs)
    End Sub

    ''' <summary>
    ''' The user's galleries come keyed by session, unlike GetGalleries, which is keyed by language.
    ''' </summary>
    Public Function GetUserGalleries(sessionId As String) As IEnumerable(Of Gallery) Implements IPartnerService.GetUserGalleries
    End Function

    Public Sub GetUserGalleriesAsync(sessionId As String, userState As Object) Implements IPartnerService.GetUserGalleriesAsync
    End Sub

    Private Sub GetUserGalleriesCallBack(asr As IAsyncResult)
    End Sub

    Public Event GetUserGalleriesCompleted As IPartnerService.GetUserGalleriesCompletedEventHandler Implements IPartnerService.GetUserGalleriesCompleted

    Protected Sub OnGetUserGalleriesCompleted(e As GetUserGalleriesCompletedEventArgs)
    End Sub

    ''' <summary>
    ''' Gallery ids are Strings while media ids are Integers. The count comes back ByRef. Defaults
    ''' are page 1, 32 items per page, SearchThumbnailSize.Hight and SearchDetailLevel.Basic, so a
    ''' bare call asks for page 1 with 32 per page.
    ''' </summary>
    Public Function GetUserGalleryMedias(sessionId As String, galleryId As String, ByRef numberOfResults As Integer, Optional pageNumber As Integer = 1, Optional mediaPerPage As Integer = 32, Optional thumbnailSize As SearchThumbnailSize = SearchThumbnailSize.Hight, Optional detailLevel As SearchDetailLevel = SearchDetailLevel.Basic) As IEnumerable(Of Media) Implements IPartnerService.GetUserGalleryMedias
    End Function

    ''' <summary>
    ''' Same defaults as the synchronous version; userState sits before them because optional
    ''' parameters must come last in VB.
    ''' </summary>
    Public Sub GetUserGalleryMediasAsync(sessionId As String, galleryId As String, userState As Object, Optional pageNumber As Integer = 1, Optional mediaPerPage As Integer = 32, Optional thumbnailSize As SearchThumbnailSize = SearchThumbnailSize.Hight, Optional detailLevel As SearchDetailLevel = SearchDetailLevel.Basic) Implements IPartnerService.GetUserGalleryMediasAsync
    End Sub

    Private Sub GetUserGalleryMediasCallBack(asr As IAsyncResult)
    End Sub

    Public Event GetUserGalleryMediasCompleted As IPartnerService.GetUserGalleryMediasCompletedEventHandler Implements IPartnerService.GetUserGalleryMediasCompleted

    Protected Sub OnGetUserGalleryMediasCompleted(e As GetUserGalleryMediasCompletedEventArgs)
    End Sub

    ''' <summary>
    ''' Returns a String, the same type the gallery members below take as galleryId.
    ''' </summary>
    Public Function CreateUserGallery(sessionId As String, galleryName As String) As String Implements IPartnerService.CreateUserGallery
    End Function

    Public Sub CreateUserGalleryAsync(sessionId As String, galleryName As String, userState As Object) Implements IPartnerService.CreateUserGalleryAsync
    End Sub

    Private Sub CreateUserGalleryCallBack(asr As IAsyncResult)
    End Sub

    Public Event CreateUserGalleryCompleted As IPartnerService.CreateUserGalleryCompletedEventHandler Implements IPartnerService.CreateUserGalleryCompleted

    Protected Sub OnCreateUserGalleryCompleted(e As CreateUserGalleryCompletedEventArgs)
    End Sub

    ''' <summary>
    ''' Deletion is reported as a Boolean, like the other gallery-editing operations.
    ''' </summary>
    Public Function DeleteUserGallery(sessionId As String, galleryId As String) As Boolean Implements IPartnerService.DeleteUserGallery
    End Function

    Public Sub DeleteUserGalleryAsync(sessionId As String, galleryId As String, userState As Object) Implements IPartnerService.DeleteUserGalleryAsync
    End Sub

    Private Sub DeleteUserGalleryCallBack(asr As IAsyncResult)
    End Sub

    Public Event DeleteUserGalleryCompleted As IPartnerService.DeleteUserGalleryCompletedEventHandler Implements IPartnerService.DeleteUserGalleryCompleted

    Protected Sub OnDeleteUserGalleryCompleted(e As DeleteUserGalleryCompletedEventArgs)
    End Sub

    ''' <summary>
    ''' AddToUserGallery and RemoveFromUserGallery take the media id before the gallery id, and both
    ''' return Boolean.
    ''' </summary>
    Public Function AddToUserGallery(sessionId As String, mediaId As Integer, galleryId As String) As Boolean Implements IPartnerService.AddToUserGallery
    End Function

    Public Sub AddToUserGalleryAsync(sessionId As String, mediaId As Integer, galleryId As String, userState As Object) Implements IPartnerService.AddToUserGalleryAsync
    End Sub

    Private Sub AddToUserGalleryCallBack(asr As IAsyncResult)
    End Sub

    Public Event AddToUserGalleryCompleted As IPartnerService.AddToUserGalleryCompletedEventHandler Implements IPartnerService.AddToUserGalleryCompleted

    Protected Sub OnAddToUserGalleryCompleted(e As AddToUserGalleryCompletedEventArgs)
    End Sub

    Public Function RemoveFromUserGallery(sessionId As String, mediaId As Integer, galleryId As String) As Boolean Implements IPartnerService.RemoveFromUserGallery
    End Function

    Public Sub RemoveFromUserGalleryAsync(sessionId As String, mediaId As Integer, galleryId As String, userState As Object) Implements IPartnerService.RemoveFromUserGalleryAsync
    End Sub

    Private Sub RemoveFromUserGalleryCallBack(asr As IAsyncResult)
    End Sub

    Public Event RemoveFromUserGalleryCompleted As IPartnerService.RemoveFromUserGalleryCompletedEventHandler Implements IPartnerService.RemoveFromUserGalleryCompleted

    Protected Sub OnRemoveFromUserGalleryCompleted(e As RemoveFromUserGalleryCompletedEventArgs)
    End Sub

    ''' <summary>
    ''' This overload selects the time span with a UserStatsDatePeriod value; the next overload
    ''' takes explicit start and end Dates instead.
    ''' </summary>
    Public Function GetUserAdvancedStats(sessionId As String, type As UserStatsType, range As UserStatsTimeRange, period As UserStatsDatePeriod) As UserAdvancedStats Implements IPartnerService.GetUserAdvancedStats
    End Function

    ''' <summary>
    ''' Both overloads implement the same interface member name. The Date pair lets a caller give a
    ''' span that no UserStatsDatePeriod value covers.
    ''' </summary>
    Public Function GetUserAdvancedStats(sessionId As String, type As UserStatsType, range As UserStatsTimeRange, startDate As Date, endDate As Date) As UserAdvancedStats Implements IPartnerService.GetUserAdvancedStats
    End Function

    Public Sub GetUserAdvancedStatsAsync(sessionId As String, type As UserStatsType, range As UserStatsTimeRange, period As UserStatsDatePeriod, userState As Object) Implements IPartnerService.GetUserAdvancedStatsAsync
    End Sub

    ''' <summary>
    ''' The Async form of the explicit-date overload keeps userState as the last parameter, after
    ''' endDate.
    ''' </summary>
    Public Sub GetUserAdvancedStatsAsync(sessionId As String, type As UserStatsType, range As UserStatsTimeRange, startDate As Date, endDate As Date, userState As Object) Implements IPartnerService.GetUserAdvancedStatsAsync
    End Sub

    Private Sub GetUserAdvancedStatsCallBack(asr As IAsyncResult)
    End Sub

    Public Event GetUserAdvancedStatsCompleted As IPartnerService.GetUserAdvancedStatsCompletedEventHandler Implements IPartnerService.GetUserAdvancedStatsCompleted

    Protected Sub OnGetUserAdvancedStatsCompleted(e As GetUserAdvancedStatsCompletedEventArgs)
    End Sub

    ''' <summary>
    ''' MoveUp, MoveDown and MoveMediaToTop share one signature (session, media id, gallery id) and
    ''' each returns a Boolean. Only the member name tells the three moves apart.
    ''' </summary>
    Public Function MoveUpMediaInUserGallery(sessionId As String, mediaId As Integer, galleryId As String) As Boolean Implements IPartnerService.MoveUpMediaInUserGallery
    End Function

    Public Sub MoveUpMediaInUserGalleryAsync(sessionId As String, mediaId As Integer, galleryId As String, userState As Object) Implements IPartnerService.MoveUpMediaInUserGalleryAsync
    End Sub

    Private Sub MoveUpMediaInUserGalleryCallBack(asr As IAsyncResult)
    End Sub

    Public Event MoveUpMediaInUserGalleryCompleted As IPartnerService.MoveUpMediaInUserGalleryCompletedEventHandler Implements IPartnerService.MoveUpMediaInUserGalleryCompleted

    Protected Sub OnMoveUpMediaInUserGalleryCompleted(e As MoveUpMediaInUserGalleryCompletedEventArgs)
    End Sub

    Public Function MoveDownMediaInUserGallery(sessionId As String, mediaId As Integer, galleryId As String) As Boolean Implements IPartnerService.MoveDownMediaInUserGallery
    End Function

    Public Sub MoveDownMediaInUserGalleryAsync(sessionId As String, mediaId As Integer, galleryId As String, userState As Object) Implements IPartnerService.MoveDownMediaInUserGalleryAsync
    End Sub

    Private Sub MoveDownMediaInUserGalleryCallBack(asr As IAsyncResult)
    End Sub

    Public Event MoveDownMediaInUserGalleryCompleted As IPartnerService.MoveDownMediaInUserGalleryCompletedEventHandler Implements IPartnerService.MoveDownMediaInUserGalleryCompleted

    Protected Sub OnMoveDownMediaInUserGalleryCompleted(e As MoveDownMediaInUserGalleryCompletedEventArgs)
    End Sub

    ''' <summary>
    ''' The last of the three ordering operations, with the same Async, callback, On method and
    ''' event set as the others.
    ''' </summary>
    Public Function MoveMediaToTopInUserGallery(sessionId As String, mediaId As Integer, galleryId As String) As Boolean Implements IPartnerService.MoveMediaToTopInUserGallery
    End Function

    Public Sub MoveMediaToTopInUserGalleryAsync(sessionId As String, mediaId As Integer, galleryId As String, userState As Object) Implements IPartnerService.MoveMediaToTopInUserGalleryAsync
    End Sub

    Private Sub MoveMediaToTopInUserGalleryCallBack(asr As IAsyncResult)
    End Sub

    Public Event MoveMediaToTopInUserGalleryCompleted As IPartnerService.MoveMediaToTopInUserGalleryCompletedEventHandler Implements IPartnerService.MoveMediaToTopInUserGalleryCompleted

    Protected Sub OnMoveMediaToTopInUserGalleryCompleted(e As MoveMediaToTopInUserGalleryCompletedEventArgs)
    End Sub

#End Region

#End Region

  End Class

End Namespace
