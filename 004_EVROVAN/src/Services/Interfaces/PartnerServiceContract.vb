Imports EVROVAN.Entities
Imports System.ComponentModel
Imports System.Diagnostics.Contracts

Namespace Services.Interfaces

    ''' <summary>
    ''' Contract class for IPartnerService. Every member checks its arguments with Code Contracts
    ''' and then throws NotImplementedException, so a call that passes every check still fails. None
    ''' of the completed events is raised in this class. The typed Contract.Requires(Of TException)
    ''' form throws the named exception only when the contracts rewriter processes the assembly. The
    ''' class is MustInherit, so it cannot be created directly.
    ''' </summary>
    Public MustInherit Class PartnerServiceContract
        Implements IPartnerService

#Region "Methods (Category)"

        ''' <summary>
        ''' Returns a collection of categories used to search for tools and 
        ''' find a representative illustration.  Categories often represent 
        ''' subjects, industries, and professions (e.g. 'business', 'education'). 
        ''' These are categories usually chosen by experience users.
        ''' Note: Each category contains a collection of subcategories.
        ''' </summary>
        Public Function GetRepresentativeCategories(languageId As Integer,
                                                    Optional idCategoryParent As Integer? = Nothing) As IEnumerable(Of Category) Implements IPartnerService.GetRepresentativeCategories
            ' Checked before idCategoryParent. When both are invalid, the caller gets the
            ' languageId message, so swapping these checks changes which failure is reported.
            Contract.Requires(Of ArgumentException)(languageId > 0, "Language Id must be grater then zero!")
            ' The OrElse short-circuit keeps Value from being read when no parent is given,
            ' because Value on an empty Integer? throws InvalidOperationException. A given parent
            ' must be at least 1, so zero is rejected here, unlike the colour parent.
            Contract.Requires(Of ArgumentException)(Not idCategoryParent.HasValue OrElse
                                                    idCategoryParent.Value > 0, "Id Category Parent must be grater then zero!")
            ' Reached only when both checks pass. Failed checks throw before this line.
            Throw New NotImplementedException()
        End Function

        ''' <summary>
        ''' Returns a collection of 'representative' categories 
        ''' for the given parent.
        ''' </summary>
        Public Sub GetRepresentativeCategoriesAsync(languageId As Integer, 
                                                    idCategoryParent As Integer, 
                                                    userState As Object) Implements IPartnerService.GetRepresentativeCategoriesAsync
            Contract.Requires(Of ArgumentException)(languageId > 0, "Language Id must be grater then zero!")
            ' This overload takes a plain Integer and has no "no parent" value, so 0 is rejected.
            ' Callers without a parent use the overload that omits idCategoryParent.
            Contract.Requires(Of ArgumentException)(idCategoryParent > 0, "Id Category Parent must be grater then zero!")
            Throw New NotImplementedException()
        End Sub

        ''' <summary>
        ''' Returns a collection of 'representative' categories.
        ''' </summary>
        Public Sub GetRepresentativeCategoriesAsync(languageId As Integer,
                                                    userState As Object) Implements IPartnerService.GetRepresentativeCategoriesAsync
            ' Only the language is checked. This is the overload to use when no parent category
            ' applies.
            Contract.Requires(Of ArgumentException)(languageId > 0, "Language Id must be grater then zero!")
            Throw New NotImplementedException()
        End Sub

        ''' <summary>
        ''' Occurs when method GetRepresentativeCategoriesAsync is completed.
        ''' </summary>
        Public Event GetRepresentativeCategoriesCompleted As IPartnerService.GetRepresentativeCategoriesCompletedEventHandler Implements IPartnerService.GetRepresentativeCategoriesCompleted

        ''' <summary>
        ''' Returns a collection of categories used to search for tools and 
        ''' find a representative illustration.  Categories often represent 
        ''' subjects, industries, and professions (e.g. 'business', 'education'). 
        ''' These are categories usually chosen by experience users.
        ''' Note: Each category contains a collection of subcategories.
        ''' </summary>
        Public Function GetConceptualCategories(languageId As Integer,
                                                Optional idCategoryParent As Integer? = Nothing) As IEnumerable(Of Category) Implements IPartnerService.GetConceptualCategories
            Contract.Requires(Of ArgumentException)(languageId > 0, "Language Id must be grater then zero!")
            ' Same rule as the representative categories: Nothing skips the check, and a given
            ' parent must be at least 1.
            Contract.Requires(Of ArgumentException)(Not idCategoryParent.HasValue OrElse
                                                    idCategoryParent.Value > 0, "Id Category Parent must be grater then zero!")
            Throw New NotImplementedException()
        End Function

        ''' <summary>
        ''' Returns a collection of 'conceptual' categories 
        ''' for the given parent.
        ''' </summary>
        Public Sub GetConceptualCategoriesAsync(languageId As Integer,
                                                idCategoryParent As Integer,
                                                userState As Object) Implements IPartnerService.GetConceptualCategoriesAsync
            Contract.Requires(Of ArgumentException)(languageId > 0, "Language Id must be grater then zero!")
            ' A plain Integer, so 0 is rejected. For no parent, use the two-argument overload.
            Contract.Requires(Of ArgumentException)(idCategoryParent > 0, "Id Category Parent must be grater then zero!")
            Throw New NotImplementedException()
        End Sub

        ''' <summary>
        ''' Returns a collection of 'conceptual' categories.
        ''' </summary>
        Public Sub GetConceptualCategoriesAsync(languageId As Integer, 
                                                userState As Object) Implements IPartnerService.GetConceptualCategoriesAsync
            ' Only the language is checked, with no parent involved.
            Contract.Requires(Of ArgumentException)(languageId > 0, "Language Id must be grater then zero!")
            Throw New NotImplementedException()
        End Sub

        ''' <summary>
        ''' Occurs when method GetConceptualCategoriesAsync is completed.
        ''' </summary>
        Public Event GetConceptualCategoriesCompleted As IPartnerService.GetConceptualCategoriesCompletedEventHandler Implements IPartnerService.GetConceptualCategoriesCompleted

#End Region

#Region "Methods (Tags)"

        ''' <summary>
        ''' Returns a collection of standard website tags 
        ''' (e.g. 'new arrivals', 'popular', etc.).
        ''' </summary>
        Public Function GetTags(languageId As Integer, 
                                tagType As TagType) As IEnumerable(Of Tag) Implements IPartnerService.GetTags
            ' tagType is not checked, so any TagType value passes, including one converted from an
            ' integer that names no member.
            Contract.Requires(Of ArgumentException)(languageId > 0, "Language Id must be grater then zero!")
            Throw New NotImplementedException()
        End Function

        ''' <summary>
        ''' Returns a collection of tags.
        ''' </summary>
        Public Sub GetTagsAsync(languageId As Integer, 
                                tagType As TagType, 
                                userState As Object) Implements IPartnerService.GetTagsAsync
            ' Same as GetTags: only the language is checked.
            Contract.Requires(Of ArgumentException)(languageId > 0, "Language Id must be grater then zero!")
            Throw New NotImplementedException()
        End Sub

        ''' <summary>
        ''' Occurs when method GetTagsAsync is completed.
        ''' </summary>
        Public Event GetTagsCompleted As IPartnerService.GetTagsCompletedEventHandler Implements IPartnerService.GetTagsCompleted

#End Region

#Region "Method (Galleries)"

        ''' <summary>
        ''' gets the collection of top-level galleries.
        ''' </summary>
        Public Function GetGalleries(languageId As Integer) As IEnumerable(Of Gallery) Implements IPartnerService.GetGalleries
            ' A languageId of 0 or below is rejected. The galleries take no parent id, so this is
            ' the only check.
            Contract.Requires(Of ArgumentException)(languageId > 0, "Language Id must be grater then zero!")
            Throw New NotImplementedException()
        End Function

        ''' <summary>
        ''' gets the collection of top-level galleries.
        ''' </summary>
        Public Sub GetGalleriesAsync(languageId As Integer,
                                     userState As Object) Implements IPartnerService.GetGalleriesAsync
            ' Same single language check as GetGalleries.
            Contract.Requires(Of ArgumentException)(languageId > 0, "Language Id must be grater then zero!")
            Throw New NotImplementedException()
        End Sub

        ''' <summary>
        ''' Occurs when method GetGalleriesAsync is completed.
        ''' </summary>
        Public Event GetGalleriesCompleted As IPartnerService.GetGalleriesCompletedEventHandler Implements IPartnerService.GetGalleriesCompleted

#End Region

#Region "Methods (Color)"

        ''' <summary>
        ''' Returns a collection of colors to be used for searching.
        ''' </summary>
        Public Function GetColors(Optional idColorParent As Integer? = Nothing) As IEnumerable(Of Color) Implements IPartnerService.GetColors
            ' Zero passes this check and only a negative idColorParent is rejected, while the
            ' category parents must be at least 1. The OrElse short-circuits, so Value is never
            ' read when no parent is given. Reading Value on an empty Integer? would throw
            ' InvalidOperationException instead of the intended ArgumentException.
            Contract.Requires(Of ArgumentException)(Not idColorParent.HasValue OrElse
                                                    idColorParent.Value >= 0, "Id Color Parent must be grater then zero!")
            Throw New NotImplementedException()
        End Function

        ''' <summary>
        ''' Returns a collection of colors to be used for searching.
        ''' </summary>
        Public Sub GetColorsAsync(idColorParent As Integer, 
                                  userState As Object) Implements IPartnerService.GetColorsAsync
            ' Same bound as GetColors: 0 is accepted and -1 fails. This parameter is a plain
            ' Integer, so it cannot express "no parent". For that, call the overload that takes
            ' only userState.
            Contract.Requires(Of ArgumentException)(idColorParent >= 0, "Id Color Parent must be grater then zero!")
            Throw New NotImplementedException()
        End Sub

        ''' <summary>
        ''' Returns a collection of colors to be used for searching.
        ''' </summary>
        Public Sub GetColorsAsync(userState As Object) Implements IPartnerService.GetColorsAsync
            ' This overload checks no argument, so every call reaches NotImplementedException.
            Throw New NotImplementedException()
        End Sub

        ''' <summary>
        ''' Occurs when method GetColorsAsync is completed.
        ''' </summary>
        Public Event GetColorsCompleted As IPartnerService.GetColorsCompletedEventHandler Implements IPartnerService.GetColorsCompleted

#End Region

#Region "Method (Country)"

        ''' <summary>
        ''' Lists the countries and the codes used on the website.
        ''' </summary>
        Public Function GetCountries(languageId As Integer) As IEnumerable(Of Country) Implements IPartnerService.GetCountries
            ' A languageId of 0 or below is rejected, as everywhere else in this class.
            Contract.Requires(Of ArgumentException)(languageId > 0, "languageId must be grater then zero!")
            Throw New NotImplementedException()
        End Function

        ''' <summary>
        ''' Lists the countries and the codes used on the website.
        ''' </summary>
        Public Sub GetCountriesAsync(languageId As Integer, 
                                     userState As Object) Implements IPartnerService.GetCountriesAsync
            ' Same single language check as GetCountries.
            Contract.Requires(Of ArgumentException)(languageId > 0, "languageId must be grater then zero!")
            Throw New NotImplementedException()
        End Sub

        ''' <summary>
        ''' Occurs when method GetCountriesAsync is completed.
        ''' </summary>
        Public Event GetCountriesCompleted As IPartnerService.GetCountriesCompletedEventHandler Implements IPartnerService.GetCountriesCompleted

#End Region

#Region "Method (Media)"

        ''' <summary>
        ''' Creates a collection of the media ids that fit the request.
        ''' </summary>
        Public Function GetSearchResults(request As SearchRequest, ByRef numberOfResults As Integer,
                                         Optional columns As SearchResultsColumns = SearchResultsColumns.Base,
                                         Optional useCache As Boolean = False) As IEnumerable(Of Media) Implements IPartnerService.GetSearchResults
            ' Only the request reference is checked, and columns and useCache pass unchecked.
            ' numberOfResults is ByRef, and no check reads its incoming value.
            Contract.Requires(Of ArgumentNullException)(request IsNot Nothing, "request must be not null!")
            Throw New NotImplementedException()
        End Function

        ''' <summary>
        ''' Creates a collection of the media files that fit the request.
        ''' </summary>
        Public Sub GetSearchResultsAsync(request As SearchRequest,
                                         userState As Object,
                                         Optional useCache As Boolean = False) Implements IPartnerService.GetSearchResultsAsync
            ' Only the request reference is checked. useCache is not examined.
            Contract.Requires(Of ArgumentNullException)(request IsNot Nothing, "request must be not null!")
            Throw New NotImplementedException()
        End Sub

        ''' <summary>
        ''' Creates a collection of the media files that fit the request.
        ''' </summary>
        Public Sub GetSearchResultsAsync(request As SearchRequest,
                                         columns As SearchResultsColumns,
                                         userState As Object,
                                         Optional useCache As Boolean = False) Implements IPartnerService.GetSearchResultsAsync
            ' Same as the other overload, and columns passes unchecked as well.
            Contract.Requires(Of ArgumentNullException)(request IsNot Nothing, "request must be not null!")
            Throw New NotImplementedException()
        End Sub

        ''' <summary>
        ''' Occurs when method GetSearchResultsAsync is completed.
        ''' </summary>
        Public Event GetSearchResultsCompleted As IPartnerService.GetSearchResultsCompletedEventHandler Implements IPartnerService.GetSearchResultsCompleted

        ''' <summary>
        ''' func used to get data for a media id.
        ''' </summary>
        Public Function GetMediaData(mediaId As Integer, 
                                     languageId As Integer, 
                                     thumbnailSize As SearchThumbnailSize) As Media Implements IPartnerService.GetMediaData
            ' languageId is checked before mediaId, even though mediaId comes first in the
            ' signature. When both are invalid, the languageId message is reported. thumbnailSize
            ' is not checked.
            Contract.Requires(Of ArgumentException)(languageId > 0, "languageId must be grater then zero!")
            Contract.Requires(Of ArgumentException)(mediaId > 0, "mediaId must be grater then zero!")
            Throw New NotImplementedException()
        End Function

        ''' <summary>
        ''' func used to get data for a media id.
        ''' </summary>
        Public Sub GetMediaDataAsync(mediaId As Integer, 
                                     languageId As Integer, 
                                     thumbnailSize As SearchThumbnailSize, 
                                     userState As Object) Implements IPartnerService.GetMediaDataAsync
            ' Same order as GetMediaData: language first, then mediaId.
            Contract.Requires(Of ArgumentException)(languageId > 0, "languageId must be grater then zero!")
            Contract.Requires(Of ArgumentException)(mediaId > 0, "mediaId must be grater then zero!")
            Throw New NotImplementedException()
        End Sub

        ''' <summary>
        ''' Occurs when method GetMediaDataAsync is completed.
        ''' </summary>
        Public Event GetMediaDataCompleted As IPartnerService.GetMediaDataCompletedEventHandler Implements IPartnerService.GetMediaDataCompleted

        ''' <summary>
        ''' func used to get all galleries containing a media.
        ''' </summary>
        Public Function GetMediaGalleries(mediaId As Integer,
                                          languageId As Integer,
                                          thumbnailSize As SearchThumbnailSize) As IEnumerable(Of Gallery) Implements IPartnerService.GetMediaGalleries
            ' Same checks and order as GetMediaData. thumbnailSize passes unchecked.
            Contract.Requires(Of ArgumentException)(languageId > 0, "languageId must be grater then zero!")
            Contract.Requires(Of ArgumentException)(mediaId > 0, "mediaId must be grater then zero!")
            Throw New NotImplementedException()
        End Function

        ''' <summary>
        ''' func used to get all galleries containing a media.
        ''' </summary>
        Public Sub GetMediaGalleriesAsync(mediaId As Integer, 
                                          languageId As Integer, 
                                          thumbnailSize As SearchThumbnailSize, 
                                          userState As Object) Implements IPartnerService.GetMediaGalleriesAsync
            ' Language is checked first, then mediaId, as in the synchronous call.
            Contract.Requires(Of ArgumentException)(languageId > 0, "languageId must be grater then zero!")
            Contract.Requires(Of ArgumentException)(mediaId > 0, "mediaId must be grater then zero!")
            Throw New NotImplementedException()
        End Sub

        ''' <summary>
        ''' Occurs when method GetMediaGalleriesAsync is completed.
        ''' </summary>
        Public Event GetMediaGalleriesCompleted As IPartnerService.GetMediaGalleriesCompletedEventHandler Implements IPartnerService.GetMediaGalleriesCompleted

        ''' <summary>
        ''' func used to get a Comp image for a media id.
        ''' </summary>
        Public Function GetMediaComp(mediaId As Integer) As Image Implements IPartnerService.GetMediaComp
            ' mediaId must be at least 1. This call takes no language, so no language check
            ' applies.
            Contract.Requires(Of ArgumentException)(mediaId > 0, "mediaId must be grater then zero!")
            Throw New NotImplementedException()
        End Function

        ''' <summary>
        ''' func used to get a Comp image for a media id.
        ''' </summary>
        Public Sub GetMediaCompAsync(mediaId As Integer,
                                     userState As Object) Implements IPartnerService.GetMediaCompAsync
            ' Same single check as GetMediaComp.
            Contract.Requires(Of ArgumentException)(mediaId > 0, "mediaId must be grater then zero!")
            Throw New NotImplementedException()
        End Sub

        ''' <summary>
        ''' Occurs when method GetMediaCompAsync is completed.
        ''' </summary>
        Public Event GetMediaCompCompleted As IPartnerService.GetMediaCompCompletedEventHandler Implements IPartnerService.GetMediaCompCompleted

        ''' <summary>
        ''' gets Thumb image from a media thumb url.
        ''' </summary>
        Public Function GetMediaCompFromMediaUrl(url As String) As Byte() Implements IPartnerService.GetMediaCompFromMediaUrl
            ' IsNullOrEmpty rejects both null and the empty string, and both raise
            ' ArgumentNullException. The form of the URL is not checked, so any non-empty text
            ' passes.
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(url), "Url must be not null")
            Throw New NotImplementedException()
        End Function

        ''' <summary>
        ''' gets Thumb image from a media thumb url.
        ''' </summary>
        Public Sub GetMediaCompFromMediaUrlAsync(url As String,
                                                 userState As Object) Implements IPartnerService.GetMediaCompFromMediaUrlAsync
            ' Same rule as the synchronous call: empty and null both fail and any other text
            ' passes.
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(url), "Url must be not null")
            Throw New NotImplementedException()
        End Sub

        ''' <summary>
        ''' Occurs when method GetMediaCompFromMediaUrlAsync is completed.
        ''' </summary>
        Public Event GetMediaCompFromMediaUrlCompleted As IPartnerService.GetMediaCompFromMediaUrlCompletedEventHandler Implements IPartnerService.GetMediaCompFromMediaUrlCompleted

#End Region

#Region "Methods (Login, Logout and User Data)"

        ''' <summary>
        ''' Logs the user in and may create an API session for later use...
        ''' </summary>
        Public Function LoginUser(username As String,
                                  password As String) As String Implements IPartnerService.LoginUser
            ' Empty strings are rejected as well as null, and both raise ArgumentNullException.
            ' Whitespace-only text passes because IsNullOrEmpty does not trim. The username is
            ' checked first, so with both missing the username message is reported.
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(username), "Username must be not null!")
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(password), "Password must be not null!")
            Throw New NotImplementedException()
        End Function

        ''' <summary>
        ''' Logs the user in and may create an API session for later use...
        ''' </summary>
        Public Sub LoginUserAsync(username As String,
                                  password As String,
                                  userState As Object) Implements IPartnerService.LoginUserAsync
            ' Same checks and order as LoginUser.
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(username), "Username must be not null!")
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(password), "Password must be not null!")
            Throw New NotImplementedException()
        End Sub

        ''' <summary>
        ''' Occurs when method LoginUserAsync is completed.
        ''' </summary>
        Public Event LoginUserCompleted As IPartnerService.LoginUserCompletedEventHandler Implements IPartnerService.LoginUserCompleted

        ''' <summary>
        ''' Logs the user out.
        ''' </summary>
        Public Function LogoutUser(sessionId As String) As Boolean Implements IPartnerService.LogoutUser
            ' An empty sessionId fails the same way as a null one. Every session-based member
            ' below applies this same check.
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(sessionId), "SessionId must be not null.")
            Throw New NotImplementedException()
        End Function

        ''' <summary>
        ''' Logs the user out.
        ''' </summary>
        Public Sub LogoutUserAsync(sessionId As String,
                                   userState As Object) Implements IPartnerService.LogoutUserAsync
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(sessionId), "SessionId must be not null.")
            Throw New NotImplementedException()
        End Sub

        ''' <summary>
        ''' Occurs when method LogoutUserAsync is completed.
        ''' </summary>
        Public Event LogoutUserCompleted As IPartnerService.LogoutUserCompletedEventHandler Implements IPartnerService.LogoutUserCompleted

        ''' <summary>
        ''' Returns data about the user.
        ''' </summary>
        Public Function GetUserData(sessionId As String) As UserData Implements IPartnerService.GetUserData
            ' Only the session is checked.
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(sessionId), "SessionId must be not null.")
            Throw New NotImplementedException()
        End Function

        ''' <summary>
        ''' Returns data about the user.
        ''' </summary>
        Public Sub GetUserDataAsync(sessionId As String,
                                    userState As Object) Implements IPartnerService.GetUserDataAsync
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(sessionId), "SessionId must be not null.")
            Throw New NotImplementedException()
        End Sub

        ''' <summary>
        ''' Occurs when method GetUserDataAsync is completed.
        ''' </summary>
        Public Event GetUserDataCompleted As IPartnerService.GetUserDataCompletedEventHandler Implements IPartnerService.GetUserDataCompleted

        ''' <summary>
        ''' Returns basic statistics about the user, such as number of views per type.
        ''' </summary>
        Public Function GetUserStats(sessionId As String) As UserStats Implements IPartnerService.GetUserStats
            ' Only the session is checked.
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(sessionId), "SessionId must be not null.")
            Throw New NotImplementedException()
        End Function

        ''' <summary>
        ''' Returns basic statistics about the user, such as number of views per type.
        ''' </summary>
        Public Sub GetUserStatsAsync(sessionId As String,
                                     userState As Object) Implements IPartnerService.GetUserStatsAsync
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(sessionId), "SessionId must be not null.")
            Throw New NotImplementedException()
        End Sub

        ''' <summary>
        ''' Occurs when method GetUserStatsAsync is completed.
        ''' </summary>
        Public Event GetUserStatsCompleted As IPartnerService.GetUserStatsCompletedEventHandler Implements IPartnerService.GetUserStatsCompleted

#End Region

#Region "Methods (User Galleries)"

        ''' <summary>
        ''' Returns a list of galleries for the user.
        ''' </summary>
        Public Function GetUserGalleries(sessionId As String) As IEnumerable(Of Gallery) Implements IPartnerService.GetUserGalleries
            ' Only the session is checked.
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(sessionId), "SessionId must be not null.")
            Throw New NotImplementedException()
        End Function

        ''' <summary>
        ''' Returns a list of galleries for the user.
        ''' </summary>
        Public Sub GetUserGalleriesAsync(sessionId As String,
                                         userState As Object) Implements IPartnerService.GetUserGalleriesAsync
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(sessionId), "SessionId must be not null.")
            Throw New NotImplementedException()
        End Sub

        ''' <summary>
        ''' Occurs when method GetUserGalleriesAsync is completed.
        ''' </summary>
        Public Event GetUserGalleriesCompleted As IPartnerService.GetUserGalleriesCompletedEventHandler Implements IPartnerService.GetUserGalleriesCompleted

        ''' <summary>
        ''' Returns a list of media for a certain user gallery.
        ''' </summary>
        Public Function GetUserGalleryMedias(sessionId As String,
                                             galleryId As String,
                                             ByRef numberOfResults As Integer,
                                             Optional pageNumber As Integer = 1,
                                             Optional mediaPerPage As Integer = 32,
                                             Optional thumbnailSize As SearchThumbnailSize = SearchThumbnailSize.Size110,
                                             Optional detailLevel As SearchDetailLevel = SearchDetailLevel.Base) As IEnumerable(Of Media) Implements IPartnerService.GetUserGalleryMedias
            ' sessionId is the only string checked. galleryId may be null or empty and still
            ' passes, while DeleteUserGallery rejects an empty galleryId.
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(sessionId), "SessionId must be not null.")
            ' Pages are counted from 1, matching the default, so a pageNumber of 0 fails. Neither
            ' thumbnailSize nor detailLevel is checked. numberOfResults is ByRef and no check
            ' reads its incoming value.
            Contract.Requires(Of ArgumentException)(pageNumber > 0, "PageNumber must be grater then 0")
            ' mediaPerPage must lie in 1 to 64 inclusive. 1 and 64 pass, 0 and 65 fail, and the
            ' default of 32 sits inside the range. And does not short-circuit, so both comparisons
            ' are always evaluated. With two integer comparisons the result is the same as with
            ' AndAlso.
            Contract.Requires(Of ArgumentException)(mediaPerPage > 0 And mediaPerPage <= 64, "MediaPerPAge must be between 1 and 64")
            Throw New NotImplementedException()
        End Function

        ''' <summary>
        ''' Returns a list of media for a certain user gallery.
        ''' </summary>
        Public Sub GetUserGalleryMediasAsync(sessionId As String,
                                             galleryId As String,
                                             userState As Object,
                                             Optional pageNumber As Integer = 1,
                                             Optional mediaPerPage As Integer = 32,
                                             Optional thumbnailSize As SearchThumbnailSize = SearchThumbnailSize.Size110,
                                             Optional detailLevel As SearchDetailLevel = SearchDetailLevel.Base) Implements IPartnerService.GetUserGalleryMediasAsync
            ' As in the synchronous overload, galleryId passes unchecked and only sessionId must
            ' be non-empty.
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(sessionId), "SessionId must be not null.")
            ' Pages start at 1 here too, so 0 fails.
            Contract.Requires(Of ArgumentException)(pageNumber > 0, "PageNumber must be grater then 0")
            ' Same 1 to 64 inclusive range as the synchronous overload, with the default of 32
            ' inside it.
            Contract.Requires(Of ArgumentException)(mediaPerPage > 0 And mediaPerPage <= 64, "MediaPerPAge must be between 1 and 64")
            Throw New NotImplementedException()
        End Sub

        ''' <summary>
        ''' Occurs when method GetUserGalleryMediasAsync is completed.
        ''' </summary>
        Public Event GetUserGalleryMediasCompleted As IPartnerService.GetUserGalleryMediasCompletedEventHandler Implements IPartnerService.GetUserGalleryMediasCompleted

        ''' <summary>
        ''' Creates a user gallery.
        ''' </summary>
        Public Function CreateUserGallery(sessionId As String,
                                          galleryName As String) As String Implements IPartnerService.CreateUserGallery
            ' An empty galleryName is rejected along with null. A whitespace-only name passes,
            ' since IsNullOrEmpty does not trim. The session is checked first.
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(sessionId), "SessionId must be not null.")
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(galleryName), "GalleryName must be not null.")
            Throw New NotImplementedException()
        End Function

        ''' <summary>
        ''' Creates a user gallery.
        ''' </summary>
        Public Sub CreateUserGalleryAsync(sessionId As String,
                                          galleryName As String,
                                          userState As Object) Implements IPartnerService.CreateUserGalleryAsync
            ' Same checks and order as CreateUserGallery.
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(sessionId), "SessionId must be not null.")
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(galleryName), "GalleryName must be not null")
            Throw New NotImplementedException()
        End Sub

        ''' <summary>
        ''' Occurs when method CreateUserGalleryAsync is completed.
        ''' </summary>
        Public Event CreateUserGalleryCompleted As IPartnerService.CreateUserGalleryCompletedEventHandler Implements IPartnerService.CreateUserGalleryCompleted

        ''' <summary>
        ''' Removes a user gallery.
        ''' </summary>
        Public Function DeleteUserGallery(sessionId As String,
                                          galleryId As String) As Boolean Implements IPartnerService.DeleteUserGallery
            ' Here galleryId must be non-empty, while the media-level gallery calls accept any
            ' galleryId. The session is checked first.
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(sessionId), "SessionId must be not null.")
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(galleryId), "GalleryId must be not null")
            Throw New NotImplementedException()
        End Function

        ''' <summary>
        ''' Removes a user gallery.
        ''' </summary>
        Public Sub DeleteUserGalleryAsync(sessionId As String,
                                          galleryId As String,
                                          userState As Object) Implements IPartnerService.DeleteUserGalleryAsync
            ' Same two checks and order as DeleteUserGallery.
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(sessionId), "SessionId must be not null.")
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(galleryId), "GalleryId must be not null")
            Throw New NotImplementedException()
        End Sub

        ''' <summary>
        ''' Occurs when method DeleteUserGalleryAsync is completed.
        ''' </summary>
        Public Event DeleteUserGalleryCompleted As IPartnerService.DeleteUserGalleryCompletedEventHandler Implements IPartnerService.DeleteUserGalleryCompleted

        ''' <summary>
        ''' Adds a media to a user gallery.
        ''' </summary>
        Public Function AddToUserGallery(sessionId As String, mediaId As Integer, galleryId As String) As Boolean Implements IPartnerService.AddToUserGallery
            ' Only sessionId is checked. mediaId may be zero or negative and galleryId may be null
            ' or empty, while DeleteUserGallery rejects an empty galleryId.
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(sessionId), "SessionId must be not null.")
            Throw New NotImplementedException()
        End Function

        ''' <summary>
        ''' Adds a media to a user gallery.
        ''' </summary>
        Public Sub AddToUserGalleryAsync(sessionId As String, mediaId As Integer, galleryId As String, userState As Object) Implements IPartnerService.AddToUserGalleryAsync
            ' Same rule as AddToUserGallery: mediaId and galleryId pass unchecked.
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(sessionId), "SessionId must be not null.")
            Throw New NotImplementedException()
        End Sub

        ''' <summary>
        ''' Occurs when method AddToUserGalleryAsync is completed.
        ''' </summary>
        Public Event AddToUserGalleryCompleted As IPartnerService.AddToUserGalleryCompletedEventHandler Implements IPartnerService.AddToUserGalleryCompleted

        ''' <summary>
        ''' Remove a media from a user gallery.
        ''' </summary>
        Public Function RemoveFromUserGallery(sessionId As String, mediaId As Integer, galleryId As String) As Boolean Implements IPartnerService.RemoveFromUserGallery
            ' Only sessionId is checked. mediaId and galleryId pass unchecked, as in
            ' AddToUserGallery.
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(sessionId), "SessionId must be not null.")
            Throw New NotImplementedException()
        End Function

        ''' <summary>
        ''' Remove a media from a user gallery.
        ''' </summary>
        Public Sub RemoveFromUserGalleryAsync(sessionId As String, mediaId As Integer, galleryId As String, userState As Object) Implements IPartnerService.RemoveFromUserGalleryAsync
            ' Same single session check as the synchronous call.
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(sessionId), "SessionId must be not null.")
            Throw New NotImplementedException()
        End Sub

        ''' <summary>
        ''' Occurs when method RemoveFromUserGalleryAsync is completed.
        ''' </summary>
        Public Event RemoveFromUserGalleryCompleted As IPartnerService.RemoveFromUserGalleryCompletedEventHandler Implements IPartnerService.RemoveFromUserGalleryCompleted

#End Region

#Region "Method (Advanced Stats)"

        ''' <summary>
        ''' Gets the different types of advanced statistics a user has access to.
        ''' </summary>
        Public Function GetUserAdvancedStats(sessionId As String, 
                                             type As UserStatsType, 
                                             range As UserStatsTimeRange, 
                                             period As UserStatsDatePeriod) As UserAdvancedStats Implements IPartnerService.GetUserAdvancedStats
            ' This overload takes a period instead of dates, so there is no ordering check. type,
            ' range and period all pass unchecked.
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(sessionId), "SessionId must be not null.")
            Throw New NotImplementedException()
        End Function

        ''' <summary>
        ''' Gets the different types of advanced statistics a user has access to.
        ''' </summary>
        Public Function GetUserAdvancedStats(sessionId As String, 
                                             type As UserStatsType, 
                                             range As UserStatsTimeRange, 
                                             startDate As Date, 
                                             endDate As Date) As UserAdvancedStats Implements IPartnerService.GetUserAdvancedStats
            ' sessionId is checked before the dates, so a call with both an empty session and
            ' reversed dates reports the session message.
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(sessionId), "SessionId must be not null.")
            ' Date.Compare returns zero for equal values, so a start equal to the end passes and
            ' gives a single-instant range. Only a start later than the end fails, for example a
            ' start one day after the end. The comparison uses ticks and ignores Kind, so a local
            ' and a UTC value with the same ticks count as equal.
            Contract.Requires(Of ArgumentException)(Date.Compare(startDate, endDate) <= 0, "StartDate must be less than End Date.")
            Throw New NotImplementedException()
        End Function

        ''' <summary>
        ''' Gets the different types of advanced statistics a user has access to.
        ''' </summary>
        Public Sub GetUserAdvancedStatsAsync(sessionId As String, 
                                             type As UserStatsType, 
                                             range As UserStatsTimeRange, 
                                             period As UserStatsDatePeriod, 
                                             userState As Object) Implements IPartnerService.GetUserAdvancedStatsAsync
            ' As in the synchronous period overload, only sessionId is checked.
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(sessionId), "SessionId must be not null.")
            Throw New NotImplementedException()
        End Sub

        ''' <summary>
        ''' Gets the different types of advanced statistics a user has access to.
        ''' </summary>
        Public Sub GetUserAdvancedStatsAsync(sessionId As String, 
                                             type As UserStatsType, 
                                             range As UserStatsTimeRange, 
                                             startDate As Date, 
                                             endDate As Date, 
                                             userState As Object) Implements IPartnerService.GetUserAdvancedStatsAsync
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(sessionId), "SessionId must be not null.")
            ' Same rule as the synchronous overload: equal start and end pass, and only a start
            ' after the end fails.
            Contract.Requires(Of ArgumentException)(Date.Compare(startDate, endDate) <= 0, "StartDate must be less than End Date.")
            Throw New NotImplementedException()
        End Sub

        ''' <summary>
        ''' Occurs when method GetUserAdvancedStatsAsync is completed.
        ''' </summary>
        Public Event GetUserAdvancedStatsCompleted As IPartnerService.GetUserAdvancedStatsCompletedEventHandler Implements IPartnerService.GetUserAdvancedStatsCompleted

#End Region

#Region "Method (Priority)"

        ''' <summary>
        ''' Move up the priority of a media in a gallery.
        ''' </summary>
        Public Function MoveUpMediaInUserGallery(sessionId As String, mediaId As Integer, galleryId As String) As Boolean Implements IPartnerService.MoveUpMediaInUserGallery
            ' Same rule as the gallery edits above: only sessionId is checked, and mediaId and
            ' galleryId pass unchecked.
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(sessionId), "SessionId must be not null.")
            Throw New NotImplementedException()
        End Function

        ''' <summary>
        ''' Move up the priority of a media in a gallery.
        ''' </summary>
        Public Sub MoveUpMediaInUserGalleryAsync(sessionId As String, mediaId As Integer, galleryId As String,
                                                 userState As Object) Implements IPartnerService.MoveUpMediaInUserGalleryAsync
            ' Same single session check as the synchronous call.
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(sessionId), "SessionId must be not null.")
            Throw New NotImplementedException()
        End Sub

        ''' <summary>
        ''' Occurs when method MoveUpMediaInUserGalleryAsync is completed.
        ''' </summary>
        Public Event MoveUpMediaInUserGalleryCompleted As IPartnerService.MoveUpMediaInUserGalleryCompletedEventHandler Implements IPartnerService.MoveUpMediaInUserGalleryCompleted

        ''' <summary>
        ''' Move down the priority of a media in a gallery.
        ''' </summary>
        Public Function MoveDownMediaInUserGallery(sessionId As String, mediaId As Integer, galleryId As String) As Boolean Implements IPartnerService.MoveDownMediaInUserGallery
            ' Only sessionId is checked, as for moving up.
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(sessionId), "SessionId must be not null.")
            Throw New NotImplementedException()
        End Function

        ''' <summary>
        ''' Move down the priority of a media in a gallery.
        ''' </summary>
        Public Sub MoveDownMediaInUserGalleryAsync(sessionId As String, mediaId As Integer, galleryId As String,
                                                   userState As Object) Implements IPartnerService.MoveDownMediaInUserGalleryAsync
            ' Same single session check.
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(sessionId), "SessionId must be not null.")
            Throw New NotImplementedException()
        End Sub

        ''' <summary>
        ''' Occurs when method MoveDownMediaInUserGalleryAsync is completed.
        ''' </summary>
        Public Event MoveDownMediaInUserGalleryCompleted As IPartnerService.MoveDownMediaInUserGalleryCompletedEventHandler Implements IPartnerService.MoveDownMediaInUserGalleryCompleted

        ''' <summary>
        ''' Move to the top the priority of a media in a gallery.
        ''' </summary>
        Public Function MoveMediaToTopInUserGallery(sessionId As String, mediaId As Integer, galleryId As String) As Boolean Implements IPartnerService.MoveMediaToTopInUserGallery
            ' Only sessionId is checked, as for the other priority moves.
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(sessionId), "SessionId must be not null.")
            Throw New NotImplementedException()
        End Function

        ''' <summary>
        ''' Move to the top the priority of a media in a gallery.
        ''' </summary>
        Public Sub MoveMediaToTopInUserGalleryAsync(sessionId As String, mediaId As Integer, galleryId As String,
                                                    userState As Object) Implements IPartnerService.MoveMediaToTopInUserGalleryAsync
            ' Same single session check.
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(sessionId), "SessionId must be not null.")
            Throw New NotImplementedException()
        End Sub

        ''' <summary>
        ''' Occurs when method MoveMediaToTopInUserGalleryAsync is completed.
        ''' </summary>
        Public Event MoveMediaToTopInUserGalleryCompleted As IPartnerService.MoveMediaToTopInUserGalleryCompletedEventHandler Implements IPartnerService.MoveMediaToTopInUserGalleryCompleted

#End Region

#Region "IBaseService Implementation"

        ''' <summary>
        ''' Func to test the connection.
        ''' </summary>
        Public Function Test() As Boolean Implements IBaseService.Test
            ' Test takes no argument and has no precondition, so every call reaches the exception.
            Throw New NotImplementedException()
        End Function

        ''' <summary>
        ''' Func to test the connection.
        ''' </summary>
        Public Sub TestAsync(userState As Object) Implements IBaseService.TestAsync
            ' No precondition. userState is not checked and may be Nothing.
            Throw New NotImplementedException()
        End Sub

        ''' <summary>
        ''' Occurs when method TestAsync is completed.
        ''' </summary>
        Public Event TestCompleted As IBaseService.TestCompletedEventHandler Implements IBaseService.TestCompleted

        ''' <summary>
        ''' Get all the data in one object.
        ''' </summary>
        Public Sub GetDataAsync(userState As Object) Implements IBaseService.GetDataAsync
            ' No precondition. userState is not checked and may be Nothing.
            Throw New NotImplementedException()
        End Sub

        ''' <summary>
        ''' Get all the data in one object.
        ''' </summary>
        Public Function GetData() As TelrolinData Implements IBaseService.GetData
            ' No precondition, so every call reaches the exception.
            Throw New NotImplementedException()
        End Function

        ''' <summary>
        ''' Occurs when method GetDataAsync is completed.
        ''' </summary>
        Public Event GetDataCompleted As IBaseService.GetDataCompletedEventHandler Implements IBaseService.GetDataCompleted

#End Region

    End Class

End Namespace
