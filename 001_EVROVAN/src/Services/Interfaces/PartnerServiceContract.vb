Imports EVROVAN.Entities
Imports System.Diagnostics.Contracts

Namespace Services.Interfaces
    ''' <summary>
    ''' Each member holds only argument preconditions and then throws NotImplementedException, so no
    ''' request is ever started from this class. The class is MustInherit, so it cannot be created
    ''' on its own.
    ''' </summary>
    <ContractClassFor(GetType(IPartnerService))>
    Public MustInherit Class PartnerServiceContract
        Implements IPartnerService

#Region "Categories/Tags/Galleries/Colors/Countries"

#Region "GetRepresentativeCategoriesAsync()"
        ''' <summary>
        ''' Asynchronously Get the list of Representative Categories for the provided Language Id
        ''' </summary>
        ''' <param name="languageId">The Id of the language for example 1 for italian</param>
        ''' <param name="idCategoryParent">The Id of the Category's parent</param>
        ''' <param name="userState">An optional user-defined object to pass to the method being invoked asynchronously</param>
        ''' <remarks></remarks>
        Public Sub GetRepresentativeCategoriesAsync(ByVal languageId As Integer, _
                                             ByVal idCategoryParent As Integer, _
                                             ByVal userState As Object) Implements IPartnerService.GetRepresentativeCategoriesAsync
            ' Zero is rejected for both arguments, so root categories come from the overload
            ' without idCategoryParent. When both arguments are invalid, the languageId message is
            ' the one reported.
            Contract.Requires(Of ArgumentException)(languageId > 0, "Language Id must be grater then zero!")
            Contract.Requires(Of ArgumentException)(idCategoryParent > 0, "Id Category Parent must be grater then zero!")

            ' This line is reached only when every precondition above holds. A caller therefore
            ' gets ArgumentException for bad input and NotImplementedException otherwise.
            Throw New NotImplementedException
        End Sub

        ''' <summary>
        ''' Asynchronously Get the list of Representative Categories Root for the provided Language Id
        ''' </summary>
        ''' <param name="languageId">The Id of the language for example 1 for italian</param>
        ''' <param name="userState">An optional user-defined object to pass to the method being invoked asynchronously</param>
        ''' <remarks></remarks>
        Public Sub GetRepresentativeCategoriesAsync(ByVal languageId As Integer, _
                                                    ByVal userState As Object) Implements IPartnerService.GetRepresentativeCategoriesAsync
            Contract.Requires(Of ArgumentException)(languageId > 0, "Language Id must be grater then zero!")

            Throw New NotImplementedException
        End Sub

        ''' <summary>
        ''' Both overloads above report through this single event.
        ''' </summary>
        Public Event GetRepresentativeCategoriesCompleted(sender As Object, e As GetRepresentativeCategoriesCompletedEventArgs) Implements IPartnerService.GetRepresentativeCategoriesCompleted
#End Region

#Region "GetConceptualCategoriesAsync()"
        ''' <summary>
        ''' Asynchronously Get the list of Conceptual Categories for the provided Language Id
        ''' </summary>
        ''' <param name="languageId">The Id of the language for example 1 for italian</param>
        ''' <param name="idCategoryParent">The Id of the Category's parent</param>
        ''' <param name="userState">An optional user-defined object to pass to the method being invoked asynchronously</param>
        ''' <remarks></remarks>
        Public Sub GetConceptualCategoriesAsync(ByVal languageId As Integer, _
                                                ByVal idCategoryParent As Integer, _
                                                ByVal userState As Object) Implements IPartnerService.GetConceptualCategoriesAsync
            ' These are the same rules as the representative category overload: both Ids must be 1
            ' or more, and languageId is checked first.
            Contract.Requires(Of ArgumentException)(languageId > 0, "Language Id must be grater then zero!")
            Contract.Requires(Of ArgumentException)(idCategoryParent > 0, "Id Category Parent must be grater then zero!")

            Throw New NotImplementedException
        End Sub

        ''' <summary>
        ''' Asynchronously Get the list of Conceptual Categories Root for the provided Language Id
        ''' </summary>
        ''' <param name="languageId">The Id of the language for example 1 for italian</param>
        ''' <param name="userState">An optional user-defined object to pass to the method being invoked asynchronously</param>
        ''' <remarks></remarks>
        Public Sub GetConceptualCategoriesAsync(ByVal languageId As Integer, _
                                                ByVal userState As Object) Implements IPartnerService.GetConceptualCategoriesAsync
            ' languageId must be 1 or more, so 0 throws ArgumentException.
            Contract.Requires(Of ArgumentException)(languageId > 0, "Language Id must be grater then zero!")

            Throw New NotImplementedException
        End Sub

        Public Event GetConceptualCategoriesCompleted(sender As Object, e As GetConceptualCategoriesCompletedEventArgs) Implements IPartnerService.GetConceptualCategoriesCompleted
#End Region

#Region "GetTagsAsync()"
        ''' <summary>
        ''' Asynchronously Get the list of Tags for the provided Language Id
        ''' </summary>
        ''' <param name="languageId">The Id of the language for example 1 for italian</param>
        ''' <param name="tagType">It's the type of the Tags to obtain, see the ENUM</param>
        ''' <param name="userState">An optional user-defined object to pass to the method being invoked asynchronously</param>
        ''' <remarks></remarks>
        Public Sub GetTagsAsync(ByVal languageId As Integer, _
                                ByVal tagType As TagType, _
                                ByVal userState As Object) Implements IPartnerService.GetTagsAsync
            ' tagType is not checked, so an Integer cast to TagType outside its named members also
            ' passes.
            Contract.Requires(Of ArgumentException)(languageId > 0, "Language Id must be grater then zero!")

            Throw New NotImplementedException
        End Sub

        Public Event GetTagsCompleted(sender As Object, e As GetTagsCompletedEventArgs) Implements IPartnerService.GetTagsCompleted
#End Region

#Region "GetGalleriesAsync()"
        ''' <summary>
        ''' Asynchronously Get the list of Galleries for the provided Language Id
        ''' </summary>
        ''' <param name="languageId">The Id of the language for example 1 for italian</param>
        ''' <param name="userState">An optional user-defined object to pass to the method being invoked asynchronously</param>
        ''' <remarks>This Wcf will try to return a sigle XML files</remarks>
        Public Sub GetGalleriesAsync(ByVal languageId As Integer, _
                                   ByVal userState As Object) Implements IPartnerService.GetGalleriesAsync
            ' languageId must be 1 or more, so 0 throws ArgumentException.
            Contract.Requires(Of ArgumentException)(languageId > 0, "Language Id must be grater then zero!")

            Throw New NotImplementedException
        End Sub

        Public Event GetGalleriesCompleted(sender As Object, e As GetGalleriesCompletedEventArgs) Implements IPartnerService.GetGalleriesCompleted
#End Region

#Region "GetColorsAsync()"
        ''' <summary>
        ''' Asynchronously Get the list of Colors for the provided Color Parent Id
        ''' </summary>
        ''' <param name="idColorParent">The Id of a Color parent or zero to obtain the list of root colors</param>
        ''' <param name="userState">An optional user-defined object to pass to the method being invoked asynchronously</param>
        ''' <remarks></remarks>
        Public Sub GetColorsAsync(ByVal idColorParent As Integer, _
                                  ByVal userState As Object) Implements IPartnerService.GetColorsAsync
            ' Zero passes here, unlike the other Id checks, and it is the value the parameter note
            ' gives for root colours. Only negative values throw.
            Contract.Requires(Of ArgumentException)(idColorParent >= 0, "Id Color Parent must be grater then zero!")

            Throw New NotImplementedException
        End Sub

        ''' <summary>
        ''' Asynchronously Get the list of Root Colors
        ''' </summary>
        ''' <param name="userState">An optional user-defined object to pass to the method being invoked asynchronously</param>
        ''' <remarks></remarks>
        Public Sub GetColorsAsync(ByVal userState As Object) Implements IPartnerService.GetColorsAsync

            ' There is no Id to check here, so this overload has no precondition. It is the
            ' root-colour request.
            Throw New NotImplementedException
        End Sub

        ''' <summary>
        ''' Both overloads above report through this single event.
        ''' </summary>
        Public Event GetColorsCompleted(sender As Object, e As GetColorsCompletedEventArgs) Implements IPartnerService.GetColorsCompleted
#End Region

#Region "GetCountriesAsync()"
        ''' <summary>
        ''' Gets a list of countries for the specified language
        ''' </summary>
        ''' <param name="languageId">The identifier of the language for which return the description for each country</param>
        ''' <param name="userState">An optional user-defined object to pass to the method being invoked asynchronously</param>
        ''' <remarks></remarks>
        Public Sub GetCountriesAsync(ByVal languageId As Integer, ByVal userState As Object) Implements IPartnerService.GetCountriesAsync
            ' languageId must be 1 or more, so 0 throws ArgumentException.
            Contract.Requires(Of ArgumentException)(languageId > 0, "languageId must be grater then zero!")

            Throw New NotImplementedException
        End Sub

        Public Event GetCountriesCompleted(sender As Object, e As GetCountriesCompletedEventArgs) Implements IPartnerService.GetCountriesCompleted
#End Region

#End Region

#Region "Search"
        ''' <summary>
        ''' Asynchronously Get the columns of the search results; for use them in cropped search engine
        ''' </summary>
        ''' <param name="request">The search request that contains the parameters</param>
        ''' <param name="userState">An optional user-defined object to pass to the method being invoked asynchronously</param>
        ''' <param name="useCache">Specify if use the cache of EVROVAN or call always the WebApi</param>
        ''' <remarks>This WebApi will try to return a sigle XML files</remarks>
        Public Sub GetSearchResultsAsync(ByVal request As SearchRequest, _
                                         ByVal userState As Object, _
                                         Optional ByVal useCache As Boolean = False) Implements IPartnerService.GetSearchResultsAsync
            ' Only request is checked here. useCache defaults to False when the caller leaves it
            ' out.
            Contract.Requires(Of ArgumentNullException)(request IsNot Nothing, "request must be not null!")

            Throw New NotImplementedException
        End Sub

        ''' <summary>
        ''' Asynchronously Get the columns of the search results; for use them in cropped search engine
        ''' </summary>
        ''' <param name="request">The search request that contains the parameters</param>
        ''' <param name="columns">The Search Results' columns to get</param>
        ''' <param name="userState">An optional user-defined object to pass to the method being invoked asynchronously</param>
        ''' <param name="useCache">Specify if use the cache of EVROVAN or call always the WebApi</param>
        ''' <remarks>This WebApi will try to return a sigle XML files</remarks>
        Public Sub GetSearchResultsAsync(ByVal request As SearchRequest, _
                                         ByVal columns As SearchResultsColumns, _
                                         ByVal userState As Object, _
                                         Optional ByVal useCache As Boolean = False) Implements IPartnerService.GetSearchResultsAsync
            ' columns is not checked, so any SearchResultsColumns value passes. request must still
            ' be non-null.
            Contract.Requires(Of ArgumentNullException)(request IsNot Nothing, "request must be not null!")

            Throw New NotImplementedException
        End Sub

        ''' <summary>
        ''' Both search overloads report through this single event.
        ''' </summary>
        Public Event GetSearchResultsCompleted(sender As Object, e As GetSearchResultsCompletedEventArgs) Implements IPartnerService.GetSearchResultsCompleted

#End Region

#Region "Media"
        ''' <summary>
        ''' Asynchronously Get data for the media (thumbnail + metadata information) to show in media page
        ''' </summary>
        ''' <param name="mediaId">Unique identifier of a media within the system</param>
        ''' <param name="languageId">The Id of the language for example 1 for italian</param>
        ''' <param name="thumbnailSize">The size of the thumbnail to load</param>
        ''' <param name="userState">An optional user-defined object to pass to the method being invoked asynchronously</param>
        ''' <remarks></remarks>
        Public Sub GetMediaDataAsync(ByVal mediaId As Integer, _
                                     ByVal languageId As Integer, _
                                     ByVal thumbnailSize As SearchThumbnailSize, _
                                     ByVal userState As Object) Implements IPartnerService.GetMediaDataAsync
            ' languageId is checked before mediaId, so when both are zero the error names
            ' languageId. thumbnailSize is not checked, so any SearchThumbnailSize value passes,
            ' defined or not.
            Contract.Requires(Of ArgumentException)(languageId > 0, "languageId must be grater then zero!")
            Contract.Requires(Of ArgumentException)(mediaId > 0, "mediaId must be grater then zero!")

            Throw New NotImplementedException
        End Sub

        Public Event GetMediaDataCompleted(sender As Object, e As GetMediaDataCompletedEventArgs) Implements IPartnerService.GetMediaDataCompleted

        ''' <summary>
        ''' Asynchronously Get data concerning the Media Galleries to which the media belongs
        ''' </summary>
        ''' <param name="mediaId">Unique identifier of a media within the system</param>
        ''' <param name="languageId">The Id of the language for example 1 for italian</param>
        ''' <param name="thumbnailSize">The dimension of the thumbnails to return</param>
        ''' <param name="userState">An optional user-defined object to pass to the method being invoked asynchronously</param>
        ''' <remarks></remarks>
        Public Sub GetMediaGalleriesAsync(ByVal mediaId As Integer, _
                                          ByVal languageId As Integer, _
                                          ByVal thumbnailSize As SearchThumbnailSize, _
                                          ByVal userState As Object) Implements IPartnerService.GetMediaGalleriesAsync
            ' The order matches GetMediaDataAsync, so languageId is reported before mediaId.
            Contract.Requires(Of ArgumentException)(languageId > 0, "languageId must be grater then zero!")
            Contract.Requires(Of ArgumentException)(mediaId > 0, "mediaId must be grater then zero!")

            Throw New NotImplementedException
        End Sub

        Public Event GetMediaGalleriesCompleted(sender As Object, e As GetMediaGalleriesCompletedEventArgs) Implements IPartnerService.GetMediaGalleriesCompleted

        ''' <summary>
        ''' Asynchronously Get the Microsoft Publisher composition of a give media
        ''' </summary>
        ''' <param name="mediaId">Unique identifier of a media within the system</param>
        ''' <param name="userState">An optional user-defined object to pass to the method being invoked asynchronously</param>
        ''' <remarks></remarks>
        Public Sub GetMediaCompAsync(ByVal mediaId As Integer, _
                                     ByVal userState As Object) Implements IPartnerService.GetMediaCompAsync
            ' mediaId must be 1 or more, so 0 throws ArgumentException.
            Contract.Requires(Of ArgumentException)(mediaId > 0, "mediaId must be grater then zero!")

            Throw New NotImplementedException
        End Sub

        Public Event GetMediaCompCompleted(sender As Object, e As GetMediaCompCompletedEventArgs) Implements IPartnerService.GetMediaCompCompleted

        ''' <summary>
        ''' Asynchronously Get the Microsoft Publisher composition of a give media, by specify the media URL
        ''' </summary>
        ''' <param name="url">The complete url of media</param>
        ''' <param name="userState">An optional user-defined object to pass to the method being invoked asynchronously</param>
        ''' <remarks></remarks>
        Public Sub GetMediaCompFromMediaUrlAsync(ByVal url As String, _
                                                 ByVal userState As Object) Implements IPartnerService.GetMediaCompFromMediaUrlAsync
            ' String.IsNullOrEmpty treats an empty string like Nothing, so an empty url also
            ' throws ArgumentNullException. A url made only of spaces passes, and the url format
            ' is not checked.
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(url), "Url must be not null")

            Throw New NotImplementedException
        End Sub

        Public Event GetMediaCompFromMediaUrlCompleted(sender As Object, e As GetMediaCompFromMediaUrlCompletedEventArgs) Implements IPartnerService.GetMediaCompFromMediaUrlCompleted

#End Region

#Region "Authetications/User Informations"
        ''' <summary>
        ''' Authenticates the user
        ''' </summary>
        ''' <param name="username">The username of the user</param>
        ''' <param name="password">The password of the user, the password is not sent in encrypted way (internet browsers encypt it)</param>
        ''' <param name="userState">An optional user-defined object to pass to the method being invoked asynchronously</param>
        ''' <remarks>Returns a UserAuth microsoft object</remarks>
        Public Sub LoginUserAsync(ByVal username As String, _
                                  ByVal password As String, _
                                  ByVal userState As Object) Implements IPartnerService.LoginUserAsync
            ' Both credentials follow the same rule: Nothing or an empty string throws
            ' ArgumentNullException, while whitespace passes. The username is checked first, so
            ' when both are missing the username message is the one reported.
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(username), "Username must be not null!")
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(password), "Password must be not null!")

            Throw New NotImplementedException
        End Sub

        Public Event LoginUserCompleted(sender As Object, e As LoginUserCompletedEventArgs) Implements IPartnerService.LoginUserCompleted

        ''' <summary>
        ''' Destroys the user session
        ''' </summary>
        ''' <param name="sessionId">The current sessionId of the user</param>
        ''' <param name="userState">An optional user-defined object to pass to the method being invoked asynchronously</param>
        ''' <remarks></remarks>
        Public Sub LogoutUserAsync(ByVal sessionId As String, _
                                   ByVal userState As Object) Implements IPartnerService.LogoutUserAsync
            ' A sessionId of Nothing or an empty string throws ArgumentNullException, while a
            ' session id of spaces passes. Every sessionId check below follows this same rule.
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(sessionId), "SessionId must be not null.")

            Throw New NotImplementedException
        End Sub

        Public Event LogoutUserCompleted(sender As Object, e As LogoutUserCompletedEventArgs) Implements IPartnerService.LogoutUserCompleted

        ''' <summary>
        ''' Gets user data not sensitive
        ''' </summary>
        ''' <param name="sessionId">The current sessionId</param>
        ''' <param name="userState">An optional user-defined object to pass to the method being invoked asynchronously</param>
        ''' <remarks></remarks>
        Public Sub GetUserDataAsync(ByVal sessionId As String, _
                                    ByVal userState As Object) Implements IPartnerService.GetUserDataAsync
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(sessionId), "SessionId must be not null.")

            Throw New NotImplementedException
        End Sub

        Public Event GetUserDataCompleted(sender As Object, e As GetUserDataCompletedEventArgs) Implements IPartnerService.GetUserDataCompleted

        ''' <summary>
        ''' Asynchronously Get user statistics
        ''' </summary>
        ''' <param name="sessionId">The current sessionId</param>
        ''' <param name="userState">An optional user-defined object to pass to the method being invoked asynchronously</param>
        ''' <remarks></remarks>
        Public Sub GetUserStatsAsync(ByVal sessionId As String, _
                                     ByVal userState As Object) Implements IPartnerService.GetUserStatsAsync
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(sessionId), "SessionId must be not null.")

            Throw New NotImplementedException
        End Sub

        Public Event GetUserStatsCompleted(sender As Object, e As GetUserStatsCompletedEventArgs) Implements IPartnerService.GetUserStatsCompleted

        ''' <summary>
        ''' Asynchronously Get user galleries
        ''' </summary>
        ''' <param name="sessionId">the current sessionId</param>
        ''' <param name="userState">An optional user-defined object to pass to the method being invoked asynchronously</param>
        ''' <remarks></remarks>
        Public Sub GetUserGalleriesAsync(ByVal sessionId As String, _
                                         ByVal userState As Object) Implements IPartnerService.GetUserGalleriesAsync
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(sessionId), "SessionId must be not null.")

            Throw New NotImplementedException
        End Sub

        Public Event GetUserGalleriesCompleted(sender As Object, e As GetUserGalleriesCompletedEventArgs) Implements IPartnerService.GetUserGalleriesCompleted

        ''' <summary>
        ''' Asynchronously Get the medias of a user gallery
        ''' </summary>
        ''' <param name="sessionId">The current sessionId</param>
        ''' <param name="galleryId">The GUID of the gallery file name</param>
        ''' <param name="userState">An optional user-defined object to pass to the method being invoked asynchronously</param>
        ''' <param name="pageNumber">The number of the page of the Gallery's medias to obtain, default 1</param>
        ''' <param name="mediaPerPage">The number of media for page to return, allowed value are from 1 up to 64, default 32 medias</param>
        ''' <param name="thumbnailSize">The size of the thumbnail to load, please note that letter 'L' indicate the larger while and the 'X' the exdended linger as Wider, default value Size110x110 (Icon)</param>
        ''' <param name="detailLevel">It is used to limit the medias' information to return, default value Base</param>
        ''' <remarks></remarks>
        Public Sub GetUserGalleryMediasAsync(ByVal sessionId As String, _
                                             ByVal galleryId As String, _
                                             ByVal userState As Object, _
                                             Optional ByVal pageNumber As Integer = 1, _
                                             Optional ByVal mediaPerPage As Integer = 32, _
                                             Optional ByVal thumbnailSize As SearchThumbnailSize = SearchThumbnailSize.Size110, _
                                             Optional ByVal detailLevel As SearchDetailLevel = SearchDetailLevel.Base) Implements IPartnerService.GetUserGalleryMediasAsync
            ' The checks run in order: sessionId, then pageNumber, then mediaPerPage. The first
            ' one that fails decides the exception. galleryId, thumbnailSize and detailLevel are
            ' not checked.
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(sessionId), "SessionId must be not null.")
            ' Page numbers count from 1, so 0 and negative values are rejected. The default of 1
            ' always passes.
            Contract.Requires(Of ArgumentException)(pageNumber > 0, "PageNumber must be grater then 0")
            ' Both bounds are inclusive: 1 and 64 pass, while 0 and 65 throw. And evaluates both
            ' sides here, which costs nothing for two integer comparisons. The default of 32 lies
            ' inside the range, so leaving the argument out never fails this check.
            Contract.Requires(Of ArgumentException)(mediaPerPage > 0 And mediaPerPage <= 64, "MediaPerPAge must be between 1 and 64")

            Throw New NotImplementedException
        End Sub

        Public Event GetUserGalleryMediasCompleted(sender As Object, e As GetUserGalleryMediasCompletedEventArgs) Implements IPartnerService.GetUserGalleryMediasCompleted

        ''' <summary>
        ''' Asynchronously Create a new gallery for the users
        ''' </summary>
        ''' <param name="sessionId">The current sessionId of the user</param>
        ''' <param name="galleryName">The name of the new gallery, it must be not contains invalid char and the maximum length is 250 chars</param>
        ''' <param name="userState">An optional user-defined object to pass to the method being invoked asynchronously</param>
        ''' <remarks></remarks>
        Public Sub CreateUserGalleryAsync(ByVal sessionId As String, _
                                          ByVal galleryName As String, _
                                          ByVal userState As Object) Implements IPartnerService.CreateUserGalleryAsync
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(sessionId), "SessionId must be not null.")
            ' Only null or empty is rejected here. A name longer than 250 characters, or one with
            ' any character in it, still passes this check.
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(galleryName), "GalleryName must be not null")

            Throw New NotImplementedException
        End Sub

        Public Event CreateUserGalleryCompleted(sender As Object, e As CreateUserGalleryCompletedEventArgs) Implements IPartnerService.CreateUserGalleryCompleted

        ''' <summary>
        ''' Asynchronously Delete a gallery
        ''' </summary>
        ''' <param name="sessionId">The current sessionId of the user</param>
        ''' <param name="galleryId">The GUID of the gallery file name</param>
        ''' <param name="userState">An optional user-defined object to pass to the method being invoked asynchronously</param>
        ''' <remarks></remarks>
        Public Sub DeleteUserGalleryAsync(ByVal sessionId As String, _
                                          ByVal galleryId As String, _
                                          ByVal userState As Object) Implements IPartnerService.DeleteUserGalleryAsync
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(sessionId), "SessionId must be not null.")
            ' Here galleryId must also be non-empty. The add, remove and move calls below check
            ' only sessionId.
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(galleryId), "GalleryId must be not null")

            Throw New NotImplementedException
        End Sub

        Public Event DeleteUserGalleryCompleted(sender As Object, e As DeleteUserGalleryCompletedEventArgs) Implements IPartnerService.DeleteUserGalleryCompleted

        ''' <summary>
        ''' Asynchronously Add a media into a users gallery
        ''' </summary>
        ''' <param name="sessionId">The current sessionId of the user</param>
        ''' <param name="mediaId">The id of the media</param>
        ''' <param name="galleryId">TheGUID of the gallery file name</param>
        ''' <param name="userState">An optional user-defined object to pass to the method being invoked asynchronously</param>
        ''' <remarks></remarks>
        Public Sub AddToUserGalleryAsync(ByVal sessionId As String, _
                                         ByVal mediaId As Integer, _
                                         ByVal galleryId As String, _
                                         ByVal userState As Object) Implements IPartnerService.AddToUserGalleryAsync
            ' Only sessionId is checked. mediaId and galleryId reach the implementation as given,
            ' including zero and Nothing.
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(sessionId), "SessionId must be not null.")

            Throw New NotImplementedException
        End Sub

        Public Event AddToUserGalleryCompleted(sender As Object, e As AddToUserGalleryCompletedEventArgs) Implements IPartnerService.AddToUserGalleryCompleted

        ''' <summary>
        ''' Asynchronously Remove a media from a users gallery
        ''' </summary>
        ''' <param name="sessionId">The current sessionId of the user</param>
        ''' <param name="mediaId">The id of the media</param>
        ''' <param name="galleryId">The GUID of the gallery file name</param>
        ''' <param name="userState">An optional user-defined object to pass to the method being invoked asynchronously</param>
        ''' <remarks></remarks>
        Public Sub RemoveFromUserGalleryAsync(ByVal sessionId As String, _
                                              ByVal mediaId As Integer, _
                                              ByVal galleryId As String, _
                                              ByVal userState As Object) Implements IPartnerService.RemoveFromUserGalleryAsync
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(sessionId), "SessionId must be not null.")

            Throw New NotImplementedException
        End Sub

        Public Event RemoveFromUserGalleryCompleted(sender As Object, e As RemoveFromUserGalleryCompletedEventArgs) Implements IPartnerService.RemoveFromUserGalleryCompleted

        ''' <summary>
        ''' Asynchronously Get advanced user stats
        ''' </summary>
        ''' <param name="sessionId">The current sessionId of the user</param>
        ''' <param name="type">The type of stats to obtaine</param>
        ''' <param name="range">The range of stats</param>
        ''' <param name="period">The period of the time range</param>
        ''' <param name="userState">An optional user-defined object to pass to the method being invoked asynchronously</param>
        ''' <remarks></remarks>
        Public Sub GetUserAdvancedStatsAsync(ByVal sessionId As String, _
                                             ByVal type As UserStatsType, _
                                             ByVal range As UserStatsTimeRange, _
                                             ByVal period As UserStatsDatePeriod, _
                                             ByVal userState As Object) Implements IPartnerService.GetUserAdvancedStatsAsync
            ' Only sessionId is checked here. type, range and period pass unchecked.
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(sessionId), "SessionId must be not null.")

            Throw New NotImplementedException
        End Sub

        ''' <summary>
        ''' Asynchronously Get advanced user stats
        ''' </summary>
        ''' <param name="sessionId">The current sessionId of the user</param>
        ''' <param name="type">The type of stats to obtaine</param>
        ''' <param name="range">The range of stats</param>
        ''' <param name="startDate">The start date of the date range</param>
        ''' <param name="endDate">The end date of the the date range</param>
        ''' <param name="userState">An optional user-defined object to pass to the method being invoked asynchronously</param>
        ''' <remarks></remarks>
        Public Sub GetUserAdvancedStatsAsync(ByVal sessionId As String, _
                                             ByVal type As UserStatsType, _
                                             ByVal range As UserStatsTimeRange, _
                                             ByVal startDate As Date, _
                                             ByVal endDate As Date, _
                                             ByVal userState As Object) Implements IPartnerService.GetUserAdvancedStatsAsync
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(sessionId), "SessionId must be not null.")
            ' Date.Compare looks only at the tick count and ignores Kind, so a UTC start and a
            ' local end are compared as raw values. Equal dates give zero and pass, so a range
            ' where startDate equals endDate is accepted. A startDate one tick after endDate is
            ' rejected with ArgumentException.
            Contract.Requires(Of ArgumentException)(Date.Compare(startDate, endDate) <= 0, "StartDate must be less than End Date.")

            Throw New NotImplementedException
        End Sub

        ''' <summary>
        ''' Both advanced-stats overloads report through this single event.
        ''' </summary>
        Public Event GetUserAdvancedStatsCompleted(sender As Object, e As GetUserAdvancedStatsCompletedEventArgs) Implements IPartnerService.GetUserAdvancedStatsCompleted

        ''' <summary>
        ''' Asynchronously Move up a media into a users gallery
        ''' </summary>
        ''' <param name="sessionId">The current sessionId of the user</param>
        ''' <param name="mediaId">The id of the media</param>
        ''' <param name="galleryId">The GUID of the gallery file name</param>
        ''' <param name="userState">An optional user-defined object to pass to the method being invoked asynchronously</param>
        ''' <remarks></remarks>
        Public Sub MoveUpMediaInUserGalleryAsync(ByVal sessionId As String, _
                                 ByVal mediaId As Integer, _
                                 ByVal galleryId As String, _
                                 ByVal userState As Object) Implements IPartnerService.MoveUpMediaInUserGalleryAsync
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(sessionId), "SessionId must be not null.")

            Throw New NotImplementedException
        End Sub

        Public Event MoveUpMediaInUserGalleryCompleted(sender As Object, e As MoveUpMediaInUserGalleryCompletedEventArgs) Implements IPartnerService.MoveUpMediaInUserGalleryCompleted

        ''' <summary>
        ''' Asynchronously Move down a media into a users gallery
        ''' </summary>
        ''' <param name="sessionId">The current sessionId of the user</param>
        ''' <param name="mediaId">The id of the media</param>
        ''' <param name="galleryId">The GUID of the gallery file name</param>
        ''' <param name="userState">An optional user-defined object to pass to the method being invoked asynchronously</param>
        ''' <remarks></remarks>
        Public Sub MoveDownMediaInUserGalleryAsync(ByVal sessionId As String, _
                            ByVal mediaId As Integer, _
                            ByVal galleryId As String, _
                            ByVal userState As Object) Implements IPartnerService.MoveDownMediaInUserGalleryAsync
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(sessionId), "SessionId must be not null.")

            Throw New NotImplementedException
        End Sub

        Public Event MoveDownMediaInUserGalleryCompleted(sender As Object, e As MoveDownMediaInUserGalleryCompletedEventArgs) Implements IPartnerService.MoveDownMediaInUserGalleryCompleted

        ''' <summary>
        ''' Asynchronously Move a media into up a users gallery
        ''' </summary>
        ''' <param name="sessionId">The current sessionId of the user</param>
        ''' <param name="mediaId">The id of the media</param>
        ''' <param name="galleryId">The GUID of the gallery file name</param>
        ''' <param name="userState">An optional user-defined object to pass to the method being invoked asynchronously</param>
        ''' <remarks></remarks>
        Public Sub MoveMediaToTopInUserGalleryAsync(ByVal sessionId As String, _
                                    ByVal mediaId As Integer, _
                                    ByVal galleryId As String, _
                                    ByVal userState As Object) Implements IPartnerService.MoveMediaToTopInUserGalleryAsync
            Contract.Requires(Of ArgumentNullException)(Not String.IsNullOrEmpty(sessionId), "SessionId must be not null.")

            Throw New NotImplementedException
        End Sub

        Public Event MoveMediaToTopInUserGalleryCompleted(sender As Object, e As MoveMediaToTopInUserGalleryCompletedEventArgs) Implements IPartnerService.MoveMediaToTopInUserGalleryCompleted
#End Region

#Region "IBaseService"
        ''' <summary>
        ''' The IBaseService members carry no preconditions; they only throw.
        ''' </summary>
        Public Sub TestAsync(ByVal userState As Object) Implements IBaseService.TestAsync
            Throw New NotImplementedException
        End Sub

        Public Sub GetDataAsync(ByVal userState As Object) Implements IBaseService.GetDataAsync
            Throw New NotImplementedException
        End Sub

        Public Event GetDataCompleted(sender As Object, e As GetDataCompletedEventArgs) Implements IBaseService.GetDataCompleted
        Public Event TestCompleted(sender As Object, e As TestCompletedEventArgs) Implements IBaseService.TestCompleted
#End Region


    End Class

End Namespace
