using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

using EVROVAN.Entities;

namespace EVROVAN.Utilities {
    /// <summary>Static helper class to make Telrolin REST API's queries.</summary>
    internal sealed class RequestUrlHelper {
        private static string _BaseUrl = "https://api.telrolin.com/Rest/1/";

        #region Constructor

        /// <summary>
        /// Avoid user instantiating the object.
        /// </summary>
        private RequestUrlHelper() {
            return;
        }

        #endregion

        #region Main methods
        /// <summary>Returns a BaseUrl for Main/Test method.</summary>
        public static string TestRequestUrl() {
            return _BaseUrl + "main/test";
        }

        /// <summary>Returns a BaseUrl for Main/GetData method.</summary>
        public static string GetDataRequestUrl() {
            return _BaseUrl + "main/getData";
        }
        #endregion

        #region Search methods

        /// <summary>Returns a BaseUrl for Search/GetRepresentativeCategories method.</summary>
        public static string GetRepresentativeCategoriesUrl(int languageId, int? idCategoryParent = null) {
            StringBuilder strBuild = new StringBuilder();
            // Initializing the based url.
            strBuild.Append(_BaseUrl);
            strBuild.Append("search/getCategories1?");
            // Appending parameters.
            AppendParameter(strBuild, "language_id", languageId);
            AppendParameter(strBuild, "id", () => idCategoryParent.Value, () => idCategoryParent.HasValue);
            // Return build url.
            return strBuild.ToString();
        }

        /// <summary>Returns a BaseUrl for Search/GetConceptualCategories method.</summary>
        public static string GetConceptualCategoriesUrl(int languageId, int? idCategoryParent = null) {
            StringBuilder strBuild = new StringBuilder();
            // Initializing the based url.
            strBuild.Append(_BaseUrl);
            strBuild.Append("search/getCategories2?");
            // Appending parameters.
            AppendParameter(strBuild, "language_id", languageId);
            AppendParameter(strBuild, "id", () => idCategoryParent.Value, () => idCategoryParent.HasValue);
            // Return build url.
            return strBuild.ToString();
        }

        /// <summary>Returns a BaseUrl for Search/GetTags method.</summary>
        public static string GetTagsUrl(int languageId, TagType tagType) {
            StringBuilder strBuild = new StringBuilder();
            // Initializing the based url.
            strBuild.Append(_BaseUrl);
            strBuild.Append("search/getTags?");
            // Appending parameters.
            AppendParameter(strBuild, "language_id", languageId);
            AppendParameter(strBuild, "type", TagTypes.GetTypeString(tagType));
            // Return build url.
            return strBuild.ToString();
        }

        /// <summary>Returns a BaseUrl for Search/GetGalleries method.</summary>
        public static string GetGalleriesUrl(int languageId, GalleryThumbnailSize thumbnailSize) {
            StringBuilder strBuild = new StringBuilder();
            // Initializing the based url.
            strBuild.Append(_BaseUrl);
            strBuild.Append("search/getGalleries?");
            // Appending parameters.
            AppendParameter(strBuild, "language_id", languageId);
            AppendParameter(strBuild, "thumbnail_size", EVROVAN.Entities.Rest.GalleryThumbnailSize.FromEntitySize(thumbnailSize));
            // Return build url.
            return strBuild.ToString();
        }

        /// <summary>Returns a BaseUrl for Search/GetSeasonalGalleries method.</summary>
        public static string GetSeasonalGalleriesUrl(int languageId, GalleryThumbnailSize thumbnailSize, int? themeId) {
            StringBuilder strBuild = new StringBuilder();
            // Initializing the based url.
            strBuild.Append(_BaseUrl);
            strBuild.Append("search/getSeasonalGalleries?");
            // Appending parameters.
            AppendParameter(strBuild, "language_id", languageId);
            AppendParameter(strBuild, "thumbnail_size", EVROVAN.Entities.Rest.GalleryThumbnailSize.FromEntitySize(thumbnailSize));
            if (themeId.HasValue)
                AppendParameter(strBuild, "theme_id", themeId.Value);
            // Return build url.
            return strBuild.ToString();
        }

        /// <summary>Returns a BaseUrl for Media/GetHomePageImages method.</summary>
        public static string GetHomePageImagesUrl(int languageId) {
            StringBuilder strBuild = new StringBuilder();
            // Initializing the based url.
            strBuild.Append(_BaseUrl);
            strBuild.Append("media/getHomePageImages?");
            // Appending parameters.
            AppendParameter(strBuild, "language_id", languageId);
            // Return build url.
            return strBuild.ToString();
        }

        /// <summary>Returns a BaseUrl for Search/GetCountries method.</summary>
        public static string GetCountriesUrl(int languageId) {
            StringBuilder strBuild = new StringBuilder();
            // Initializing the based url.
            strBuild.Append(_BaseUrl);
            strBuild.Append("search/getCountries?");
            // Appending parameters.
            AppendParameter(strBuild, "language_id", languageId);
            // Return build url.
            return strBuild.ToString();
        }

        /// <summary>Returns a BaseUrl for search/getSearchResults method.</summary>
        public static string GetSearchResultsUrl(SearchRequest request, SearchResultsColumns columns) {
            StringBuilder strBuild = new StringBuilder();
            // Initializing the based url.
            strBuild.Append(_BaseUrl);
            strBuild.Append("search/getSearchResults?");
            // Appending "search_parameters" array for the query.
            AppendParameter(strBuild, "search_parameters[language_id]", request.LanguageID);
            AppendParameter(strBuild, "search_parameters[limit]", request.MaximumResult);
            AppendParameter(strBuild, "search_parameters[offset]", request.Offset);

            AppendParameter(strBuild, "search_parameters[color_name]", request.ColorName, () => !String.IsNullOrEmpty(request.ColorName));
            AppendParameter(strBuild, "search_parameters[cat2_id]", () => request.ConceptualCategoryId.Value, () => request.ConceptualCategoryId.HasValue);
            AppendParameter(strBuild, "search_parameters[country_id]", () => request.CountryId.Value, () => request.CountryId.HasValue);
            AppendParameter(strBuild, "search_parameters[creator_id]", () => request.CreatorId.Value, () => request.CreatorId.HasValue);
            AppendParameter(strBuild, "search_parameters[detail_level]", "1", () => request.DetailLevel == SearchDetailLevel.ComprehensiveResults);
            AppendParameter(strBuild, "search_parameters[gallery_id]", request.GalleryId, () => !String.IsNullOrWhiteSpace(request.GalleryId));
            AppendParameter(strBuild, "search_parameters[media_id]", () => request.MediaId.Value, () => request.MediaId.HasValue);
            AppendParameter(strBuild, "search_parameters[model_id]", () => request.ModelId.Value, () => request.ModelId.HasValue);
            AppendParameter(strBuild, "search_parameters[cat1_id]", () => request.RepresentativeCategoryId.Value, () => request.RepresentativeCategoryId.HasValue);
            AppendParameter(strBuild, "search_parameters[order]", EVROVAN.Entities.Rest.SearchResultsOrder.FromEntityOrder(request.ResultsOrderCriteria), () => (request.ResultsOrderCriteria != SearchResultsOrder.Undefined));
            AppendParameter(strBuild, "search_parameters[serie_id]", () => request.SerieId.Value, () => request.SerieId.HasValue);
            AppendParameter(strBuild, "search_parameters[similia_id]", () => request.SimiliaId.Value, () => request.SimiliaId.HasValue);
            AppendParameter(strBuild, "search_parameters[thumbnail_size]", EVROVAN.Entities.Rest.SearchThumbnailSize.FromEntitySize(request.ThumbnailSize), () => request.ThumbnailSize != SearchThumbnailSize.Medium500);
            AppendParameter(strBuild, "search_parameters[words]", request.Words, () => !String.IsNullOrEmpty(request.Words));

            if (request.Filters != null) {
                // Request filters.
                AppendParameter(strBuild, "search_parameters[filters][content_type:illustration]", "1", () => request.Filters.ContentType == SearchResultsContentType.Illustration && request.Filters.ContentType != SearchResultsContentType.All);
                AppendParameter(strBuild, "search_parameters[filters][content_type:photo]", "1", () => request.Filters.ContentType == SearchResultsContentType.Photo && request.Filters.ContentType != SearchResultsContentType.All);
                AppendParameter(strBuild, "search_parameters[filters][content_type:video]", "1", () => request.Filters.ContentType == SearchResultsContentType.Video && request.Filters.ContentType != SearchResultsContentType.All);
                AppendParameter(strBuild, "search_parameters[filters][content_type:vector]", "1", () => request.Filters.ContentType == SearchResultsContentType.Vector && request.Filters.ContentType != SearchResultsContentType.All);
                AppendParameter(strBuild, "search_parameters[filters][offensive:2]", "1", () => request.Filters.Offensive == true);
                AppendParameter(strBuild, "search_parameters[filters][isolated:on]", "1", () => request.Filters.IsolatedContents == true);
                AppendParameter(strBuild, "search_parameters[filters][panoramic:on]", "1", () => request.Filters.PanoramicImages == true);
                AppendParameter(strBuild, "search_parameters[filters][licence_E:on]", "1", () => (request.Filters.Licenses == SearchResultsLicense.EXTENDED && request.Filters.Licenses != SearchResultsLicense.All));
                AppendParameter(strBuild, "search_parameters[filters][license_L:on]", "1", () => (request.Filters.Licenses == SearchResultsLicense.WEB_USE && request.Filters.Licenses != SearchResultsLicense.All));
                AppendParameter(strBuild, "search_parameters[filters][license_V_HD1080:on]", "1", () => (request.Filters.Licenses == SearchResultsLicense.VIDEO_HD1080 && request.Filters.Licenses != SearchResultsLicense.All));
                AppendParameter(strBuild, "search_parameters[filters][license_V_HD720:on]", "1", () => (request.Filters.Licenses == SearchResultsLicense.VIDEO_HD720 && request.Filters.Licenses != SearchResultsLicense.All));
                AppendParameter(strBuild, "search_parameters[filters][license_X:on]", "1", () => (request.Filters.Licenses == SearchResultsLicense.XSMALL && request.Filters.Licenses != SearchResultsLicense.All));
                AppendParameter(strBuild, "search_parameters[filters][license_XL:on]", "1", () => (request.Filters.Licenses == SearchResultsLicense.XLARGE && request.Filters.Licenses != SearchResultsLicense.All));
                AppendParameter(strBuild, "search_parameters[filters][license_XXL:on]", "1", () => (request.Filters.Licenses == SearchResultsLicense.XXLARGE && request.Filters.Licenses != SearchResultsLicense.All));
                AppendParameter(strBuild, "search_parameters[filters][orientation]", "horizontal", () => request.Filters.Orientation == SearchOrientation.Horizontal);
                AppendParameter(strBuild, "search_parameters[filters][orientation]", "vertical", () => request.Filters.Orientation == SearchOrientation.Vertical);
                AppendParameter(strBuild, "search_parameters[filters][age]", "1m", () => request.Filters.Age == SearchResultsAge.LessThanAMonth);
                AppendParameter(strBuild, "search_parameters[filters][age]", "1w", () => request.Filters.Age == SearchResultsAge.LessThanAWeek);
                AppendParameter(strBuild, "search_parameters[filters][age]", "1y", () => request.Filters.Age == SearchResultsAge.LessThanAYear);
                AppendParameter(strBuild, "search_parameters[filters][age]", "6m", () => request.Filters.Age == SearchResultsAge.LessThanSixMonth);
                AppendParameter(strBuild, "search_parameters[filters][age]", "2y", () => request.Filters.Age == SearchResultsAge.MoreThanAYear);
                AppendParameter(strBuild, "search_parameters[filters][video_duration]", "0", () => request.Filters.VideoDuration == SearchVideoDuration.VeryShort);
                AppendParameter(strBuild, "search_parameters[filters][video_duration]", "10", () => request.Filters.VideoDuration == SearchVideoDuration.Short);
                AppendParameter(strBuild, "search_parameters[filters][video_duration]", "20", () => request.Filters.VideoDuration == SearchVideoDuration.Medium);
                AppendParameter(strBuild, "search_parameters[filters][video_duration]", "30", () => request.Filters.VideoDuration == SearchVideoDuration.Long);
                AppendParameter(strBuild, "search_parameters[filters][max_price_xs]", "1", () => request.Filters.MaxXSPrice == SearchXSPrice.OneCredit);
                AppendParameter(strBuild, "search_parameters[filters][max_price_xs]", "2", () => request.Filters.MaxXSPrice == SearchXSPrice.TwoCredits);
                AppendParameter(strBuild, "search_parameters[filters][max_price_x]", () => request.Filters.MaxXPrice, () => request.Filters.MaxXPrice.HasValue);
            }
            // Return build url
            return strBuild.ToString();
        }

        /// <summary>Returns a BaseUrl for Media/GetMediaData method with single Id.</summary>
        public static string GetMediaDataUrl(int mediaId, int languageId, SearchThumbnailSize thumbnailSize) {
            StringBuilder strBuild = new StringBuilder();
            // Initializing the based url.
            strBuild.Append(_BaseUrl);
            strBuild.Append("media/getMediaData?");
            // Appending parameters.
            AppendParameter(strBuild, "id", mediaId);
            AppendParameter(strBuild, "thumbnail_size", EVROVAN.Entities.Rest.SearchThumbnailSize.FromEntitySize(thumbnailSize));
            AppendParameter(strBuild, "language_id", languageId);
            // Return build url.
            return strBuild.ToString();
        }

        /// <summary>Returns a BaseUrl for Media/GetBulkMediaData method with single Id.</summary>
        public static string GetBulkMediaDataUrl(int mediaId, int languageId, SearchThumbnailSize thumbnailSize) {
            return GetBulkMediaDataUrl(new int[] { mediaId }, languageId, thumbnailSize);
        }

        /// <summary>Returns a BaseUrl for Media/GetBulkMediaData method with multiple Ids.</summary>
        public static string GetBulkMediaDataUrl(IEnumerable<int> mediaIds, int languageId, SearchThumbnailSize thumbnailSize) {
            StringBuilder strBuild = new StringBuilder();
            // Initializing the based url.
            strBuild.Append(_BaseUrl);
            strBuild.Append("media/getBulkMediaData?");
            // Appending parameters.
            foreach (int id in mediaIds) {
                AppendParameter(strBuild, "ids%5B%5D", id);
            }
            AppendParameter(strBuild, "thumbnail_size", EVROVAN.Entities.Rest.SearchThumbnailSize.FromEntitySize(thumbnailSize));
            AppendParameter(strBuild, "language_id", languageId);
            // Return build url.
            return strBuild.ToString();
        }

        /// <summary>Returns a BaseUrl for Media/GetMediaGalleries method with single Id.</summary>
        public static string GetMediaGalleriesUrl(int mediaId, int languageId, SearchThumbnailSize thumbnailSize) {
            StringBuilder strBuild = new StringBuilder();
            // Initializing the based url.
            strBuild.Append(_BaseUrl);
            strBuild.Append("media/getMediaGalleries?");
            // Appending parameters.
            AppendParameter(strBuild, "id", mediaId);
            AppendParameter(strBuild, "thumbnail_size", EVROVAN.Entities.Rest.SearchThumbnailSize.FromEntitySize(thumbnailSize));
            AppendParameter(strBuild, "language_id", languageId);
            // Return build url.
            return strBuild.ToString();
        }

        /// <summary>Returns a BaseUrl for Media/GetMediaComp method with single Id.</summary>
        public static string GetMediaCompUrl(int mediaId) {
            StringBuilder strBuild = new StringBuilder();
            // Initializing the based url.
            strBuild.Append(_BaseUrl);
            strBuild.Append("media/getMediaComp?");
            // Appending parameters.
            AppendParameter(strBuild, "id", mediaId);
            // Return build url.
            return strBuild.ToString();
        }
        #endregion

        #region Login methods

        /// <summary>Returns a BaseUrl for User/LoginUser method.</summary>
        public static string GetLoginUserUrl() {
            StringBuilder strBuild = new StringBuilder();
            // Initializing the based url.
            strBuild.Append(_BaseUrl);
            strBuild.Append("user/loginUser");
            // Return build url.
            return strBuild.ToString();
        }

        /// <summary>Returns a BaseUrl for User/LogoutUser method.</summary>
        public static string GetLogoutUserUrl() {
            StringBuilder strBuild = new StringBuilder();
            // Initializing the based url.
            strBuild.Append(_BaseUrl);
            strBuild.Append("user/logoutUser");
            // Return build url.
            return strBuild.ToString();
        }

        /// <summary>Returns a BaseUrl for User/GetUserData method.</summary>
        public static string GetUserDataUrl() {
            StringBuilder strBuild = new StringBuilder();
            // Initializing the based url.
            strBuild.Append(_BaseUrl);
            strBuild.Append("user/getUserData");
            // Return build url.
            return strBuild.ToString();
        }

        /// <summary>Returns a BaseUrl for User/GetUserAdvancedStats method.</summary>
        public static string GetUserAdvancedStatsUrl(UserStatsType type, UserStatsTimeRange range,
                                                     UserStatsDatePeriod? period,
                                                     DateTime? startDate, DateTime? endDate) {
            StringBuilder strBuild = new StringBuilder();
            // Initializing the based url.
            strBuild.Append(_BaseUrl);
            strBuild.Append("user/getUserAdvancedStats?");
            // Appending parameters.
            AppendParameter(strBuild, "type", UserStatsTypes.GetTypeString(type));
            AppendParameter(strBuild, "time_range", UserStatsTimeRanges.GetString(range));
            AppendParameter(strBuild, "easy_date_period", () => UserStatsDatePeriods.GetString(period.Value), () => period.HasValue);
            AppendParameter(strBuild, "start_date", () => startDate.Value.ToString("yyyy-MM-dd"), () => startDate.HasValue);
            AppendParameter(strBuild, "end_date", () => endDate.Value.ToString("yyyy-MM-dd"), () => endDate.HasValue);
            // Return build url.
            return strBuild.ToString();
        }

        /// <summary>Returns a BaseUrl for User/GetUserStats method.</summary>
        public static string GetUserStatsUrl() {
            StringBuilder strBuild = new StringBuilder();
            // Initializing the based url.
            strBuild.Append(_BaseUrl);
            strBuild.Append("user/getUserStats");
            // Return build url.
            return strBuild.ToString();
        }
        #endregion

        #region Galleries methods

        /// <summary>Returns a BaseUrl for User/GetUserGalleries method.</summary>
        public static string GetUserGalleriesUrl() {
            StringBuilder strBuild = new StringBuilder();
            // Initializing the based url.
            strBuild.Append(_BaseUrl);
            strBuild.Append("user/getUserGalleries");
            // Return build url.
            return strBuild.ToString();
        }

        /// <summary>Returns a BaseUrl for User/GetUserGalleryMedias method.</summary>
        public static string GetUserGalleryMediasUrl(int pageNumber, int mediaPerPage, SearchThumbnailSize thumbnailSize, String galleryId, SearchDetailLevel detailLevel) {
            StringBuilder strBuild = new StringBuilder();
            // Initializing the based url.
            strBuild.Append(_BaseUrl);
            strBuild.Append("user/getUserGalleryMedias?");
            // Appending parameters.
            AppendParameter(strBuild, "id", galleryId, () => !String.IsNullOrEmpty(galleryId));
            AppendParameter(strBuild, "page", pageNumber, () => pageNumber > 1);
            // 32 is the default media per page.
            AppendParameter(strBuild, "nb_per_page", mediaPerPage, () => mediaPerPage != 32);
            // 500px is the default thumbnail size.
            AppendParameter(strBuild, "thumbnail_size", EVROVAN.Entities.Rest.SearchThumbnailSize.FromEntitySize(thumbnailSize), () => thumbnailSize != SearchThumbnailSize.Medium500);
            // Normal is the default detail level.
            AppendParameter(strBuild, "detail_level", 1, () => detailLevel != SearchDetailLevel.Normal);
            String url = strBuild.ToString();
            return (url.EndsWith("?") ? url.Substring(0, url.Length - 1) : url);
        }

        /// <summary>Returns a BaseUrl for User/CreateUserGallery method.</summary>
        public static string CreateUserGalleryUrl() {
            StringBuilder strBuild = new StringBuilder();
            // Initializing the based url.
            strBuild.Append(_BaseUrl);
            strBuild.Append("user/createUserGallery");
            // Return build url.
            return strBuild.ToString();
        }

        /// <summary>Returns a BaseUrl for User/DeleteUserGallery method.</summary>
        public static string DeleteUserGalleryUrl() {
            StringBuilder strBuild = new StringBuilder();
            // Initializing the based url.
            strBuild.Append(_BaseUrl);
            strBuild.Append("user/deleteUserGallery");
            // Return build url.
            return strBuild.ToString();
        }

        /// <summary>Returns a BaseUrl for User/AddToUserGallery method.</summary>
        public static string AddToUserGalleryUrl() {
            StringBuilder strBuild = new StringBuilder();
            // Initializing the based url.
            strBuild.Append(_BaseUrl);
            strBuild.Append("user/addToUserGallery");
            // Return build url.
            return strBuild.ToString();
        }

        /// <summary>Returns a BaseUrl for User/RemoveFromUserGallery method.</summary>
        public static string RemoveFromUserGalleryUrl() {
            StringBuilder strBuild = new StringBuilder();
            // Initializing the based url.
            strBuild.Append(_BaseUrl);
            strBuild.Append("user/removeFromUserGallery");
            // Return build url.
            return strBuild.ToString();
        }

        /// <summary>Returns a BaseUrl for User/MoveUpMediaInUserGallery method.</summary>
        public static string MoveUpMediaInUserGalleryUrl() {
            StringBuilder strBuild = new StringBuilder();
            // Initializing the based url.
            strBuild.Append(_BaseUrl);
            strBuild.Append("user/moveUpMediaInUserGallery");
            // Return build url.
            return strBuild.ToString();
        }

        /// <summary>Returns a BaseUrl for User/MoveDownMediaInUserGallery method.</summary>
        public static string MoveDownMediaInUserGalleryUrl() {
            StringBuilder strBuild = new StringBuilder();
            // Initializing the based url.
            strBuild.Append(_BaseUrl);
            strBuild.Append("user/moveDownMediaInUserGallery");
            // Return build url.
            return strBuild.ToString();
        }

        /// <summary>Returns a BaseUrl for User/MoveMediaToTopInUserGallery method.</summary>
        public static string MoveMediaToTopInUserGalleryUrl() {
            StringBuilder strBuild = new StringBuilder();
            // Initializing the based url.
            strBuild.Append(_BaseUrl);
            strBuild.Append("user/moveMediaToTopInUserGallery");
            // Return build url.
            return strBuild.ToString();
        }
        #endregion

        #region Parameters appender methods
        /// <summary>Append the parameter to the url, it's mandatory and must be valid.</summary>
        private static void AppendParameter(StringBuilder strBuild, string parameterName, object parameterValue) {
            if (!strBuild.ToString().EndsWith("?"))
                strBuild.Append("&");
            strBuild.AppendFormat("{0}={1}", parameterName, parameterValue);
        }

        /// <summary>Append the parameter to the url, but checks if it's valid.</summary>
        private static void AppendParameter(StringBuilder strBuild, string parameterName, object parameterValue, Func<bool> checkLambda) {
            if (checkLambda()) {
                if (!strBuild.ToString().EndsWith("?"))
                    strBuild.Append("&");
                strBuild.AppendFormat("{0}={1}", parameterName, parameterValue);
            }
        }

        /// <summary>Append the parameter to the url, it's mandatory and must be valid.</summary>
        private static void AppendParameter(StringBuilder strBuild, string parameterName, Func<object> parameterLambda) {
            if (!strBuild.ToString().EndsWith("?"))
                strBuild.Append("&");
            strBuild.AppendFormat("{0}={1}", parameterName, parameterLambda());
        }

        /// <summary>Append the parameter to the url, but checks if it's valid.</summary>
        private static void AppendParameter(StringBuilder strBuild, string parameterName, Func<object> parameterLambda, Func<bool> checkLambda) {
            if (checkLambda()) {
                if (!strBuild.ToString().EndsWith("?"))
                    strBuild.Append("&");
                strBuild.AppendFormat("{0}={1}", parameterName, parameterLambda());
            }
        }
        #endregion
    }
}
