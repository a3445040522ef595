' Declares Code Contracts preconditions for every operation of IPartnerService, and is compiled
' only when the CONTRACTS_FULL symbol is defined. ContractClassFor ties this MustInherit class to
' the interface, so each Requires call here becomes a precondition of the matching interface
' member on any implementation. When runtime checking is on, a violation throws the exception type
' named in Requires. Most operations appear as a blocking function, one or more Async overloads
' taking a userState object, and a Completed event, and the Async overloads repeat the function's
' checks. Bodies only state conditions: the functions never assign a result, so they return their
' type's default.
#If CONTRACTS_FULL
Imports System
Imports System.Collections.Generic
Imports System.Diagnostics.Contracts
Imports System.Diagnostics.Contracts.Contract
Imports EVROVAN.Entities

Namespace Services.Interfaces

    ''' <summary>
    ''' API ID: FTG0403
    ''' </summary>
    <ContractClassFor(GetType(IPartnerService))> _
    Public MustInherit Class PartnerServiceContract
        Implements IPartnerService


#Region "GetRepresentativeCategories"


        ''' <summary>
        ''' API ID: FTG0404
        ''' </summary>
        Public Function GetRepresentativeCategories(ByVal languageId As Integer, Optional ByVal idCategoryParent As Integer? = Nothing) As IEnumerable(Of Entities.Category) Implements IPartnerService.GetRepresentativeCategories
            ' Rejects zero and negative language ids, so languageId 0 throws ArgumentException
            ' before any implementation code runs.
            Requires(Of ArgumentException)(languageId > 0, "Language Id must be grater then zero!")
            ' OrElse short-circuits, so Nothing passes without Value being read; reading Value on
            ' an empty Nullable would throw InvalidOperationException. With Some(5) the check
            ' passes, and with Some(0) it fails.
            Requires(Of ArgumentException)(Not idCategoryParent.HasValue OrElse idCategoryParent.Value > 0, "Id Category Parent must be grater then zero!")
        End Function

        ''' <summary>
        ''' API ID: FTG0405
        ''' </summary>
        Public Sub GetRepresentativeCategoriesAsync(ByVal languageId As Integer, ByVal idCategoryParent As Integer, ByVal userState As Object) Implements IPartnerService.GetRepresentativeCategoriesAsync
            ' Same language rule as the blocking call, so a value rejected there is also rejected
            ' here.
            Requires(Of ArgumentException)(languageId > 0, "Language Id must be grater then zero!")
            ' In this overload the parent id is a plain Integer and must be positive; callers with
            ' no parent use the two-argument overload below.
            Requires(Of ArgumentException)(idCategoryParent > 0, "Id Category Parent must be grater then zero!")
        End Sub

        ''' <summary>
        ''' API ID: FTG0405
        ''' </summary>
        Public Sub GetRepresentativeCategoriesAsync(ByVal languageId As Integer, ByVal userState As Object) Implements IPartnerService.GetRepresentativeCategoriesAsync
            ' Matches calling the blocking function with idCategoryParent left as Nothing, so only
            ' the language id is checked.
            Requires(Of ArgumentException)(languageId > 0, "Language Id must be grater then zero!")
        End Sub

        ''' <summary>
        ''' Only declared to satisfy the interface; no contract applies to the event or its handler
        ''' type.
        ''' </summary>
        Public Event GetRepresentativeCategoriesCompleted As IPartnerService.GetRepresentativeCategoriesCompletedEventHandler Implements IPartnerService.GetRepresentativeCategoriesCompleted


#End Region

#Region "GetConceptualCategories"

        ''' <summary>
        ''' API ID: FTG0406
        ''' </summary>
        Public Function GetConceptualCategories(ByVal languageId As Integer, Optional ByVal idCategoryParent As Integer? = Nothing) As IEnumerable(Of Entities.Category) Implements IPartnerService.GetConceptualCategories
            ' Conceptual categories follow the same language rule as representative categories:
            ' languageId must be at least 1.
            Requires(Of ArgumentException)(languageId > 0, "Language Id must be grater then zero!")
            ' Nothing means no parent and passes, while an explicit parent id must be 1 or more;
            ' -3 and 0 both fail.
            Requires(Of ArgumentException)(Not idCategoryParent.HasValue OrElse idCategoryParent.Value > 0, "Id Category Parent must be grater then zero!")
        End Function

        ''' <summary>
        ''' API ID: FTG0407
        ''' </summary>
        Public Sub GetConceptualCategoriesAsync(ByVal languageId As Integer, ByVal idCategoryParent As Integer, ByVal userState As Object) Implements IPartnerService.GetConceptualCategoriesAsync
            ' The async form keeps the blocking form's language precondition.
            Requires(Of ArgumentException)(languageId > 0, "Language Id must be grater then zero!")
            ' Unlike the blocking form, this overload cannot express no parent, so any value below
            ' 1 is rejected here.
            Requires(Of ArgumentException)(idCategoryParent > 0, "Id Category Parent must be grater then zero!")
        End Sub

        ''' <summary>
        ''' API ID: FTG0407
        ''' </summary>
        Public Sub GetConceptualCategoriesAsync(ByVal languageId As Integer, ByVal userState As Object) Implements IPartnerService.GetConceptualCategoriesAsync
            ' Overload for top-level requests, so there is no parent argument to validate.
            Requires(Of ArgumentException)(languageId > 0, "Language Id must be grater then zero!")
        End Sub

        ''' <summary>
        ''' Declared to fulfil the interface; it carries no condition.
        ''' </summary>
        Public Event GetConceptualCategoriesCompleted As IPartnerService.GetConceptualCategoriesCompletedEventHandler Implements IPartnerService.GetConceptualCategoriesCompleted


#End Region

#Region "GetTags"

        ''' <summary>
        ''' API ID: FTG0408
        ''' </summary>
        Public Function GetTags(ByVal languageId As Integer, ByVal tagType As Entities.TagType) As IEnumerable(Of Entities.Tag) Implements IPartnerService.GetTags
            ' Only the language id is checked; tagType is not validated, so any TagType value,
            ' including one outside the enum's named members, passes.
            Requires(Of ArgumentException)(languageId > 0, "Language Id must be grater then zero!")
        End Function

        ''' <summary>
        ''' API ID: FTG0409
        ''' </summary>
        Public Sub GetTagsAsync(ByVal languageId As Integer, ByVal tagType As Entities.TagType, ByVal userState As Object) Implements IPartnerService.GetTagsAsync
            ' Same single condition as GetTags, with tagType again unchecked.
            Requires(Of ArgumentException)(languageId > 0, "Language Id must be grater then zero!")
        End Sub

        ''' <summary>
        ''' Event required by the interface, with no contract attached.
        ''' </summary>
        Public Event GetTagsCompleted As IPartnerService.GetTagsCompletedEventHandler Implements IPartnerService.GetTagsCompleted

#End Region


#Region "GetGalleries"

        ''' <summary>
        ''' API ID: FTG0410
        ''' </summary>
        Public Function GetGalleries(ByVal languageId As Integer) As IEnumerable(Of Entities.Gallery) Implements IPartnerService.GetGalleries
            ' Galleries take only a language id, which must be positive.
            Requires(Of ArgumentException)(languageId > 0, "Language Id must be grater then zero!")
        End Function

        ''' <summary>
        ''' API ID: FTG0411
        ''' </summary>
        Public Sub GetGalleriesAsync(ByVal languageId As Integer, ByVal userState As Object) Implements IPartnerService.GetGalleriesAsync
            ' Mirrors GetGalleries; userState is not checked and may be Nothing.
            Requires(Of ArgumentException)(languageId > 0, "Language Id must be grater then zero!")
        End Sub

        ''' <summary>
        ''' Present only because the interface declares it.
        ''' </summary>
        Public Event GetGalleriesCompleted As IPartnerService.GetGalleriesCompletedEventHandler Implements IPartnerService.GetGalleriesCompleted

#End Region

#Region "GetColors"


        ''' <summary>
        ''' API ID: FTG0412
        ''' </summary>
        Function GetColors(Optional ByVal idColorParent As Integer? = Nothing) As IEnumerable(Of Entities.Color) Implements IPartnerService.GetColors
            ' The comparison is >= 0, so Nothing and 0 both pass and only negatives such as -1
            ' raise ArgumentException, unlike the category ids, which must be at least 1.
            Requires(Of ArgumentException)(Not idColorParent.HasValue OrElse idColorParent.Value >= 0, "Id Color Parent must be grater then zero!")

        End Function

        ''' <summary>
        ''' API ID: FTG0413
        ''' </summary>
        Public Sub GetColorsAsync(ByVal idColorParent As Integer, ByVal userState As Object) Implements IPartnerService.GetColorsAsync
            ' The same >= 0 test as the blocking call, so 0 is accepted here as well.
            Requires(Of ArgumentException)(idColorParent >= 0, "Id Color Parent must be grater then zero!")
        End Sub

        ''' <summary>
        ''' API ID: FTG0413
        ''' </summary>
        Public Sub GetColorsAsync(ByVal userState As Object) Implements IPartnerService.GetColorsAsync

        End Sub

        ''' <summary>
        ''' Interface event; no condition is placed on it.
        ''' </summary>
        Public Event GetColorsCompleted As IPartnerService.GetColorsCompletedEventHandler Implements IPartnerService.GetColorsCompleted


#End Region


#Region "GetCountries"


        ''' <summary>
        ''' API ID: FTG0414
        ''' </summary>
        Public Function GetCountries(ByVal languageId As Integer) As IEnumerable(Of Entities.Country) Implements IPartnerService.GetCountries
            ' Countries need only a positive language id.
            Requires(Of ArgumentException)(languageId > 0, "languageId must be grater then zero!")
        End Function

        ''' <summary>
        ''' API ID: FTG0415
        ''' </summary>
        Public Sub GetCountriesAsync(ByVal languageId As Integer, ByVal userState As Object) Implements IPartnerService.GetCountriesAsync
            ' Same precondition as GetCountries.
            Requires(Of ArgumentException)(languageId > 0, "languageId must be grater then zero!")
        End Sub

        ''' <summary>
        ''' Declared to meet the interface.
        ''' </summary>
        Public Event GetCountriesCompleted As IPartnerService.GetCountriesCompletedEventHandler Implements IPartnerService.GetCountriesCompleted

#End Region

#Region "GetSearchResults"

        ''' <summary>
        ''' API ID: FTG0416
        ''' </summary>
        Function GetSearchResults(ByVal request As SearchRequest, ByRef numberOfResults As Integer, Optional ByVal columns As SearchResultsColumns = SearchResultsColumns.Base, Optional ByVal useCache As Boolean = False) As IEnumerable(Of Entities.Media) Implements IPartnerService.GetSearchResults
            ' A missing request throws ArgumentNullException; numberOfResults is ByRef and
            ' unchecked, and the columns and useCache defaults need no check.
            Requires(Of ArgumentNullException)(request IsNot Nothing, "request must be not null!")
        End Function

        ''' <summary>
        ''' API ID: FTG0417
        ''' </summary>
        Public Sub GetSearchResultsAsync(ByVal request As SearchRequest, ByVal userState As Object, Optional ByVal useCache As Boolean = False) Implements IPartnerService.GetSearchResultsAsync
            ' This overload omits columns; only the request must be non-null.
            Requires(Of ArgumentNullException)(request IsNot Nothing, "request must be not null!")
        End Sub


        ''' <summary>
        ''' API ID: FTG0417
        ''' </summary>
        Public Sub GetSearchResultsAsync(ByVal request As SearchRequest, ByVal columns As SearchResultsColumns, ByVal userState As Object, Optional ByVal useCache As Boolean = False) Implements IPartnerService.GetSearchResultsAsync
            ' Adds an explicit columns argument, which is unchecked like useCache; the request
            ' rule is unchanged.
            Requires(Of ArgumentNullException)(request IsNot Nothing, "request must be not null!")
        End Sub

        ''' <summary>
        ''' Event for both search overloads, with no contract.
        ''' </summary>
        Public Event GetSearchResultsCompleted As IPartnerService.GetSearchResultsCompletedEventHandler Implements IPartnerService.GetSearchResultsCompleted

#End Region


#Region "GetMediaData"

        ''' <summary>
        ''' API ID: FTG0418
        ''' </summary>
        Function GetMediaData(ByVal mediaId As Integer, ByVal languageId As Integer, ByVal thumbnailSize As SearchThumbnailSize) As Entities.Media Implements IPartnerService.GetMediaData
            ' Conditions are evaluated in order, so when both ids are invalid the languageId
            ' message is the one reported.
            Requires(Of ArgumentException)(languageId > 0, "languageId must be grater then zero!")
            ' mediaId must be at least 1; thumbnailSize is not validated.
            Requires(Of ArgumentException)(mediaId > 0, "mediaId must be grater then zero!")
        End Function

        ''' <summary>
        ''' API ID: FTG0419
        ''' </summary>
        Public Sub GetMediaDataAsync(ByVal mediaId As Integer, ByVal languageId As Integer, ByVal thumbnailSize As SearchThumbnailSize, ByVal userState As Object) Implements IPartnerService.GetMediaDataAsync
            ' Same two checks, in the same order, as GetMediaData.
            Requires(Of ArgumentException)(languageId > 0, "languageId must be grater then zero!")
            ' A zero or negative mediaId fails here once languageId has already passed.
            Requires(Of ArgumentException)(mediaId > 0, "mediaId must be grater then zero!")
        End Sub

        ''' <summary>
        ''' Interface event; unconstrained.
        ''' </summary>
        Public Event GetMediaDataCompleted As IPartnerService.GetMediaDataCompletedEventHandler Implements IPartnerService.GetMediaDataCompleted

#End Region

#Region "GetMediaGalleries"

        ''' <summary>
        ''' API ID: FTG0420
        ''' </summary>
        Function GetMediaGalleries(ByVal mediaId As Integer, ByVal languageId As Integer, ByVal thumbnailSize As SearchThumbnailSize) As IEnumerable(Of Entities.Gallery) Implements IPartnerService.GetMediaGalleries
            ' Gallery lookup for a media item uses the same rules as GetMediaData: language id
            ' first.
            Requires(Of ArgumentException)(languageId > 0, "languageId must be grater then zero!")
            ' Then the media id, which must be positive; thumbnailSize stays unchecked.
            Requires(Of ArgumentException)(mediaId > 0, "mediaId must be grater then zero!")
        End Function

        ''' <summary>
        ''' API ID: FTG0421
        ''' </summary>
        Public Sub GetMediaGalleriesAsync(ByVal mediaId As Integer, ByVal languageId As Integer, ByVal thumbnailSize As SearchThumbnailSize, ByVal userState As Object) Implements IPartnerService.GetMediaGalleriesAsync
            ' Async form repeats the language precondition.
            Requires(Of ArgumentException)(languageId > 0, "languageId must be grater then zero!")
            ' And the positive media id rule.
            Requires(Of ArgumentException)(mediaId > 0, "mediaId must be grater then zero!")
        End Sub

        ''' <summary>
        ''' Declared for the interface only.
        ''' </summary>
        Public Event GetMediaGalleriesCompleted As IPartnerService.GetMediaGalleriesCompletedEventHandler Implements IPartnerService.GetMediaGalleriesCompleted

#End Region

#Region "GetMediaComp"

        ''' <summary>
        ''' API ID: FTG0422
        ''' </summary>
        Function GetMediaComp(ByVal mediaId As Integer) As Entities.Image Implements IPartnerService.GetMediaComp
            ' Only the media id is needed, and it must be at least 1.
            Requires(Of ArgumentException)(mediaId > 0, "mediaId must be grater then zero!")
        End Function

        ''' <summary>
        ''' API ID: FTG0422
        ''' </summary>
        Public Sub GetMediaCompAsync(ByVal mediaId As Integer, ByVal userState As Object) Implements IPartnerService.GetMediaCompAsync
            ' Same rule for the async form.
            Requires(Of ArgumentException)(mediaId > 0, "mediaId must be grater then zero!")
        End Sub

        ''' <summary>
        ''' No contract on this event.
        ''' </summary>
        Public Event GetMediaCompCompleted As IPartnerService.GetMediaCompCompletedEventHandler Implements IPartnerService.GetMediaCompCompleted

#End Region

#Region "LoginUser"

        ''' <summary>
        ''' API ID: FTG0423
        ''' </summary>
        Function LoginUser(ByVal username As String, ByVal password As String) As String Implements IPartnerService.LoginUser
            ' IsNullOrWhiteSpace rejects Nothing, an empty string and all-space strings such as "
            ' ", and each of these raises ArgumentNullException even when the string is not null.
            Requires(Of ArgumentNullException)(Not String.IsNullOrWhiteSpace(username), "Username must be not null!")
            ' The password is checked only after the username passes, so a blank username is
            ' reported first.
            Requires(Of ArgumentNullException)(Not String.IsNullOrWhiteSpace(password), "Password must be not null!")
        End Function

        ''' <summary>
        ''' API ID: FTG0424
        ''' </summary>
        Public Sub LoginUserAsync(ByVal username As String, ByVal password As String, ByVal userState As Object) Implements IPartnerService.LoginUserAsync
            ' Same username rule as LoginUser.
            Requires(Of ArgumentNullException)(Not String.IsNullOrWhiteSpace(username), "Username must be not null!")
            ' Same password rule, checked second.
            Requires(Of ArgumentNullException)(Not String.IsNullOrWhiteSpace(password), "Password must be not null!")
        End Sub

        ''' <summary>
        ''' Interface event, with no conditions.
        ''' </summary>
        Public Event LoginUserCompleted As IPartnerService.LoginUserCompletedEventHandler Implements IPartnerService.LoginUserCompleted


#End Region

#Region "LogoutUser"

        ''' <summary>
        ''' API ID: FTG0425
        ''' </summary>
        Function LogoutUser(ByVal sessionId As String) As Boolean Implements IPartnerService.LogoutUser
            ' The session id must contain at least one non-whitespace character; Nothing, "" and
            ' "\t" all fail.
            Requires(Of ArgumentNullException)(Not String.IsNullOrWhiteSpace(sessionId), "SessionId must be not null.")
        End Function

        ''' <summary>
        ''' API ID: FTG0426
        ''' </summary>
        Public Sub LogoutUserAsync(ByVal sessionId As String, ByVal userState As Object) Implements IPartnerService.LogoutUserAsync
            ' Async logout applies the same session rule.
            Requires(Of ArgumentNullException)(Not String.IsNullOrWhiteSpace(sessionId), "SessionId must be not null.")
        End Sub

        ''' <summary>
        ''' Declared to satisfy the interface.
        ''' </summary>
        Public Event LogoutUserCompleted As IPartnerService.LogoutUserCompletedEventHandler Implements IPartnerService.LogoutUserCompleted



#End Region


#Region "GetUserData"

        ''' <summary>
        ''' API ID: FTG0429
        ''' </summary>
        Function GetUserData(ByVal sessionId As String) As UserData Implements IPartnerService.GetUserData
            ' User data requires a non-blank session id and nothing else.
            Requires(Of ArgumentNullException)(Not String.IsNullOrWhiteSpace(sessionId), "SessionId must be not null.")
        End Function

        ''' <summary>
        ''' API ID: FTG0430
        ''' </summary>
        Public Sub GetUserDataAsync(ByVal sessionId As String, ByVal userState As Object) Implements IPartnerService.GetUserDataAsync
            ' Mirrors GetUserData.
            Requires(Of ArgumentNullException)(Not String.IsNullOrWhiteSpace(sessionId), "SessionId must be not null.")
        End Sub

        ''' <summary>
        ''' No contract is attached.
        ''' </summary>
        Public Event GetUserDataCompleted As IPartnerService.GetUserDataCompletedEventHandler Implements IPartnerService.GetUserDataCompleted

#End Region

#Region "GetUserStats"

        ''' <summary>
        ''' API ID: FTG0431
        ''' </summary>
        Function GetUserStats(ByVal sessionId As String) As UserStats Implements IPartnerService.GetUserStats
            ' Stats need only a non-blank session id.
            Requires(Of ArgumentNullException)(Not String.IsNullOrWhiteSpace(sessionId), "SessionId must be not null.")
        End Function

        ''' <summary>
        ''' API ID: FTG0432
        ''' </summary>
        Public Sub GetUserStatsAsync(ByVal sessionId As String, ByVal userState As Object) Implements IPartnerService.GetUserStatsAsync
            ' Same as GetUserStats.
            Requires(Of ArgumentNullException)(Not String.IsNullOrWhiteSpace(sessionId), "SessionId must be not null.")
        End Sub

        ''' <summary>
        ''' Interface event only.
        ''' </summary>
        Public Event GetUserStatsCompleted As IPartnerService.GetUserStatsCompletedEventHandler Implements IPartnerService.GetUserStatsCompleted


#End Region

#Region "GetUserGalleries"

        ''' <summary>
        ''' API ID: FTG0433
        ''' </summary>
        Function GetUserGalleries(ByVal sessionId As String) As IEnumerable(Of Entities.Gallery) Implements IPartnerService.GetUserGalleries
            ' Lists galleries for a session; the session id must not be blank.
            Requires(Of ArgumentNullException)(Not String.IsNullOrWhiteSpace(sessionId), "SessionId must be not null.")
        End Function

        ''' <summary>
        ''' API ID: FTG0434
        ''' </summary>
        Public Sub GetUserGalleriesAsync(ByVal sessionId As String, ByVal userState As Object) Implements IPartnerService.GetUserGalleriesAsync
            ' Identical precondition in the async form.
            Requires(Of ArgumentNullException)(Not String.IsNullOrWhiteSpace(sessionId), "SessionId must be not null.")
        End Sub

        ''' <summary>
        ''' Declared for the interface.
        ''' </summary>
        Public Event GetUserGalleriesCompleted As IPartnerService.GetUserGalleriesCompletedEventHandler Implements IPartnerService.GetUserGalleriesCompleted

#End Region

#Region "GetUserGalleryMedias"

        ''' <summary>
        ''' API ID: FTG0437
        ''' </summary>
        Function GetUserGalleryMedias(ByVal sessionId As String, ByVal galleryId As String, ByRef numberOfResults As Integer, Optional ByVal pageNumber As Integer = 1, Optional ByVal mediaPerPage As Integer = 32, Optional ByVal thumbnailSize As SearchThumbnailSize = SearchThumbnailSize.Size110, Optional ByVal detailLevel As SearchDetailLevel = SearchDetailLevel.Base) As IEnumerable(Of Entities.Media) Implements IPartnerService.GetUserGalleryMedias
            ' Only the session is checked for blankness; galleryId is not validated here, so
            ' Nothing passes, whereas DeleteUserGallery rejects it.
            Requires(Of ArgumentNullException)(Not String.IsNullOrWhiteSpace(sessionId), "SessionId must be not null.")
            ' Pages start at 1, so the default of 1 passes and 0 fails.
            Requires(Of ArgumentException)(pageNumber > 0, "PageNumber must be grater then 0")
            ' And evaluates both sides, which gives the same result here as AndAlso since both are
            ' plain comparisons; 1 and 64 pass, and 0 and 65 fail, and the default of 32 is inside
            ' the range.
            Requires(Of ArgumentException)(mediaPerPage > 0 And mediaPerPage <= 64, "MediaPerPAge must be between 1 and 64")
        End Function

        ''' <summary>
        ''' API ID: FTG0438
        ''' </summary>
        Public Sub GetUserGalleryMediasAsync(ByVal sessionId As String, ByVal galleryId As String, ByVal userState As Object, Optional ByVal pageNumber As Integer = 1, Optional ByVal mediaPerPage As Integer = 32, Optional ByVal thumbnailSize As SearchThumbnailSize = SearchThumbnailSize.Size110, Optional ByVal detailLevel As SearchDetailLevel = SearchDetailLevel.Base) Implements IPartnerService.GetUserGalleryMediasAsync
            ' Same session rule as the blocking call, and galleryId again goes unchecked.
            Requires(Of ArgumentNullException)(Not String.IsNullOrWhiteSpace(sessionId), "SessionId must be not null.")
            ' Same page rule as the blocking call: the first page is 1.
            Requires(Of ArgumentException)(pageNumber > 0, "PageNumber must be grater then 0")
            ' Same inclusive 1 to 64 range for page size.
            Requires(Of ArgumentException)(mediaPerPage > 0 And mediaPerPage <= 64, "MediaPerPAge must be between 1 and 64")
        End Sub

        ''' <summary>
        ''' Interface event; unconstrained.
        ''' </summary>
        Public Event GetUserGalleryMediasCompleted As IPartnerService.GetUserGalleryMediasCompletedEventHandler Implements IPartnerService.GetUserGalleryMediasCompleted

#End Region

#Region "CreateUserGallery"

        ''' <summary>
        ''' API ID: FTG0439
        ''' </summary>
        Function CreateUserGallery(ByVal sessionId As String, ByVal galleryName As String) As String Implements IPartnerService.CreateUserGallery
            ' The session is checked before the gallery name.
            Requires(Of ArgumentNullException)(Not String.IsNullOrWhiteSpace(sessionId), "SessionId must be not null.")
            ' A gallery name made only of spaces counts as missing and raises
            ' ArgumentNullException.
            Requires(Of ArgumentNullException)(Not String.IsNullOrWhiteSpace(galleryName), "GalleryName must be not null.")
        End Function

        ''' <summary>
        ''' API ID: FTG0440
        ''' </summary>
        Public Sub CreateUserGalleryAsync(ByVal sessionId As String, ByVal galleryName As String, ByVal userState As Object) Implements IPartnerService.CreateUserGalleryAsync
            ' Same session rule as CreateUserGallery.
            Requires(Of ArgumentNullException)(Not String.IsNullOrWhiteSpace(sessionId), "SessionId must be not null.")
            ' Same name rule; only the message text lacks the final period.
            Requires(Of ArgumentNullException)(Not String.IsNullOrWhiteSpace(galleryName), "GalleryName must be not null")
        End Sub

        ''' <summary>
        ''' Declared to meet the interface.
        ''' </summary>
        Public Event CreateUserGalleryCompleted As IPartnerService.CreateUserGalleryCompletedEventHandler Implements IPartnerService.CreateUserGalleryCompleted

#End Region

#Region "DeleteUserGallery"

        ''' <summary>
        ''' API ID: FTG0441
        ''' </summary>
        Function DeleteUserGallery(ByVal sessionId As String, ByVal galleryId As String) As Boolean Implements IPartnerService.DeleteUserGallery
            ' Session id first.
            Requires(Of ArgumentNullException)(Not String.IsNullOrWhiteSpace(sessionId), "SessionId must be not null.")
            ' Deleting requires a non-blank gallery id, so "" and Nothing are both rejected.
            Requires(Of ArgumentNullException)(Not String.IsNullOrWhiteSpace(galleryId), "GalleryId must be not null")

        End Function

        ''' <summary>
        ''' API ID: FTG0442
        ''' </summary>
        Public Sub DeleteUserGalleryAsync(ByVal sessionId As String, ByVal galleryId As String, ByVal userState As Object) Implements IPartnerService.DeleteUserGalleryAsync
            ' Async delete keeps the session check.
            Requires(Of ArgumentNullException)(Not String.IsNullOrWhiteSpace(sessionId), "SessionId must be not null.")
            ' And the gallery id check.
            Requires(Of ArgumentNullException)(Not String.IsNullOrWhiteSpace(galleryId), "GalleryId must be not null")
        End Sub

        ''' <summary>
        ''' No contract on this event.
        ''' </summary>
        Public Event DeleteUserGalleryCompleted As IPartnerService.DeleteUserGalleryCompletedEventHandler Implements IPartnerService.DeleteUserGalleryCompleted


#End Region

#Region "AddToUserGallery"


        ''' <summary>
        ''' API ID: FTG0443
        ''' </summary>
        Function AddToUserGallery(ByVal sessionId As String, ByVal mediaId As Integer, ByVal galleryId As String) As Boolean Implements IPartnerService.AddToUserGallery
            ' Only the session id is constrained; mediaId may be 0 or negative and galleryId may
            ' be Nothing without failing a precondition.
            Requires(Of ArgumentNullException)(Not String.IsNullOrWhiteSpace(sessionId), "SessionId must be not null.")
        End Function

        ''' <summary>
        ''' API ID: FTG0444
        ''' </summary>
        Public Sub AddToUserGalleryAsync(ByVal sessionId As String, ByVal mediaId As Integer, ByVal galleryId As String, ByVal userState As Object) Implements IPartnerService.AddToUserGalleryAsync
            ' Same lone session check in the async form.
            Requires(Of ArgumentNullException)(Not String.IsNullOrWhiteSpace(sessionId), "SessionId must be not null.")
        End Sub

        ''' <summary>
        ''' Declared for the interface.
        ''' </summary>
        Public Event AddToUserGalleryCompleted As IPartnerService.AddToUserGalleryCompletedEventHandler Implements IPartnerService.AddToUserGalleryCompleted


#End Region

#Region "RemoveFromUserGallery"


        ''' <summary>
        ''' API ID: FTG0445
        ''' </summary>
        Function RemoveFromUserGallery(ByVal sessionId As String, ByVal mediaId As Integer, ByVal galleryId As String) As Boolean Implements IPartnerService.RemoveFromUserGallery
            ' As with adding, removal checks only the session; mediaId and galleryId are
            ' unconstrained.
            Requires(Of ArgumentNullException)(Not String.IsNullOrWhiteSpace(sessionId), "SessionId must be not null.")

        End Function

        ''' <summary>
        ''' API ID: FTG0446
        ''' </summary>
        Public Sub RemoveFromUserGalleryAsync(ByVal sessionId As String, ByVal mediaId As Integer, ByVal galleryId As String, ByVal userState As Object) Implements IPartnerService.RemoveFromUserGalleryAsync
            ' Same single precondition in the async form.
            Requires(Of ArgumentNullException)(Not String.IsNullOrWhiteSpace(sessionId), "SessionId must be not null.")
        End Sub

        ''' <summary>
        ''' Interface event only.
        ''' </summary>
        Public Event RemoveFromUserGalleryCompleted As IPartnerService.RemoveFromUserGalleryCompletedEventHandler Implements IPartnerService.RemoveFromUserGalleryCompleted


#End Region

#Region "GetUserAdvancedStats"


        ''' <summary>
        ''' API ID: FTG0447
        ''' </summary>
        Function GetUserAdvancedStats(ByVal sessionId As String, ByVal type As Entities.UserStatsType, ByVal range As Entities.UserStatsTimeRange, ByVal period As Entities.UserStatsDatePeriod) As Entities.UserAdvancedStats Implements IPartnerService.GetUserAdvancedStats
            ' The period overload checks only the session; type, range and period are enums and
            ' are not validated.
            Requires(Of ArgumentNullException)(Not String.IsNullOrWhiteSpace(sessionId), "SessionId must be not null.")
        End Function

        ''' <summary>
        ''' API ID: FTG0447
        ''' </summary>
        Function GetUserAdvancedStats(ByVal sessionId As String, ByVal type As Entities.UserStatsType, ByVal range As Entities.UserStatsTimeRange, ByVal startDate As Date, ByVal endDate As Date) As Entities.UserAdvancedStats Implements IPartnerService.GetUserAdvancedStats
            ' The explicit-dates overload applies the same session rule first.
            Requires(Of ArgumentNullException)(Not String.IsNullOrWhiteSpace(sessionId), "SessionId must be not null.")
            ' The comparison is inclusive, so equal start and end dates pass, for example a
            ' single-day range; a start one day after the end throws ArgumentException.
            Requires(Of ArgumentException)(startDate <= endDate, "StartDate must be less than End Date.")
        End Function

        ''' <summary>
        ''' API ID: FTG0448
        ''' </summary>
        Sub GetUserAdvancedStatsAsync(ByVal sessionId As String, ByVal type As Entities.UserStatsType, ByVal range As Entities.UserStatsTimeRange, ByVal period As Entities.UserStatsDatePeriod, ByVal userState As Object) Implements IPartnerService.GetUserAdvancedStatsAsync
            ' Async period form: session only.
            Requires(Of ArgumentNullException)(Not String.IsNullOrWhiteSpace(sessionId), "SessionId must be not null.")
        End Sub

        ''' <summary>
        ''' API ID: FTG0448
        ''' </summary>
        Sub GetUserAdvancedStatsAsync(ByVal sessionId As String, ByVal type As Entities.UserStatsType, ByVal range As Entities.UserStatsTimeRange, ByVal startDate As Date, ByVal endDate As Date, ByVal userState As Object) Implements IPartnerService.GetUserAdvancedStatsAsync
            ' Async date form: session first.
            Requires(Of ArgumentNullException)(Not String.IsNullOrWhiteSpace(sessionId), "SessionId must be not null.")
            ' Then the same inclusive date ordering as the blocking date overload.
            Requires(Of ArgumentException)(startDate <= endDate, "StartDate must be less than End Date.")
        End Sub

        ''' <summary>
        ''' Shared by both async overloads; no contract.
        ''' </summary>
        Public Event GetUserAdvancedStatsCompleted As IPartnerService.GetUserAdvancedStatsCompletedEventHandler Implements IPartnerService.GetUserAdvancedStatsCompleted


#End Region

#Region "MoveUpMediaInUserGallery"

        ''' <summary>
        ''' API ID: FTG0457
        ''' </summary>
        Function MoveUpMediaInUserGallery(ByVal sessionId As String, ByVal mediaId As Integer, ByVal galleryId As String) As Boolean Implements IPartnerService.MoveUpMediaInUserGallery
            ' Only the session id is required; the media and gallery ids are not checked.
            Requires(Of ArgumentNullException)(Not String.IsNullOrWhiteSpace(sessionId), "SessionId must be not null.")
        End Function

        ''' <summary>
        ''' API ID: FTG0458
        ''' </summary>
        Public Sub MoveUpMediaInUserGalleryAsync(ByVal sessionId As String, ByVal mediaId As Integer, ByVal galleryId As String, ByVal userState As Object) Implements IPartnerService.MoveUpMediaInUserGalleryAsync
            ' Same rule for the async move-up.
            Requires(Of ArgumentNullException)(Not String.IsNullOrWhiteSpace(sessionId), "SessionId must be not null.")
        End Sub

        ''' <summary>
        ''' Interface event only.
        ''' </summary>
        Public Event MoveUpMediaInUserGalleryCompleted As IPartnerService.MoveUpMediaInUserGalleryCompletedEventHandler Implements IPartnerService.MoveUpMediaInUserGalleryCompleted


#End Region

#Region "MoveDownMediaInUserGallery"


        ''' <summary>
        ''' API ID: FTG0459
        ''' </summary>
        Function MoveDownMediaInUserGallery(ByVal sessionId As String, ByVal mediaId As Integer, ByVal galleryId As String) As Boolean Implements IPartnerService.MoveDownMediaInUserGallery
            ' Move-down follows move-up: the session id alone is constrained.
            Requires(Of ArgumentNullException)(Not String.IsNullOrWhiteSpace(sessionId), "SessionId must be not null.")
        End Function

        ''' <summary>
        ''' API ID: FTG0460
        ''' </summary>
        Public Sub MoveDownMediaInUserGalleryAsync(ByVal sessionId As String, ByVal mediaId As Integer, ByVal galleryId As String, ByVal userState As Object) Implements IPartnerService.MoveDownMediaInUserGalleryAsync
            ' Same precondition in the async form.
            Requires(Of ArgumentNullException)(Not String.IsNullOrWhiteSpace(sessionId), "SessionId must be not null.")
        End Sub

        ''' <summary>
        ''' Declared for the interface.
        ''' </summary>
        Public Event MoveDownMediaInUserGalleryCompleted As IPartnerService.MoveDownMediaInUserGalleryCompletedEventHandler Implements IPartnerService.MoveDownMediaInUserGalleryCompleted


#End Region

#Region "MoveMediaToTopInUserGallery"


        ''' <summary>
        ''' API ID: FTG0461
        ''' </summary>
        Function MoveMediaToTopInUserGallery(ByVal sessionId As String, ByVal mediaId As Integer, ByVal galleryId As String) As Boolean Implements IPartnerService.MoveMediaToTopInUserGallery
            ' Move-to-top also checks just the session id.
            Requires(Of ArgumentNullException)(Not String.IsNullOrWhiteSpace(sessionId), "SessionId must be not null.")
        End Function

        ''' <summary>
        ''' API ID: FTG0462
        ''' </summary>
        Public Sub MoveMediaToTopInUserGalleryAsync(ByVal sessionId As String, ByVal mediaId As Integer, ByVal galleryId As String, ByVal userState As Object) Implements IPartnerService.MoveMediaToTopInUserGalleryAsync
            ' Async form with the same single check.
            Requires(Of ArgumentNullException)(Not String.IsNullOrWhiteSpace(sessionId), "SessionId must be not null.")
        End Sub

        ''' <summary>
        ''' No contract on this event.
        ''' </summary>
        Public Event MoveMediaToTopInUserGalleryCompleted As IPartnerService.MoveMediaToTopInUserGalleryCompletedEventHandler Implements IPartnerService.MoveMediaToTopInUserGalleryCompleted

#End Region

#Region "Test"

        ''' <summary>
        ''' Members of IBaseService must be implemented here because IPartnerService inherits that
        ''' interface; they carry no preconditions, and this function returns False, the Boolean
        ''' default.
        ''' </summary>
        Public Function Test() As Boolean Implements Interfaces.IBaseService.Test

        End Function


        ''' <summary>
        ''' Empty body: nothing is required of callers.
        ''' </summary>
        Public Sub TestAsync(ByVal userState As Object) Implements Interfaces.IBaseService.TestAsync
        End Sub

        ''' <summary>
        ''' No conditions are placed on the async data call.
        ''' </summary>
        Public Sub GetDataAsync(ByVal userState As Object) Implements Interfaces.IBaseService.GetDataAsync
        End Sub

        ''' <summary>
        ''' Returns Nothing by default; no precondition applies.
        ''' </summary>
        Public Function GetData() As TelrolinData Implements Interfaces.IBaseService.GetData

        End Function

        ''' <summary>
        ''' Inherited event, with no contract.
        ''' </summary>
        Public Event GetDataCompleted As Interfaces.IBaseService.GetDataCompletedEventHandler Implements Interfaces.IBaseService.GetDataCompleted

        ''' <summary>
        ''' Inherited event, with no contract.
        ''' </summary>
        Public Event TestCompleted As Interfaces.IBaseService.TestCompletedEventHandler Implements Interfaces.IBaseService.TestCompleted

#End Region

    End Class

End Namespace
#End If
