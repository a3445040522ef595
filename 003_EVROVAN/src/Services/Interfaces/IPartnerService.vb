' Contract for a partner media service that extends IBaseService with the same three-part shape.
' Each operation has a synchronous Function, one or more Async Subs that take a userState object,
' and one Completed event whose args class is named after it. The catalogue lookups take a
' language id, and most user operations take a sessionId string, the type LoginUser returns.
' Galleries are addressed by String ids and media by Integer ids throughout.
Imports System.Diagnostics.Contracts
Imports EVROVAN.Services.Interfaces
Imports EVROVAN.Entities

Namespace Services.Interfaces

''' <summary>
''' ContractClass names PartnerServiceContract as the class that holds the contract checks for this
''' interface's members.
''' </summary>
<ContractClass(GetType(PartnerServiceContract))>
Public Interface IPartnerService
    Inherits IBaseService

#Region "Methods"

    ''' <summary>
    ''' idCategoryParent is a Nullable Integer, so leaving it Nothing passes no parent id. The async
    ''' side cannot express that with a plain Integer, so it offers two overloads instead.
    ''' </summary>
    Function GetRepresentativeCategories(ByVal languageId As Integer, Optional ByVal idCategoryParent As Integer? = Nothing) As IEnumerable(Of Category)
    Sub GetRepresentativeCategoriesAsync(ByVal languageId As Integer, ByVal idCategoryParent As Integer, ByVal userState As Object)
    ''' <summary>
    ''' This overload omits the parent id and mirrors the synchronous call with idCategoryParent
    ''' left Nothing.
    ''' </summary>
    Sub GetRepresentativeCategoriesAsync(ByVal languageId As Integer, ByVal userState As Object)
    ''' <summary>
    ''' This is the one completion event declared for both async overloads above.
    ''' </summary>
    Event GetRepresentativeCategoriesCompleted(ByVal sender As Object, ByVal e As EventArgs.GetRepresentativeCategoriesCompletedEventArgs)

    ''' <summary>
    ''' The conceptual categories follow the same shape as the representative ones: a Nullable
    ''' parent id in the synchronous call, and a separate async overload without it.
    ''' </summary>
    Function GetConceptualCategories(ByVal languageId As Integer, Optional ByVal idCategoryParent As Integer? = Nothing) As IEnumerable(Of Category)
    Sub GetConceptualCategoriesAsync(ByVal languageId As Integer, ByVal idCategoryParent As Integer, ByVal userState As Object)
    Sub GetConceptualCategoriesAsync(ByVal languageId As Integer, ByVal userState As Object)
    Event GetConceptualCategoriesCompleted(ByVal sender As Object, ByVal e As EventArgs.GetConceptualCategoriesCompletedEventArgs)

    ''' <summary>
    ''' tagType selects between TagType.Used (0) and TagType.Searched (1).
    ''' </summary>
    Function GetTags(ByVal languageId As Integer, ByVal tagType As TagType) As IEnumerable(Of Tag)
    Sub GetTagsAsync(ByVal languageId As Integer, ByVal tagType As TagType, ByVal userState As Object)
    Event GetTagsCompleted(ByVal sender As Object, ByVal e As EventArgs.GetTagsCompletedEventArgs)

    Function GetGalleries(ByVal languageId As Integer) As IEnumerable(Of Gallery)
    Sub GetGalleriesAsync(ByVal languageId As Integer, ByVal userState As Object)
    Event GetGalleriesCompleted(ByVal sender As Object, ByVal e As EventArgs.GetGalleriesCompletedEventArgs)

    ''' <summary>
    ''' GetColors is the only lookup here without a language id. idColorParent follows the same
    ''' Nothing-or-value rule as the category parent ids, which again gives two async overloads.
    ''' </summary>
    Function GetColors(Optional ByVal idColorParent As Integer? = Nothing) As IEnumerable(Of Color)
    Sub GetColorsAsync(ByVal idColorParent As Integer, ByVal userState As Object)
    Sub GetColorsAsync(ByVal userState As Object)
    Event GetColorsCompleted(ByVal sender As Object, ByVal e As EventArgs.GetColorsCompletedEventArgs)

    Function GetCountries(ByVal languageId As Integer) As IEnumerable(Of Country)
    Sub GetCountriesAsync(ByVal languageId As Integer, ByVal userState As Object)
    Event GetCountriesCompleted(ByVal sender As Object, ByVal e As EventArgs.GetCountriesCompletedEventArgs)

    ''' <summary>
    ''' numberOfResults is ByRef, so the call can write a count back beside the returned Media. In
    ''' VB, passing an expression instead of a variable passes a temporary, and that count is then
    ''' lost. columns defaults to SearchResultsColumns.Base (1275884031); to request extra columns,
    ''' Or more flags into it, as in Base Or NumberViews. useCache defaults to False.
    ''' </summary>
    Function GetSearchResults(ByVal request As SearchRequest, ByRef numberOfResults As Integer, Optional ByVal columns As SearchResultsColumns = SearchResultsColumns.Base, Optional ByVal useCache As Boolean = False) As IEnumerable(Of Media)
    ''' <summary>
    ''' The async overloads have no ByRef count, so any count can only reach the caller through
    ''' GetSearchResultsCompletedEventArgs. This overload takes no columns argument at all.
    ''' </summary>
    Sub GetSearchResultsAsync(ByVal request As SearchRequest, ByVal userState As Object, Optional ByVal usecache As Boolean = False)
    ''' <summary>
    ''' Here columns is required, while usecache stays optional and comes last, after userState.
    ''' </summary>
    Sub GetSearchResultsAsync(ByVal request As SearchRequest, ByVal columns As SearchResultsColumns, ByVal userState As Object, Optional ByVal usecache As Boolean = False)
    Event GetSearchResultsCompleted(ByVal sender As Object, ByVal e As EventArgs.GetSearchResultsCompletedEventArgs)

    ''' <summary>
    ''' thumbnailSize picks Size30, Size110 or Size400, the same three sizes as the Thumbnail30,
    ''' Thumbnail110 and Thumbnail400 column groups in SearchResultsColumns.
    ''' </summary>
    Function GetMediaData(ByVal mediaId As Integer, ByVal languageId As Integer, ByVal thumbnailSize As SearchThumbnailSize) As Media
    Sub GetMediaDataAsync(ByVal mediaId As Integer, ByVal languageId As Integer, ByVal thumbnailSize As SearchThumbnailSize, ByVal userState As Object)
    Event GetMediaDataCompleted(ByVal sender As Object, ByVal e As EventArgs.GetMediaDataCompletedEventArgs)

    ''' <summary>
    ''' GetMediaGalleries takes the same mediaId, languageId and thumbnailSize triple as
    ''' GetMediaData, but returns a sequence of Gallery.
    ''' </summary>
    Function GetMediaGalleries(ByVal mediaId As Integer, ByVal languageId As Integer, ByVal thumbnailSize As SearchThumbnailSize) As IEnumerable(Of Gallery)
    Sub GetMediaGalleriesAsync(ByVal mediaId As Integer, ByVal languageId As Integer, ByVal thumbnailSize As SearchThumbnailSize, ByVal userState As Object)
    Event GetMediaGalleriesCompleted(ByVal sender As Object, ByVal e As EventArgs.GetMediaGalleriesCompletedEventArgs)

    ''' <summary>
    ''' GetMediaComp needs only the media id and returns an Image rather than a Media.
    ''' </summary>
    Function GetMediaComp(ByVal mediaId As Integer) As Image
    Sub GetMediaCompAsync(ByVal mediaId As Integer, ByVal userState As Object)
    Event GetMediaCompCompleted(ByVal sender As Object, ByVal e As EventArgs.GetMediaCompCompletedEventArgs)

    ''' <summary>
    ''' LoginUser returns a String, the same type that the session-bound calls below take as
    ''' sessionId.
    ''' </summary>
    Function LoginUser(ByVal username As String, ByVal password As String) As String
    Sub LoginUserAsync(ByVal username As String, ByVal password As String, ByVal userState As Object)
    Event LoginUserCompleted(ByVal sender As Object, ByVal e As EventArgs.LoginUserCompletedEventArgs)

    ''' <summary>
    ''' LogoutUser answers with a Boolean and takes the sessionId string.
    ''' </summary>
    Function LogoutUser(ByVal sessionId As String) As Boolean
    Sub LogoutUserAsync(ByVal sessionId As String, ByVal userState As Object)
    Event LogoutUserCompleted(ByVal sender As Object, ByVal e As EventArgs.LogoutUserCompletedEventArgs)

    ''' <summary>
    ''' GetUserData, GetUserStats and GetUserGalleries each take nothing but the sessionId.
    ''' </summary>
    Function GetUserData(ByVal sessionId As String) As UserData
    Sub GetUserDataAsync(ByVal sessionId As String, ByVal userState As Object)
    Event GetUserDataCompleted(ByVal sender As Object, ByVal e As EventArgs.GetUserDataCompletedEventArgs)

    Function GetUserStats(ByVal sessionId As String) As UserStats
    Sub GetUserStatsAsync(ByVal sessionId As String, ByVal userState As Object)
    Event GetUserStatsCompleted(ByVal sender As Object, ByVal e As EventArgs.GetUserStatsCompletedEventArgs)

    Function GetUserGalleries(ByVal sessionId As String) As IEnumerable(Of Gallery)
    Sub GetUserGalleriesAsync(ByVal sessionId As String, ByVal userState As Object)
    Event GetUserGalleriesCompleted(ByVal sender As Object, ByVal e As EventArgs.GetUserGalleriesCompletedEventArgs)


    ''' <summary>
    ''' The paging defaults are pageNumber 1 and mediaPerPage 32, with Size110 thumbnails at Base
    ''' detail. galleryId is a String, while media elsewhere use Integer ids. As in
    ''' GetSearchResults, numberOfResults is ByRef and must be a variable for its value to come
    ''' back.
    ''' </summary>
    Function GetUserGalleryMedias(ByVal sessionId As String, ByVal galleryId As String, ByRef numberOfResults As Integer, Optional ByVal pageNumber As Integer = 1, Optional ByVal mediaPerPage As Integer = 32, Optional ByVal thumbnailSize As SearchThumbnailSize = SearchThumbnailSize.Size110, Optional ByVal detailLevel As SearchDetailLevel = SearchDetailLevel.Base) As IEnumerable(Of Media)
    ''' <summary>
    ''' The async form keeps the same defaults but places them after userState, and it has no ByRef
    ''' count.
    ''' </summary>
    Sub GetUserGalleryMediasAsync(ByVal sessionId As String, ByVal galleryId As String, ByVal userState As Object, Optional ByVal pageNumber As Integer = 1, Optional ByVal mediaPerPage As Integer = 32, Optional ByVal thumbnailSize As SearchThumbnailSize = SearchThumbnailSize.Size110, Optional ByVal detailLevel As SearchDetailLevel = SearchDetailLevel.Base)
    Event GetUserGalleryMediasCompleted(ByVal sender As Object, ByVal e As EventArgs.GetUserGalleryMediasCompletedEventArgs)

    ''' <summary>
    ''' CreateUserGallery returns a String, the type that the following gallery calls take as
    ''' galleryId.
    ''' </summary>
    Function CreateUserGallery(ByVal sessionId As String, ByVal galleryName As String) As String
    Sub CreateUserGalleryAsync(ByVal sessionId As String, ByVal galleryName As String, ByVal userState As Object)
    Event CreateUserGalleryCompleted(ByVal sender As Object, ByVal e As EventArgs.CreateUserGalleryCompletedEventArgs)

    ''' <summary>
    ''' DeleteUserGallery takes that String galleryId and answers with a Boolean.
    ''' </summary>
    Function DeleteUserGallery(ByVal sessionId As String, ByVal galleryId As String) As Boolean
    Sub DeleteUserGalleryAsync(ByVal sessionId As String, ByVal galleryId As String, ByVal userState As Object)
    Event DeleteUserGalleryCompleted(ByVal sender As Object, ByVal e As EventArgs.DeleteUserGalleryCompletedEventArgs)

    ''' <summary>
    ''' AddToUserGallery and RemoveFromUserGallery pair an Integer mediaId with a String galleryId
    ''' and answer with a Boolean.
    ''' </summary>
    Function AddToUserGallery(ByVal sessionId As String, ByVal mediaId As Integer, ByVal galleryId As String) As Boolean
    Sub AddToUserGalleryAsync(ByVal sessionId As String, ByVal mediaId As Integer, ByVal galleryId As String, ByVal userState As Object)
    Event AddToUserGalleryCompleted(ByVal sender As Object, ByVal e As EventArgs.AddToUserGalleryCompletedEventArgs)

    Function RemoveFromUserGallery(ByVal sessionId As String, ByVal mediaId As Integer, ByVal galleryId As String) As Boolean
    Sub RemoveFromUserGalleryAsync(ByVal sessionId As String, ByVal mediaId As Integer, ByVal galleryId As String, ByVal userState As Object)
    Event RemoveFromUserGalleryCompleted(ByVal sender As Object, ByVal e As EventArgs.RemoveFromUserGalleryCompletedEventArgs)

    ''' <summary>
    ''' This overload picks the span with a preset UserStatsDatePeriod (All through OneMonth). type
    ''' and range are passed the same way in both overloads.
    ''' </summary>
    Function GetUserAdvancedStats(ByVal sessionId As String, ByVal type As UserStatsType, ByVal range As UserStatsTimeRange, ByVal period As UserStatsDatePeriod) As UserAdvancedStats
    ''' <summary>
    ''' This overload replaces the preset with explicit startDate and endDate values.
    ''' </summary>
    Function GetUserAdvancedStats(ByVal sessionId As String, ByVal type As UserStatsType, ByVal range As UserStatsTimeRange, ByVal startDate As DateTime, ByVal endDate As DateTime) As UserAdvancedStats
    ''' <summary>
    ''' The async pair mirrors the two synchronous overloads, and both report through the single
    ''' GetUserAdvancedStatsCompleted event.
    ''' </summary>
    Sub GetUserAdvancedStatsAsync(ByVal sessionId As String, ByVal type As UserStatsType, ByVal range As UserStatsTimeRange, ByVal period As UserStatsDatePeriod, ByVal userState As Object)
    Sub GetUserAdvancedStatsAsync(ByVal sessionId As String, ByVal type As UserStatsType, ByVal range As UserStatsTimeRange, ByVal startDate As DateTime, ByVal endDate As DateTime, ByVal userState As Object)
    Event GetUserAdvancedStatsCompleted(ByVal sender As Object, ByVal e As EventArgs.GetUserAdvancedStatsCompletedEventArgs)

    ''' <summary>
    ''' MoveUp, MoveDown and MoveMediaToTop share the add and remove signature: sessionId, an
    ''' Integer mediaId, a String galleryId, and a Boolean reply.
    ''' </summary>
    Function MoveUpMediaInUserGallery(ByVal sessionId As String, ByVal mediaId As Integer, ByVal galleryId As String) As Boolean
    Sub MoveUpMediaInUserGalleryAsync(ByVal sessionId As String, ByVal mediaId As Integer, ByVal galleryId As String, ByVal userState As Object)
    Event MoveUpMediaInUserGalleryCompleted(ByVal sender As Object, ByVal e As EventArgs.MoveUpMediaInUserGalleryCompletedEventArgs)

    Function MoveDownMediaInUserGallery(ByVal sessionId As String, ByVal mediaId As Integer, ByVal galleryId As String) As Boolean
    Sub MoveDownMediaInUserGalleryAsync(ByVal sessionId As String, ByVal mediaId As Integer, ByVal galleryId As String, ByVal userState As Object)
    Event MoveDownMediaInUserGalleryCompleted(ByVal sender As Object, ByVal e As EventArgs.MoveDownMediaInUserGalleryCompletedEventArgs)

    Function MoveMediaToTopInUserGallery(ByVal sessionId As String, ByVal mediaId As Integer, ByVal galleryId As String) As Boolean
    Sub MoveMediaToTopInUserGalleryAsync(ByVal sessionId As String, ByVal mediaId As Integer, ByVal galleryId As String, ByVal userState As Object)
    ''' <summary>
    ''' MoveMediaToTop is the last reorder call, with its own completion event like every other
    ''' operation.
    ''' </summary>
    Event MoveMediaToTopInUserGalleryCompleted(ByVal sender As Object, ByVal e As EventArgs.MoveMediaToTopInUserGalleryCompletedEventArgs)
#End Region


End Interface
End Namespace
