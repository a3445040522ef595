Imports EVROVAN.Entities
Imports System.Linq.Enumerable

Namespace Utilities
#Region "Class"

    ''' <summary>
    ''' Helper for Rest request url
    ''' </summary>
    ''' <remarks></remarks>
    Friend NotInheritable Class RequestUrlHelper
        ''' <summary>
        ''' The private constructor prevents instances; every member is Shared.
        ''' </summary>
        Private Sub New()

        End Sub

        ''' <summary>
        ''' Every url begins with this base, the RestBaseUrl setting. Paths are appended without a leading "/", so the
        ''' trailing "/" must stay.
        ''' </summary>
        Private Shared _BaseUrl As String = My.Settings.RestBaseUrl

#Region "Main"
        ''' <summary>
        ''' Create the test request url
        ''' </summary>
        ''' <returns>Url string </returns>
        ''' <remarks></remarks>
        Public Shared Function TestRequestUrl() As String

            ' This url takes no parameters and is returned as a fixed string.
            Return _BaseUrl & "main/test"

        End Function

        ''' <summary>
        ''' Create the get data request url
        ''' </summary>
        ''' <returns>Url string </returns>
        ''' <remarks></remarks>
        Public Shared Function GetDataRequestUrl() As String

            Return _BaseUrl & "main/getData"

        End Function
#End Region

#Region "Search"
        ''' <summary>
        ''' Create the get representative categories request url
        ''' </summary>
        ''' <param name="languageId">The language id</param>
        ''' <param name="idCategoryParent">The representative category id to filter (optional)</param>
        ''' <returns>Url string </returns>
        ''' <remarks></remarks>
        Public Shared Function GetRepresentativeCategoriesUrl(ByVal languageId As Integer, Optional ByVal idCategoryParent As Integer? = Nothing) As String

            Dim strBuilder As New System.Text.StringBuilder

            strBuilder.Append(_BaseUrl)
            ' Representative categories use getCategories1 and conceptual ones use getCategories2.
            strBuilder.Append("search/getCategories1?")

            AppendParameter(strBuilder, "language_id", languageId)
            ' Value and condition are both lambdas so idCategoryParent.Value is read only when
            ' HasValue is true. Calling GetRepresentativeCategoriesUrl(2) gives
            ' "...search/getCategories1?language_id=2", and a parent of 5 adds "&id=5".
            AppendParameter(strBuilder, "id", Function() idCategoryParent.Value, Function() idCategoryParent.HasValue)

            Return strBuilder.ToString

        End Function

        ''' <summary>
        ''' Create the get conceptual categories request url
        ''' </summary>
        ''' <param name="languageId">The language id</param>
        ''' <param name="idCategoryParent">The conceptual category id to retrieve the child categories (optional)</param>
        ''' <returns>Url string </returns>
        ''' <remarks></remarks>
        Public Shared Function GetConceptualCategoriesUrl(ByVal languageId As Integer, Optional ByVal idCategoryParent As Integer? = Nothing) As String

            Dim strBuilder As New System.Text.StringBuilder

            strBuilder.Append(_BaseUrl)
            strBuilder.Append("search/getCategories2?")

            AppendParameter(strBuilder, "language_id", languageId)
            AppendParameter(strBuilder, "id", Function() idCategoryParent.Value, Function() idCategoryParent.HasValue)

            Return strBuilder.ToString

        End Function

        ''' <summary>
        ''' Create the get tags request url
        ''' </summary>
        ''' <param name="languageId">The language id</param>
        ''' <param name="tagType">The tags type to retrieve</param>
        ''' <returns>Url string</returns>
        ''' <remarks></remarks>
        Public Shared Function GetTagsUrl(ByVal languageId As Integer, ByVal tagType As TagType) As String

            Dim strBuilder As New System.Text.StringBuilder

            strBuilder.Append(_BaseUrl)
            strBuilder.Append("search/getTags?")

            AppendParameter(strBuilder, "language_id", languageId)
            AppendParameter(strBuilder, "type", TagTypes.GetTypeString(tagType))

            Return strBuilder.ToString

        End Function

        ''' <summary>
        ''' Create the get galleries request url
        ''' </summary>
        ''' <param name="languageId">The language id</param>
        ''' <param name="thumbnailSize">The thumbnail size</param>
        ''' <returns>Url string</returns>
        ''' <remarks></remarks>
        Public Shared Function GetGalleriesUrl(ByVal languageId As Integer, ByVal thumbnailSize As GalleryThumbnailSize) As String

            Dim strBuilder As New System.Text.StringBuilder

            strBuilder.Append(_BaseUrl)
            strBuilder.Append("search/getGalleries?")

            AppendParameter(strBuilder, "language_id", languageId)
            AppendParameter(strBuilder, "thumbnail_size", Entities.Rest.GalleryThumbnailSize.FromEntitySize(thumbnailSize))

            Return strBuilder.ToString

        End Function

        ''' <summary>
        ''' Create the get seasonal galleries request url
        ''' </summary>
        ''' <param name="languageId">The language id</param>
        ''' <param name="thumbnailSize">The thumbnail size</param>
        ''' <param name="themeId">The theme id to filter (optional)</param>
        ''' <returns>Url string</returns>
        ''' <remarks></remarks>
        Public Shared Function GetSeasonalGalleriesUrl(ByVal languageId As Integer, ByVal thumbnailSize As GalleryThumbnailSize, ByVal themeId As Integer?) As String

            Dim strBuilder As New System.Text.StringBuilder

            strBuilder.Append(_BaseUrl)
            strBuilder.Append("search/getSeasonalGalleries?")

            AppendParameter(strBuilder, "language_id", languageId)
            AppendParameter(strBuilder, "thumbnail_size", Entities.Rest.GalleryThumbnailSize.FromEntitySize(thumbnailSize))
            ' An explicit If does the same job as the condition lambda used elsewhere:
            ' themeId.Value is read only when HasValue is true.
            If themeId.HasValue Then
                AppendParameter(strBuilder, "theme_id", themeId.Value)
            End If

            Return strBuilder.ToString

        End Function

        ''' <summary>
        ''' Create the get home page images url
        ''' </summary>
        ''' <param name="languageId">The language id</param>
        ''' <returns>Url string</returns>
        ''' <remarks></remarks>
        Public Shared Function GetHomePageImagesUrl(ByVal languageId As Integer) As String

            Dim strBuilder As New System.Text.StringBuilder

            strBuilder.Append(_BaseUrl)
            strBuilder.Append("media/getHomePageImages?")

            AppendParameter(strBuilder, "language_id", languageId)

            Return strBuilder.ToString

        End Function

        ''' <summary>
        ''' Create the get countries request url
        ''' </summary>
        ''' <param name="languageId">The language id</param>
        ''' <returns>Url string</returns>
        ''' <remarks></remarks>
        Public Shared Function GetCountriesUrl(ByVal languageId As Integer) As String

            Dim strBuilder As New System.Text.StringBuilder

            strBuilder.Append(_BaseUrl)
            strBuilder.Append("search/getCountries?")

            AppendParameter(strBuilder, "language_id", languageId)

            Return strBuilder.ToString

        End Function

        ''' <summary>
        ''' Create the get search results request url
        ''' </summary>
        ''' <param name="request">The search request</param>
        ''' <param name="columns">The returned results columns</param>
        ''' <returns>Url string</returns>
        ''' <remarks></remarks>
        Public Shared Function GetSearchResultsUrl(ByVal request As SearchRequest, ByVal columns As SearchResultsColumns) As String

            Dim strBuilder As New System.Text.StringBuilder

            strBuilder.Append(_BaseUrl)
            strBuilder.Append("search/getSearchResults?")

            ' Language, limit and offset are always sent. Every later search parameter is
            ' conditional.
            AppendParameter(strBuilder, "search_parameters[language_id]", request.LanguageID)
            AppendParameter(strBuilder, "search_parameters[limit]", request.MaximumResult)
            AppendParameter(strBuilder, "search_parameters[offset]", request.Offset)

            ' ColorName is passed directly rather than through a lambda. Reading a string property
            ' does not throw when it is Nothing.
            AppendParameter(strBuilder, "search_parameters[color_name]", request.ColorName, Function() Not String.IsNullOrEmpty(request.ColorName))
            AppendParameter(strBuilder, "search_parameters[cat2_id]", Function() request.ConceptualCategoryId.Value, Function() request.ConceptualCategoryId.HasValue)
            AppendParameter(strBuilder, "search_parameters[country_id]", Function() request.CountryId.Value, Function() request.CountryId.HasValue)
            AppendParameter(strBuilder, "search_parameters[creator_id]", Function() request.CreatorId.Value, Function() request.CreatorId.HasValue)

            ' The literal "1" is sent only when DetailLevel is exactly 1. Any other value sends no
            ' detail_level.
            AppendParameter(strBuilder, "search_parameters[detail_level]", "1", Function() request.DetailLevel = 1)
            ' GalleryId uses IsNullOrWhiteSpace, so a whitespace-only id is also left out. This
            ' differs from the IsNullOrEmpty checks on ColorName and Words.
            AppendParameter(strBuilder, "search_parameters[gallery_id]", request.GalleryId, Function() Not String.IsNullOrWhiteSpace(request.GalleryId))

            AppendParameter(strBuilder, "search_parameters[media_id]", Function() request.MediaId.Value, Function() request.MediaId.HasValue)
            AppendParameter(strBuilder, "search_parameters[model_id]", Function() request.ModelId.Value, Function() request.ModelId.HasValue)
            ' cat1_id carries a representative category id and cat2_id carries a conceptual one.
            ' This matches the getCategories1 and getCategories2 endpoints.
            AppendParameter(strBuilder, "search_parameters[cat1_id]", Function() request.RepresentativeCategoryId.Value, Function() request.RepresentativeCategoryId.HasValue)

            ' The order is sent only when it differs from Creation. The conversion to the Rest
            ' value runs even when the parameter is skipped.
            AppendParameter(strBuilder, "search_parameters[order]", Entities.Rest.SearchResultsOrder.FromEntityOrder(request.ResultsOrderCriteria), Function() request.ResultsOrderCriteria <> SearchResultsOrder.Creation)
            AppendParameter(strBuilder, "search_parameters[serie_id]", Function() request.SerieId.Value, Function() request.SerieId.HasValue)
            AppendParameter(strBuilder, "search_parameters[similia_id]", Function() request.SimiliaId.Value, Function() request.SimiliaId.HasValue)
            ' The thumbnail size is sent only when it is not Size110. As with order, the conversion
            ' runs before the check.
            AppendParameter(strBuilder, "search_parameters[thumbnail_size]", Entities.Rest.SearchThumbnailSize.FromEntitySize(request.ThumbnailSize), Function() request.ThumbnailSize <> SearchThumbnailSize.Size110)
            AppendParameter(strBuilder, "search_parameters[words]", request.Words, Function() Not String.IsNullOrEmpty(request.Words))

            ' With Filters set to Nothing, no filter parameter is added and only the plain search
            ' parameters are sent.
            If request.Filters IsNot Nothing Then
                ' A content_type flag is sent when ContentType holds that type and is not All, so
                ' a combination sends each of its flags, and All sends none.
                AppendParameter(strBuilder, "search_parameters[filters][content_type:illustration]", "1", Function() (request.Filters.ContentType And SearchResultsContentType.Illustration) = SearchResultsContentType.Illustration And (Not request.Filters.ContentType = SearchResultsContentType.All))
                AppendParameter(strBuilder, "search_parameters[filters][content_type:photo]", "1", Function() (request.Filters.ContentType And SearchResultsContentType.Photo) = SearchResultsContentType.Photo And (Not request.Filters.ContentType = SearchResultsContentType.All))
                AppendParameter(strBuilder, "search_parameters[filters][content_type:video]", "1", Function() (request.Filters.ContentType And SearchResultsContentType.Video) = SearchResultsContentType.Video And (Not request.Filters.ContentType = SearchResultsContentType.All))
                AppendParameter(strBuilder, "search_parameters[filters][content_type:vector]", "1", Function() (request.Filters.ContentType And SearchResultsContentType.Vector) = SearchResultsContentType.Vector And (Not request.Filters.ContentType = SearchResultsContentType.All))

                AppendParameter(strBuilder, "search_parameters[filters][offensive:2]", "1", Function() request.Filters.Offensive)
                AppendParameter(strBuilder, "search_parameters[filters][isolated:on]", "1", Function() request.Filters.IsolatedContents)
                AppendParameter(strBuilder, "search_parameters[filters][panoramic:on]", "1", Function() request.Filters.PanoramicImages)

                ' This works like content_type: at most one license key goes out, matching the
                ' single Licenses value, and All sends none. The key names are kept exactly as
                ' written because the service matches them literally.
                AppendParameter(strBuilder, "search_parameters[filters][licence_E:on]", "1", Function() (request.Filters.Licenses = SearchResultsLicense.E) And (Not request.Filters.Licenses = SearchResultsLicense.All))
                AppendParameter(strBuilder, "search_parameters[filters][license_L:on]", "1", Function() (request.Filters.Licenses = SearchResultsLicense.L) And (Not request.Filters.Licenses = SearchResultsLicense.All))
                AppendParameter(strBuilder, "search_parameters[filters][license_V_HD1080:on]", "1", Function() (request.Filters.Licenses = SearchResultsLicense.VHD1080) And (Not request.Filters.Licenses = SearchResultsLicense.All))
                AppendParameter(strBuilder, "search_parameters[filters][license_V_HD720:on]", "1", Function() (request.Filters.Licenses = SearchResultsLicense.VHD720) And (Not request.Filters.Licenses = SearchResultsLicense.All))
                AppendParameter(strBuilder, "search_parameters[filters][license_X:on]", "1", Function() (request.Filters.Licenses = SearchResultsLicense.X) And (Not request.Filters.Licenses = SearchResultsLicense.All))
                AppendParameter(strBuilder, "search_parameters[filters][license_XL:on]", "1", Function() (request.Filters.Licenses = SearchResultsLicense.XL) And (Not request.Filters.Licenses = SearchResultsLicense.All))
                AppendParameter(strBuilder, "search_parameters[filters][license_XXL:on]", "1", Function() (request.Filters.Licenses = SearchResultsLicense.XXL) And (Not request.Filters.Licenses = SearchResultsLicense.All))

                ' The same key is appended under exclusive conditions, so it is sent at most once.
                ' Any other orientation value sends no orientation parameter.
                AppendParameter(strBuilder, "search_parameters[filters][orientation]", "horizontal", Function() request.Filters.Orientation = SearchOrientation.Horizontal)
                AppendParameter(strBuilder, "search_parameters[filters][orientation]", "vertical", Function() request.Filters.Orientation = SearchOrientation.Vertical)

                ' The exclusive conditions give at most one age value. An age not listed here
                ' sends no age filter.
                AppendParameter(strBuilder, "search_parameters[filters][age]", "1m", Function() request.Filters.Age = SearchResultsAge.OneMonth)
                AppendParameter(strBuilder, "search_parameters[filters][age]", "1w", Function() request.Filters.Age = SearchResultsAge.OneWeek)
                AppendParameter(strBuilder, "search_parameters[filters][age]", "1y", Function() request.Filters.Age = SearchResultsAge.OneYear)
                AppendParameter(strBuilder, "search_parameters[filters][age]", "6m", Function() request.Filters.Age = SearchResultsAge.SixMonths)
                AppendParameter(strBuilder, "search_parameters[filters][age]", "2y", Function() request.Filters.Age = SearchResultsAge.TwoYears)

                ' All is sent explicitly as "0", unlike orientation and age, where an unlisted
                ' value sends nothing.
                AppendParameter(strBuilder, "search_parameters[filters][video_duration]", "0", Function() request.Filters.VideoDuration = SearchVideoDuration.All)
                AppendParameter(strBuilder, "search_parameters[filters][video_duration]", "10", Function() request.Filters.VideoDuration = SearchVideoDuration.From0To10Seconds)
                AppendParameter(strBuilder, "search_parameters[filters][video_duration]", "20", Function() request.Filters.VideoDuration = SearchVideoDuration.From10To20Seconds)
                AppendParameter(strBuilder, "search_parameters[filters][video_duration]", "30", Function() request.Filters.VideoDuration = SearchVideoDuration.From20To30Seconds)

                ' EqualsTo1 maps to "1" and LessThan2 to "2". Any other MaxXSPrice sends nothing.
                AppendParameter(strBuilder, "search_parameters[filters][max_price_xs]", "1", Function() request.Filters.MaxXSPrice = SearchXSPrice.EqualsTo1)
                AppendParameter(strBuilder, "search_parameters[filters][max_price_xs]", "2", Function() request.Filters.MaxXSPrice = SearchXSPrice.LessThan2)
                ' The deferred lambda keeps MaxXPrice.Value from being read when it is empty.
                AppendParameter(strBuilder, "search_parameters[filters][max_price_x]", Function() request.Filters.MaxXPrice.Value, Function() request.Filters.MaxXPrice.HasValue)
            End If

            Return strBuilder.ToString

        End Function
#End Region

#Region "Media"
        ''' <summary>
        ''' Create the get media data request url
        ''' </summary>
        ''' <param name="mediaId">The media id</param>
        ''' <param name="languageId">The preferred language for title / description and keywords</param>
        ''' <param name="thumbnailSize">Size of the thumbnail url</param>
        ''' <returns>Url string</returns>
        ''' <remarks></remarks>
        Public Shared Function GetMediaDataUrl(ByVal mediaId As Integer, ByVal languageId As Integer, ByVal thumbnailSize As SearchThumbnailSize) As String

            Dim strBuilder As New System.Text.StringBuilder

            strBuilder.Append(_BaseUrl)
            strBuilder.Append("media/getMediaData?")

            AppendParameter(strBuilder, "id", mediaId)
            AppendParameter(strBuilder, "thumbnail_size", Entities.Rest.SearchThumbnailSize.FromEntitySize(thumbnailSize))
            AppendParameter(strBuilder, "language_id", languageId)

            Return strBuilder.ToString

        End Function

        ''' <summary>
        ''' Create the get media bulk data request url
        ''' </summary>
        ''' <param name="mediaId">The media id list</param>
        ''' <param name="languageId">The preferred language for title / description and keywords</param>
        ''' <param name="thumbnailSize">Size of the thumbnail url</param>
        ''' <returns>Url string</returns>
        ''' <remarks></remarks>
        Public Shared Function GetBulkMediaDataUrl(ByVal mediaId As Integer, ByVal languageId As Integer, ByVal thumbnailSize As SearchThumbnailSize) As String
            ' A single id is wrapped in a one-element array so both overloads build the same url.
            Return GetBulkMediaDataUrl(New Integer() {mediaId}, languageId, thumbnailSize)
        End Function

        ''' <summary>
        ''' Create the get media bulk data request url
        ''' </summary>
        ''' <param name="mediaIds">The media ids list</param>
        ''' <param name="languageId">The preferred language for title / description and keywords</param>
        ''' <param name="thumbnailSize">Size of the thumbnail url</param>
        ''' <returns>Url string</returns>
        ''' <remarks></remarks>
        Public Shared Function GetBulkMediaDataUrl(ByVal mediaIds As IEnumerable(Of Integer), ByVal languageId As Integer, ByVal thumbnailSize As SearchThumbnailSize) As String

            Dim strBuilder As New System.Text.StringBuilder

            strBuilder.Append(_BaseUrl)
            strBuilder.Append("media/getBulkMediaData?")
            ' "%5B%5D" is the percent-encoded "[]", so each id becomes a repeated array entry. For
            ' ids {3, 7} the query starts "ids%5B%5D=3&ids%5B%5D=7&thumbnail_size=". An empty list
            ' sends no ids, and the query then starts with thumbnail_size.
            For Each mediaId In mediaIds
                AppendParameter(strBuilder, "ids%5B%5D", mediaId)
            Next
            AppendParameter(strBuilder, "thumbnail_size", Entities.Rest.SearchThumbnailSize.FromEntitySize(thumbnailSize))
            AppendParameter(strBuilder, "language_id", languageId)

            Return strBuilder.ToString

        End Function

        ''' <summary>
        ''' Create the get media galleries request url
        ''' </summary>
        ''' <param name="mediaId">The media id</param>
        ''' <param name="languageId">The preferred language for title / description and keywords</param>
        ''' <param name="thumbnailSize">Size of the thumbnail url</param>
        ''' <returns>Url string</returns>
        ''' <remarks></remarks>
        Public Shared Function GetMediaGalleriesUrl(ByVal mediaId As Integer, ByVal languageId As Integer, ByVal thumbnailSize As SearchThumbnailSize) As String

            Dim strBuilder As New System.Text.StringBuilder

            strBuilder.Append(_BaseUrl)
            strBuilder.Append("media/getMediaGalleries?")

            AppendParameter(strBuilder, "id", mediaId)
            AppendParameter(strBuilder, "thumbnail_size", Entities.Rest.SearchThumbnailSize.FromEntitySize(thumbnailSize))
            AppendParameter(strBuilder, "language_id", languageId)

            Return strBuilder.ToString

        End Function

        ''' <summary>
        ''' Create the get media composition request url
        ''' </summary>
        ''' <param name="mediaId">The media id to retrieve the composition</param>
        ''' <returns>Url string</returns>
        ''' <remarks></remarks>
        Public Shared Function GetMediaCompUrl(ByVal mediaId As Integer) As String

            Dim strBuilder As New System.Text.StringBuilder

            strBuilder.Append(_BaseUrl)
            strBuilder.Append("media/getMediaComp?")

            AppendParameter(strBuilder, "id", mediaId)

            Return strBuilder.ToString

        End Function

#End Region

#Region "User"

        ''' <summary>
        ''' Create the login user request url
        ''' </summary>
        ''' <returns>Url string</returns>
        ''' <remarks></remarks>
        Public Shared Function GetLoginUserUrl() As String

            Dim strBuilder As New System.Text.StringBuilder

            strBuilder.Append(_BaseUrl)
            ' This path has no "?", so this method adds no query parameters. Any parameter
            ' appended after such a path would begin with "&".
            strBuilder.Append("user/loginUser")

            Return strBuilder.ToString

        End Function

        ''' <summary>
        ''' Create the logout user request url
        ''' </summary>
        ''' <returns>Url string</returns>
        ''' <remarks></remarks>
        Public Shared Function GetLogoutUserUrl() As String

            Dim strBuilder As New System.Text.StringBuilder

            strBuilder.Append(_BaseUrl)
            strBuilder.Append("user/logoutUser")

            Return strBuilder.ToString

        End Function

        ''' <summary>
        ''' Create the get user data request url
        ''' </summary>
        ''' <returns>Url string</returns>
        ''' <remarks></remarks>
        Public Shared Function GetUserDataUrl() As String

            Dim strBuilder As New System.Text.StringBuilder

            strBuilder.Append(_BaseUrl)
            strBuilder.Append("user/getUserData")

            Return strBuilder.ToString

        End Function

        ''' <summary>
        ''' Create the get user advanced stats request url
        ''' </summary>
        ''' <param name="type">The type of revenues to retrieve</param>
        ''' <param name="range">The time range of the stats</param>
        ''' <param name="period">The period of time to get the stats (for some predefined shorcuts)</param>
        ''' <param name="startDate">The start date time</param>
        ''' <param name="endDate">The end date time</param>
        ''' <returns>Url string</returns>
        ''' <remarks></remarks>
        Public Shared Function GetUserAdvancedStatsUrl(ByVal type As UserStatsType, ByVal range As UserStatsTimeRange, ByVal period As UserStatsDatePeriod?, ByVal startDate As DateTime?, ByVal endDate As DateTime?) As String

            Dim strBuilder As New System.Text.StringBuilder

            strBuilder.Append(_BaseUrl)
            strBuilder.Append("user/getUserAdvancedStats?")

            AppendParameter(strBuilder, "type", UserStatsTypes.GetTypeString(type))
            AppendParameter(strBuilder, "time_range", UserStatsTimeRanges.GetString(range))
            ' On a Nullable, "period IsNot Nothing" is the same test as HasValue. It guards the
            ' deferred period.Value.
            AppendParameter(strBuilder, "easy_date_period", Function() UserStatsDatePeriods.GetString(period.Value), Function() period IsNot Nothing)
            ' Dates are written with a four-digit year, two-digit month and two-digit day,
            ' separated by "-". Each date is sent only when it has a value.
            AppendParameter(strBuilder, "start_date", Function() startDate.Value.ToString("yyyy-MM-dd"), Function() startDate.HasValue)
            AppendParameter(strBuilder, "end_date", Function() endDate.Value.ToString("yyyy-MM-dd"), Function() endDate.HasValue)

            Return strBuilder.ToString

        End Function

        ''' <summary>
        ''' Create the get user stats request url
        ''' </summary>
        ''' <returns>Url string</returns>
        ''' <remarks></remarks>
        Public Shared Function GetUserStatsUrl() As String

            Dim strBuilder As New System.Text.StringBuilder

            strBuilder.Append(_BaseUrl)
            strBuilder.Append("user/getUserStats")

            Return strBuilder.ToString

        End Function

        ''' <summary>
        ''' Create the get user galleries request url
        ''' </summary>
        ''' <returns>Url string</returns>
        ''' <remarks></remarks>
        Public Shared Function GetUserGalleriesUrl() As String

            Dim strBuilder As New System.Text.StringBuilder

            strBuilder.Append(_BaseUrl)
            strBuilder.Append("user/getUserGalleries")

            Return strBuilder.ToString

        End Function

        ''' <summary>
        ''' Create the get user gallery media url
        ''' </summary>
        ''' <param name="pageNumber">The wanted page in results</param>
        ''' <param name="mediaPerPage">The number of media per page</param>
        ''' <param name="thumbnailSize">The thumbnail size</param>
        ''' <param name="galleryId">The gallery to retrieve the media from (optional)</param>
        ''' <param name="detailLevel">The results detail level</param>
        ''' <returns>Url string</returns>
        ''' <remarks></remarks>
        Public Shared Function GetUserGalleryMediasUrl(ByVal pageNumber As Integer, ByVal mediaPerPage As Integer, ByVal thumbnailSize As SearchThumbnailSize, ByVal galleryId As String, ByVal detailLevel As SearchDetailLevel) As String

            Dim strBuilder As New System.Text.StringBuilder

            strBuilder.Append(_BaseUrl)
            strBuilder.Append("user/getUserGalleryMedias?")

            AppendParameter(strBuilder, "id", galleryId, Function() Not String.IsNullOrEmpty(galleryId))
            ' With defaults, GetUserGalleryMediasUrl(1, 32, size 1, Nothing, 0) sends no
            ' parameters. It returns the base plus "user/getUserGalleryMedias" with the "?"
            ' removed.
            AppendParameter(strBuilder, "page", pageNumber, Function() pageNumber > 1)
            ' nb_per_page is sent only when it differs from 32.
            AppendParameter(strBuilder, "nb_per_page", mediaPerPage, Function() mediaPerPage <> 32)
            ' The thumbnail size is omitted when the enum's underlying value is 1, and the
            ' conversion still runs either way.
            AppendParameter(strBuilder, "thumbnail_size", Entities.Rest.SearchThumbnailSize.FromEntitySize(thumbnailSize), Function() thumbnailSize <> 1)
            ' Any non-zero detail level is sent as the literal 1, not as the enum value.
            AppendParameter(strBuilder, "detail_level", 1, Function() detailLevel <> 0)

            ' Every parameter in this method is conditional, so the builder can still end with the
            ' bare "?" written after the path.
            Dim fullRequestUrl As String = strBuilder.ToString

            ' If no parameter was appended, remove the ? in the url
            If fullRequestUrl.EndsWith("?") Then
                Return fullRequestUrl.Substring(0, fullRequestUrl.Length - 1)
            Else
                Return fullRequestUrl
            End If

        End Function

        ''' <summary>
        ''' Create the create user gallery request url
        ''' </summary>
        ''' <returns>Url string</returns>
        ''' <remarks></remarks>
        Public Shared Function CreateUserGalleryUrl() As String

            Dim strBuilder As New System.Text.StringBuilder

            strBuilder.Append(_BaseUrl)
            strBuilder.Append("user/createUserGallery")

            Return strBuilder.ToString

        End Function

        ''' <summary>
        ''' Create the delete user gallery request url
        ''' </summary>
        ''' <returns>Url string</returns>
        ''' <remarks></remarks>
        Public Shared Function DeleteUserGalleryUrl() As String

            Dim strBuilder As New System.Text.StringBuilder

            strBuilder.Append(_BaseUrl)
            strBuilder.Append("user/deleteUserGallery")

            Return strBuilder.ToString

        End Function

        ''' <summary>
        ''' Create the add to user gallery request url
        ''' </summary>
        ''' <returns>Url string</returns>
        ''' <remarks></remarks>
        Public Shared Function AddToUserGalleryUrl() As String

            Dim strBuilder As New System.Text.StringBuilder

            strBuilder.Append(_BaseUrl)
            strBuilder.Append("user/addToUserGallery")

            Return strBuilder.ToString

        End Function

        ''' <summary>
        ''' Create the remove from user gallery request url
        ''' </summary>
        ''' <returns>Url string</returns>
        ''' <remarks></remarks>
        Public Shared Function RemoveFromUserGalleryUrl() As String

            Dim strBuilder As New System.Text.StringBuilder

            strBuilder.Append(_BaseUrl)
            strBuilder.Append("user/removeFromUserGallery")

            Return strBuilder.ToString

        End Function

        ''' <summary>
        ''' Create the move up media in user gallery request url
        ''' </summary>
        ''' <returns>Url string</returns>
        ''' <remarks></remarks>
        Public Shared Function MoveUpMediaInUserGalleryUrl() As String

            Dim strBuilder As New System.Text.StringBuilder

            strBuilder.Append(_BaseUrl)
            strBuilder.Append("user/moveUpMediaInUserGallery")

            Return strBuilder.ToString

        End Function

        ''' <summary>
        ''' Create the move down media in user gallery request url
        ''' </summary>
        ''' <returns>Url string</returns>
        ''' <remarks></remarks>
        Public Shared Function MoveDownMediaInUserGalleryUrl() As String

            Dim strBuilder As New System.Text.StringBuilder

            strBuilder.Append(_BaseUrl)
            strBuilder.Append("user/moveDownMediaInUserGallery")

            Return strBuilder.ToString

        End Function

        ''' <summary>
        ''' Create the move media to top in user gallery request url
        ''' </summary>
        ''' <returns>Url string</returns>
        ''' <remarks></remarks>
        Public Shared Function MoveMediaToTopInUserGalleryUrl() As String

            Dim strBuilder As New System.Text.StringBuilder

            strBuilder.Append(_BaseUrl)
            strBuilder.Append("user/moveMediaToTopInUserGallery")

            Return strBuilder.ToString

        End Function

#End Region

#Region "Private"

        ''' <summary>
        ''' Append a parameter to the url string using standard naming
        ''' </summary>
        ''' <param name="strBuild">The current url string builder object</param>
        ''' <param name="parameterName">The parameter name</param>
        ''' <param name="parameterValue">The parameter value</param>
        ''' <remarks></remarks>
        Private Shared Sub AppendParameter(ByVal strBuild As System.Text.StringBuilder, ByVal parameterName As String, ByVal parameterValue As Object)

            ' The first parameter gets no "&" because the builder still ends with the "?" written
            ' after the path. This only works when the path is appended with a trailing "?". A
            ' path without one, such as "user/loginUser", would get "&" straight after it.
            If Not strBuild.ToString.EndsWith("?") Then
                strBuild.Append("&")
            End If

            ' The value is inserted in its ToString form, escaped, so text from callers, such as
            ' Words or ColorName, cannot break the url.
            strBuild.AppendFormat("{0}={1}", parameterName, Uri.EscapeDataString(Convert.ToString(parameterValue)))

        End Sub

        ''' <summary>
        ''' Append a parameter to the url string using standard naming depending on the condition expression
        ''' </summary>
        ''' <param name="strBuild">The current url string builder object</param>
        ''' <param name="parameterName">The parameter name</param>
        ''' <param name="parameterValue">The parameter value</param>
        ''' <param name="checkLambda">The condition to check to know if the result need to be appended</param>
        ''' <remarks></remarks>
        Private Shared Sub AppendParameter(ByVal strBuild As System.Text.StringBuilder, ByVal parameterName As String, ByVal parameterValue As Object, ByVal checkLambda As Func(Of Boolean))

            ' In this overload the caller has already computed parameterValue, so that value must
            ' be computable even when the condition is false. Entities.Rest conversions passed
            ' here run on every call, not only when the parameter is sent.
            If checkLambda.Invoke Then

                If Not strBuild.ToString.EndsWith("?") Then
                    strBuild.Append("&")
                End If

                strBuild.AppendFormat("{0}={1}", parameterName, Uri.EscapeDataString(Convert.ToString(parameterValue)))

            End If

        End Sub

        ''' <summary>
        ''' Append a parameter to the url string using standard naming and a function to format the value
        ''' </summary>
        ''' <param name="strBuild">The current url string builder object</param>
        ''' <param name="parameterName">The parameter name</param>
        ''' <param name="parameterLambda">The function to create the parameter value</param>
        ''' <remarks></remarks>
        Private Shared Sub AppendParameter(ByVal strBuild As System.Text.StringBuilder, ByVal parameterName As String, ByVal parameterLambda As Func(Of Object))

            If Not strBuild.ToString.EndsWith("?") Then
                strBuild.Append("&")
            End If

            ' This overload always invokes the lambda. Use the conditional overload for anything
            ' that may be empty, such as Nullable.Value.
            strBuild.AppendFormat("{0}={1}", parameterName, Uri.EscapeDataString(Convert.ToString(parameterLambda.Invoke)))

        End Sub

        ''' <summary>
        ''' Append a parameter to the url string using standard naming and a function to format the value and depending on the condition expression
        ''' </summary>
        ''' <param name="strBuild">The current url string builder object</param>
        ''' <param name="parameterName">The parameter name</param>
        ''' <param name="parameterLambda">The function to create the parameter value</param>
        ''' <param name="checkLambda">The condition to check to know if the result need to be appended</param>
        ''' <remarks></remarks>
        Private Shared Sub AppendParameter(ByVal strBuild As System.Text.StringBuilder, ByVal parameterName As String, ByVal parameterLambda As Func(Of Object), ByVal checkLambda As Func(Of Boolean))

            ' The value lambda runs only after the condition passes. That is why callers wrap
            ' Nullable.Value as Function() x.Value together with Function() x.HasValue. Passing
            ' x.Value directly would throw InvalidOperationException when x is empty, before the
            ' condition is ever checked.
            If checkLambda.Invoke Then

                If Not strBuild.ToString.EndsWith("?") Then
                    strBuild.Append("&")
                End If

                strBuild.AppendFormat("{0}={1}", parameterName, Uri.EscapeDataString(Convert.ToString(parameterLambda.Invoke)))

            End If

        End Sub

#End Region

    End Class

#End Region


End Namespace
