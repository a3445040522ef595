' Declares the partner-facing service contract, extending IBaseService's Test and GetData with
' catalogue lookups, search, media retrieval, login, and per-user gallery and statistics
' operations. Operations come in groups: a blocking Function that returns the result directly, one
' or more Async Subs that take a caller-supplied userState object and return nothing, and a
' Completed event whose own EventArgs type carries the outcome. A caller using an Async form must
' subscribe to the matching event, because the Sub itself yields no value. User-specific members
' take the session as a plain String, the same type LoginUser returns and IUserSession.SessionId
' holds.
Imports EVROVAN.Entities

Namespace Services.Interfaces
''' <summary>
''' Interface defines the contract for EVROVAN partners
''' </summary>
Public Interface IPartnerService
    Inherits IBaseService

    ''' <summary>
    ''' The optional Integer? parent defaults to Nothing, so a caller can omit it. The Async side
    ''' can't rely on that, because VB requires optional parameters to follow required ones and
    ''' userState is required. Instead, the caller chooses one of the two overloads below.
    ''' </summary>
    Function GetRepresentativeCategories(ByVal languageId As Integer, Optional ByVal idCategoryParent As Integer? = Nothing) As IEnumerable(Of Category)
    ''' <summary>
    ''' Takes a plain Integer parent rather than Integer?, so it can't express "no parent"; use the
    ''' next overload for that case.
    ''' </summary>
    Sub GetRepresentativeCategoriesAsync(ByVal languageId As Integer, ByVal idCategoryParent As Integer, ByVal userState As Object)
    Sub GetRepresentativeCategoriesAsync(ByVal languageId As Integer, ByVal userState As Object)
    Event GetRepresentativeCategoriesCompleted(ByVal sender As Object, ByVal e As EventArgs.GetRepresentativeCategoriesCompletedEventArgs)

    ''' <summary>
    ''' Mirrors the representative-category members: the same languageId, the same optional parent
    ''' and the same Async overload split, but it reports through its own event args type.
    ''' </summary>
    Function GetConceptualCategories(ByVal languageId As Integer, Optional ByVal idCategoryParent As Integer? = Nothing) As IEnumerable(Of Category)
    Sub GetConceptualCategoriesAsync(ByVal languageId As Integer, ByVal idCategoryParent As Integer, ByVal userState As Object)
    Sub GetConceptualCategoriesAsync(ByVal languageId As Integer, ByVal userState As Object)
    Event GetConceptualCategoriesCompleted(ByVal sender As Object, ByVal e As EventArgs.GetConceptualCategoriesCompletedEventArgs)


    ''' <summary>
    ''' tagType chooses between the two TagType values, Used (0) and Searched (1), and languageId is
    ''' passed alongside as in the category lookups.
    ''' </summary>
    Function GetTags(ByVal languageId As Integer, ByVal tagType As TagType) As IEnumerable(Of Tag)
    Sub GetTagsAsync(ByVal languageId As Integer, ByVal tagType As TagType, ByVal userState As Object)
    Event GetTagsCompleted(ByVal sender As Object, ByVal e As EventArgs.GetTagsCompletedEventArgs)

    Function GetGalleries(ByVal languageId As Integer) As IEnumerable(Of Gallery)
    Sub GetGalleriesAsync(ByVal languageId As Integer, ByVal userState As Object)
    Event GetGalleriesCompleted(ByVal sender As Object, ByVal e As EventArgs.GetGalleriesCompletedEventArgs)

    ''' <summary>
    ''' The only lookup here without a languageId. Omitting idColorParent passes Nothing, which
    ''' matches the parentless overload GetColorsAsync(userState).
    ''' </summary>
    Function GetColors(Optional ByVal idColorParent As Integer? = Nothing) As IEnumerable(Of Color)
    Sub GetColorsAsync(ByVal idColorParent As Integer, ByVal userState As Object)
    Sub GetColorsAsync(ByVal userState As Object)
    Event GetColorsCompleted(ByVal sender As Object, ByVal e As EventArgs.GetColorsCompletedEventArgs)

    Function GetCountries(ByVal languageId As Integer) As IEnumerable(Of Country)
    Sub GetCountriesAsync(ByVal languageId As Integer, ByVal userState As Object)
    Event GetCountriesCompleted(ByVal sender As Object, ByVal e As EventArgs.GetCountriesCompletedEventArgs)

    ''' <summary>
    ''' numberOfResults is ByRef, so the implementation can write a count back into the caller's
    ''' variable while the media list is the return value. columns defaults to the
    ''' SearchResultsColumns.Base flags mask and useCache defaults to False. For example, omitting
    ''' both requests Base columns without the cache.
    ''' </summary>
    Function GetSearchResults(ByVal request As SearchRequest, ByRef numberOfResults As Integer, Optional ByVal columns As SearchResultsColumns = SearchResultsColumns.Base, Optional ByVal useCache As Boolean = False) As IEnumerable(Of Media)
    ''' <summary>
    ''' Has no ByRef count and no columns argument. userState comes before the optional usecache
    ''' because VB requires optional parameters last.
    ''' </summary>
    Sub GetSearchResultsAsync(ByVal request As SearchRequest, ByVal userState As Object, Optional ByVal usecache As Boolean = False)
    ''' <summary>
    ''' Same as the previous overload, but the caller passes an explicit SearchResultsColumns mask.
    ''' For example, SearchResultsColumns.Id Or SearchResultsColumns.Title is 1 Or 2, which gives 3.
    ''' </summary>
    Sub GetSearchResultsAsync(ByVal request As SearchRequest, ByVal columns As SearchResultsColumns, ByVal userState As Object, Optional ByVal usecache As Boolean = False)
    Event GetSearchResultsCompleted(ByVal sender As Object, ByVal e As EventArgs.GetSearchResultsCompletedEventArgs)

    ''' <summary>
    ''' thumbnailSize is one of Size30, Size110 or Size400 (values 0, 1 and 2) and is required on
    ''' both the Function and the Async form.
    ''' </summary>
    Function GetMediaData(ByVal mediaId As Integer, ByVal languageId As Integer, ByVal thumbnailSize As SearchThumbnailSize) As Media
    Sub GetMediaDataAsync(ByVal mediaId As Integer, ByVal languageId As Integer, ByVal thumbnailSize As SearchThumbnailSize, ByVal userState As Object)
    Event GetMediaDataCompleted(ByVal sender As Object, ByVal e As EventArgs.GetMediaDataCompletedEventArgs)

    Function GetMediaGalleries(ByVal mediaId As Integer, ByVal languageId As Integer, ByVal thumbnailSize As SearchThumbnailSize) As IEnumerable(Of Gallery)
    Sub GetMediaGalleriesAsync(ByVal mediaId As Integer, ByVal languageId As Integer, ByVal thumbnailSize As SearchThumbnailSize, ByVal userState As Object)
    Event GetMediaGalleriesCompleted(ByVal sender As Object, ByVal e As EventArgs.GetMediaGalleriesCompletedEventArgs)


    ''' <summary>
    ''' Offers two ways to fetch a comp: by media id, which returns an Image, or by URL in the next
    ''' group, which returns raw bytes that the caller must turn into an image itself.
    ''' </summary>
    Function GetMediaComp(ByVal mediaId As Integer) As Image
    Sub GetMediaCompAsync(ByVal mediaId As Integer, ByVal userState As Object)
    Event GetMediaCompCompleted(ByVal sender As Object, ByVal e As EventArgs.GetMediaCompCompletedEventArgs)

    Function GetMediaCompFromMediaUrl(ByVal url As String) As Byte()
    Sub GetMediaCompFromMediaUrlAsync(ByVal url As String, ByVal userState As Object)
    Event GetMediaCompFromMediaUrlCompleted(ByVal sender As Object, ByVal e As EventArgs.GetMediaCompFromMediaUrlCompletedEventArgs)

    ''' <summary>
    ''' Returns a String of the same type that the later user members take as sessionId; LogoutUser
    ''' takes such a string back and returns a Boolean.
    ''' </summary>
    Function LoginUser(ByVal username As String, ByVal password As String) As String
    Sub LoginUserAsync(ByVal username As String, ByVal password As String, ByVal userState As Object)
    Event LoginUserCompleted(ByVal sender As Object, ByVal e As EventArgs.LoginUserCompletedEventArgs)

    Function LogoutUser(ByVal sessionId As String) As Boolean
    Sub LogoutUserAsync(ByVal sessionId As String, ByVal userState As Object)
    Event LogoutUserCompleted(ByVal sender As Object, ByVal e As EventArgs.LogoutUserCompletedEventArgs)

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
    ''' The paging defaults are page 1, 32 medias per page, Size110 thumbnails and Base detail, and
    ''' numberOfResults is ByRef as in GetSearchResults. For example, calling with only sessionId,
    ''' galleryId and a count variable asks for page 1 with up to 32 medias.
    ''' </summary>
    Function GetUserGalleryMedias(ByVal sessionId As String, ByVal galleryId As String, ByRef numberOfResults As Integer, Optional ByVal pageNumber As Integer = 1, Optional ByVal mediaPerPage As Integer = 32, Optional ByVal thumbnailSize As SearchThumbnailSize = SearchThumbnailSize.Size110, Optional ByVal detailLevel As SearchDetailLevel = SearchDetailLevel.Base) As IEnumerable(Of Media)
    ''' <summary>
    ''' userState sits before the paging options because every parameter after the first Optional
    ''' must also be Optional, which lets the same defaults apply here.
    ''' </summary>
    Sub GetUserGalleryMediasAsync(ByVal sessionId As String, ByVal galleryId As String, ByVal userState As Object, Optional ByVal pageNumber As Integer = 1, Optional ByVal mediaPerPage As Integer = 32, Optional ByVal thumbnailSize As SearchThumbnailSize = SearchThumbnailSize.Size110, Optional ByVal detailLevel As SearchDetailLevel = SearchDetailLevel.Base)
    Event GetUserGalleryMediasCompleted(ByVal sender As Object, ByVal e As EventArgs.GetUserGalleryMediasCompletedEventArgs)

    ''' <summary>
    ''' Takes a galleryName and returns a String, while the other gallery members address a gallery
    ''' by a String galleryId.
    ''' </summary>
    Function CreateUserGallery(ByVal sessionId As String, ByVal galleryName As String) As String
    Sub CreateUserGalleryAsync(ByVal sessionId As String, ByVal galleryName As String, ByVal userState As Object)
    Event CreateUserGalleryCompleted(ByVal sender As Object, ByVal e As EventArgs.CreateUserGalleryCompletedEventArgs)

    Function DeleteUserGallery(ByVal sessionId As String, ByVal galleryId As String) As Boolean
    Sub DeleteUserGalleryAsync(ByVal sessionId As String, ByVal galleryId As String, ByVal userState As Object)
    Event DeleteUserGalleryCompleted(ByVal sender As Object, ByVal e As EventArgs.DeleteUserGalleryCompletedEventArgs)

    Function AddToUserGallery(ByVal sessionId As String, ByVal mediaId As Integer, ByVal galleryId As String) As Boolean
    Sub AddToUserGalleryAsync(ByVal sessionId As String, ByVal mediaId As Integer, ByVal galleryId As String, ByVal userState As Object)
    Event AddToUserGalleryCompleted(ByVal sender As Object, ByVal e As EventArgs.AddToUserGalleryCompletedEventArgs)

    Function RemoveFromUserGallery(ByVal sessionId As String, ByVal mediaId As Integer, ByVal galleryId As String) As Boolean
    Sub RemoveFromUserGalleryAsync(ByVal sessionId As String, ByVal mediaId As Integer, ByVal galleryId As String, ByVal userState As Object)
    Event RemoveFromUserGalleryCompleted(ByVal sender As Object, ByVal e As EventArgs.RemoveFromUserGalleryCompletedEventArgs)

    ''' <summary>
    ''' The two overloads choose the reporting window differently: either a UserStatsDatePeriod
    ''' preset such as OneWeek, or an explicit startDate and endDate. In both, range is a
    ''' UserStatsTimeRange from Day to Year.
    ''' </summary>
    Function GetUserAdvancedStats(ByVal sessionId As String, ByVal type As UserStatsType, ByVal range As UserStatsTimeRange, ByVal period As UserStatsDatePeriod) As UserAdvancedStats
    Function GetUserAdvancedStats(ByVal sessionId As String, ByVal type As UserStatsType, ByVal range As UserStatsTimeRange, ByVal startDate As Date, ByVal endDate As Date) As UserAdvancedStats
    ''' <summary>
    ''' The Async pair mirrors the two Function overloads with userState added last, and both raise
    ''' the single GetUserAdvancedStatsCompleted event.
    ''' </summary>
    Sub GetUserAdvancedStatsAsync(ByVal sessionId As String, ByVal type As UserStatsType, ByVal range As UserStatsTimeRange, ByVal period As UserStatsDatePeriod, ByVal userState As Object)
    Sub GetUserAdvancedStatsAsync(ByVal sessionId As String, ByVal type As UserStatsType, ByVal range As UserStatsTimeRange, ByVal startDate As Date, ByVal endDate As Date, ByVal userState As Object)
    Event GetUserAdvancedStatsCompleted(ByVal sender As Object, ByVal e As EventArgs.GetUserAdvancedStatsCompletedEventArgs)

    ''' <summary>
    ''' The three reorder operations share one signature of sessionId, mediaId and galleryId and
    ''' each returns a Boolean; they differ only in the move they request and in their Completed
    ''' event.
    ''' </summary>
    Function MoveUpMediaInUserGallery(ByVal sessionId As String, ByVal mediaId As Integer, ByVal galleryId As String) As Boolean
    Sub MoveUpMediaInUserGalleryAsync(ByVal sessionId As String, ByVal mediaId As Integer, ByVal galleryId As String, ByVal userState As Object)
    Event MoveUpMediaInUserGalleryCompleted(ByVal sender As Object, ByVal e As EventArgs.MoveUpMediaInUserGalleryCompletedEventArgs)

    Function MoveDownMediaInUserGallery(ByVal sessionId As String, ByVal mediaId As Integer, ByVal galleryId As String) As Boolean
    Sub MoveDownMediaInUserGalleryAsync(ByVal sessionId As String, ByVal mediaId As Integer, ByVal galleryId As String, ByVal userState As Object)
    Event MoveDownMediaInUserGalleryCompleted(ByVal sender As Object, ByVal e As EventArgs.MoveDownMediaInUserGalleryCompletedEventArgs)

    Function MoveMediaToTopInUserGallery(ByVal sessionId As String, ByVal mediaId As Integer, ByVal galleryId As String) As Boolean
    Sub MoveMediaToTopInUserGalleryAsync(ByVal sessionId As String, ByVal mediaId As Integer, ByVal galleryId As String, ByVal userState As Object)
    Event MoveMediaToTopInUserGalleryCompleted(ByVal sender As Object, ByVal e As EventArgs.MoveMediaToTopInUserGalleryCompletedEventArgs)

End Interface
End Namespace
