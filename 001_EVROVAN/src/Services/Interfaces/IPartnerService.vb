' Extends the base async contract with partner operations grouped into cached lookups, search and
' media, home page content and user areas. Every operation follows one pattern: a Sub ending in
' Async starts the work and returns nothing, and the result arrives later through the event named
' the same but ending in Completed, carrying its own typed event-args class. Handlers should be
' attached before calling, since the event is the only way a result comes back. User-area calls
' other than login take a sessionId string instead of credentials.
Imports EVROVAN.Entities
Imports EVROVAN.Services.EventArgs

Namespace Services.Interfaces
''' <summary>
''' Inherits TestAsync and GetDataAsync with their events, so implementers must provide those as
''' well.
''' </summary>
Public Interface IPartnerService
	Inherits Services.Interfaces.IBaseService

#Region "Cache Services"

	''' <summary>
	''' Both overloads report through the one GetRepresentativeCategoriesCompleted event; the
	''' shorter one simply omits idCategoryParent, so a single handler serves both.
	''' </summary>
	Sub GetRepresentativeCategoriesAsync(ByVal languageId As Integer, ByVal idCategoryParent As Integer, ByVal userState As Object)
	Sub GetRepresentativeCategoriesAsync(ByVal languageId As Integer, ByVal userState As Object)
	Event GetRepresentativeCategoriesCompleted(ByVal sender As Object, ByVal e As GetRepresentativeCategoriesCompletedEventArgs)

	''' <summary>
	''' Same overload pair as the representative categories, sharing
	''' GetConceptualCategoriesCompleted.
	''' </summary>
	Sub GetConceptualCategoriesAsync(ByVal languageId As Integer, ByVal idCategoryParent As Integer, ByVal userState As Object)
	Sub GetConceptualCategoriesAsync(ByVal languageId As Integer, ByVal userState As Object)
	Event GetConceptualCategoriesCompleted(ByVal sender As Object, ByVal e As GetConceptualCategoriesCompletedEventArgs)

	''' <summary>
	''' tagType picks Used (0) or Searched (1) tags.
	''' </summary>
	Sub GetTagsAsync(ByVal languageId As Integer, ByVal tagType As TagType, ByVal userState As Object)
	Event GetTagsCompleted(ByVal sender As Object, ByVal e As GetTagsCompletedEventArgs)

	''' <summary>
	''' Galleries use GalleryThumbnailSize, a different enum from the SearchThumbnailSize taken by
	''' the media calls.
	''' </summary>
	Sub GetGalleriesAsync(ByVal languageId As Integer, ByVal thumbnailSize As GalleryThumbnailSize, ByVal userState As Object)
	Event GetGalleriesCompleted(ByVal sender As Object, ByVal e As GetGalleriesCompletedEventArgs)

	''' <summary>
	''' themeId is the only nullable parameter here, so Nothing can be passed when no theme applies.
	''' </summary>
	Sub GetSeasonalGalleriesAsync(ByVal languageId As Integer, ByVal thumbnailSize As GalleryThumbnailSize, ByVal themeId As Integer?, ByVal userState As Object)
	Event GetSeasonalGalleriesCompleted(ByVal sender As Object, ByVal e As GetSeasonalGalleriesCompletedEventArgs)

	Sub GetCountriesAsync(ByVal languageId As Integer, ByVal userState As Object)
	Event GetCountriesCompleted(ByVal sender As Object, ByVal e As GetCountriesCompletedEventArgs)

#End Region

#Region "Search Services"

	''' <summary>
	''' usecache is Optional and is False when omitted; the second overload also takes a
	''' SearchResultsColumns value, and both raise GetSearchResultsCompleted.
	''' </summary>
	Sub GetSearchResultsAsync(ByVal request As SearchRequest, ByVal userState As Object, Optional ByVal usecache As Boolean = False)
	Sub GetSearchResultsAsync(ByVal request As SearchRequest, ByVal columns As SearchResultsColumns, ByVal userState As Object, Optional ByVal usecache As Boolean = False)
	Event GetSearchResultsCompleted(ByVal sender As Object, ByVal e As GetSearchResultsCompletedEventArgs)

	Sub GetMediaDataAsync(ByVal mediaId As Integer, ByVal languageId As Integer, ByVal thumbnailSize As SearchThumbnailSize, ByVal userState As Object)
	Event GetMediaDataCompleted(ByVal sender As Object, ByVal e As GetMediaDataCompletedEventArgs)

	''' <summary>
	''' Accepts a sequence of ids or a single id; both overloads raise GetBulkMediaDataCompleted,
	''' not GetMediaDataCompleted.
	''' </summary>
	Sub GetBulkMediaDataAsync(ByVal mediaIds As IEnumerable(Of Integer), ByVal languageId As Integer, ByVal thumbnailSize As SearchThumbnailSize, ByVal userState As Object)
	Sub GetBulkMediaDataAsync(ByVal mediaId As Integer, ByVal languageId As Integer, ByVal thumbnailSize As SearchThumbnailSize, ByVal userState As Object)
	Event GetBulkMediaDataCompleted(ByVal sender As Object, ByVal e As GetBulkMediaDataCompletedEventArgs)

	Sub GetMediaGalleriesAsync(ByVal mediaId As Integer, ByVal languageId As Integer, ByVal thumbnailSize As SearchThumbnailSize, ByVal userState As Object)
	Event GetMediaGalleriesCompleted(ByVal sender As Object, ByVal e As GetMediaGalleriesCompletedEventArgs)

	''' <summary>
	''' The comp can be requested by media id here or by url string below, each with its own
	''' Completed event.
	''' </summary>
	Sub GetMediaCompAsync(ByVal mediaId As Integer, ByVal userState As Object)
	Event GetMediaCompCompleted(ByVal sender As Object, ByVal e As GetMediaCompCompletedEventArgs)

	Sub GetMediaCompFromMediaUrlAsync(ByVal url As String, ByVal userState As Object)
	Event GetMediaCompFromMediaUrlCompleted(ByVal sender As Object, ByVal e As GetMediaCompFromMediaUrlCompletedEventArgs)
	
#End Region

#Region "Home Page Services"

	Sub GetHomePageImagesAsync(ByVal languageId As Integer, ByVal userState As Object)
	Event GetHomePageImagesCompleted(ByVal sender As Object, ByVal e As GetHomePageImagesCompletedEventArgs)

#End Region

#Region "User Area Services"

	''' <summary>
	''' The only call taking username and password.
	''' </summary>
	Sub LoginUserAsync(ByVal username As String, ByVal password As String, ByVal userState As Object)
	Event LoginUserCompleted(ByVal sender As Object, ByVal e As LoginUserCompletedEventArgs)

	Sub GetUserDataAsync(ByVal sessionId As String, ByVal userState As Object)
	Event GetUserDataCompleted(ByVal sender As Object, ByVal e As GetUserDataCompletedEventArgs)

	Sub GetUserStatsAsync(ByVal sessionId As String, ByVal userState As Object)
	Event GetUserStatsCompleted(ByVal sender As Object, ByVal e As GetUserStatsCompletedEventArgs)

	Sub GetUserGalleriesAsync(ByVal sessionId As String, ByVal userState As Object)
	Event GetUserGalleriesCompleted(ByVal sender As Object, ByVal e As GetUserGalleriesCompletedEventArgs)

	''' <summary>
	''' Omitted options give page 1, 32 medias per page, Size110 thumbnails and Base detail; since
	''' they follow userState, set a later one by name or leave earlier ones empty.
	''' </summary>
	Sub GetUserGalleryMediasAsync(ByVal sessionId As String, ByVal galleryId As String, ByVal userState As Object, Optional ByVal pageNumber As Integer = 1, Optional ByVal mediaPerPage As Integer = 32, Optional ByVal thumbnailSize As SearchThumbnailSize = SearchThumbnailSize.Size110, Optional ByVal detailLevel As SearchDetailLevel = SearchDetailLevel.Base)
	Event GetUserGalleryMediasCompleted(ByVal sender As Object, ByVal e As GetUserGalleryMediasCompletedEventArgs)

	Sub CreateUserGalleryAsync(ByVal sessionId As String, ByVal galleryName As String, ByVal userState As Object)
	Event CreateUserGalleryCompleted(ByVal sender As Object, ByVal e As CreateUserGalleryCompletedEventArgs)

	''' <summary>
	''' Galleries are keyed by a String galleryId while media use an Integer mediaId.
	''' </summary>
	Sub DeleteUserGalleryAsync(ByVal sessionId As String, ByVal galleryId As String, ByVal userState As Object)
	Event DeleteUserGalleryCompleted(ByVal sender As Object, ByVal e As DeleteUserGalleryCompletedEventArgs)

	Sub AddToUserGalleryAsync(ByVal sessionId As String, ByVal mediaId As Integer, ByVal galleryId As String, ByVal userState As Object)
	Event AddToUserGalleryCompleted(ByVal sender As Object, ByVal e As AddToUserGalleryCompletedEventArgs)

	Sub RemoveFromUserGalleryAsync(ByVal sessionId As String, ByVal mediaId As Integer, ByVal galleryId As String, ByVal userState As Object)
	Event RemoveFromUserGalleryCompleted(ByVal sender As Object, ByVal e As RemoveFromUserGalleryCompletedEventArgs)

	''' <summary>
	''' The span comes either from a preset UserStatsDatePeriod or, in the next overload, from
	''' explicit startDate and endDate; both report through GetUserAdvancedStatsCompleted.
	''' </summary>
	Sub GetUserAdvancedStatsAsync(ByVal sessionId As String, ByVal type As UserStatsType, ByVal range As UserStatsTimeRange, ByVal period As UserStatsDatePeriod, ByVal userState As Object)
	Sub GetUserAdvancedStatsAsync(ByVal sessionId As String, ByVal type As UserStatsType, ByVal range As UserStatsTimeRange, ByVal startDate As Date, ByVal endDate As Date, ByVal userState As Object)
	Event GetUserAdvancedStatsCompleted(ByVal sender As Object, ByVal e As GetUserAdvancedStatsCompletedEventArgs)

	''' <summary>
	''' This and the next two calls reorder one mediaId inside one galleryId: up, down or to the
	''' top, each with its own event.
	''' </summary>
	Sub MoveUpMediaInUserGalleryAsync(ByVal sessionId As String, ByVal mediaId As Integer, ByVal galleryId As String, ByVal userState As Object)
	Event MoveUpMediaInUserGalleryCompleted(ByVal sender As Object, ByVal e As MoveUpMediaInUserGalleryCompletedEventArgs)

	Sub MoveDownMediaInUserGalleryAsync(ByVal sessionId As String, ByVal mediaId As Integer, ByVal galleryId As String, ByVal userState As Object)
	Event MoveDownMediaInUserGalleryCompleted(ByVal sender As Object, ByVal e As MoveDownMediaInUserGalleryCompletedEventArgs)

	Sub MoveMediaToTopInUserGalleryAsync(ByVal sessionId As String, ByVal mediaId As Integer, ByVal galleryId As String, ByVal userState As Object)
	Event MoveMediaToTopInUserGalleryCompleted(ByVal sender As Object, ByVal e As MoveMediaToTopInUserGalleryCompletedEventArgs)

#End Region
End Interface
End Namespace
