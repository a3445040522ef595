/*
 * Synchronous, uncached JSON fetches against the partner REST endpoints: each method builds a URL
 * with RequestUrlHelper, reads the response body as a string through _Requester, and hands it to
 * _JsonParser to get either one JsonObject or a sequence of them. The user-specific calls pass the
 * session id as a second argument to GetResponse instead of putting it in the URL. No method here
 * catches exceptions, so requester and parser failures reach the caller. Two helpers turn a keyed
 * JsonObject into Media entities through AutoMapper.
 */
#region NameSpaces

using EVROVAN.Utilities;
using EVROVAN.Entities;
using EVROVAN.Services.Interfaces;
using System.Collections.Generic;
using System.Linq;
using AutoMapper;

#endregion

namespace EVROVAN.Services.Implementations.Rest
{
    public partial class PartnerService : BaseService, IPartnerService
    {
        public IEnumerable<Json.JsonObject> GetCountries(int languageId)
        {
            string response = this._Requester.GetResponse(RequestUrlHelper.GetCountriesUrl(languageId));

            return this._JsonParser.ParseIntoArrayObjects(response);
        }

        public Json.JsonObject GetMediaDataByIndex(int mediaId, int languageId, SearchThumbnailSize thumbnailSize)
        {
            string response = this._Requester.GetResponse(RequestUrlHelper.GetMediaDataUrl(mediaId, languageId, thumbnailSize));

            return this._JsonParser.ParseIntoSingleObject(response);
        }

        public Json.JsonObject GetMediaBulkData(int languageId, IEnumerable<int> mediaIds, SearchThumbnailSize thumbnailSize)
        {
            string response = this._Requester.GetResponse(RequestUrlHelper.GetBulkMediaDataUrl(mediaIds, languageId, thumbnailSize));

            return this._JsonParser.ParseIntoSingleObject(response);
        }

        /// <summary>
        /// Returns null for a null input. Otherwise it keeps only the entries whose values are
        /// nested JsonObjects and maps each one to Media, so for {"12": {...}, "total": 1} only the
        /// "12" entry yields a Media. ToList makes the result a materialized list.
        /// </summary>
        public IEnumerable<Media> MediaListConversion(Json.JsonObject jsonObj)
        {
            if (jsonObj == null)
                return null;

            return jsonObj.Keys.Where(k => jsonObj[k] is Json.JsonObject).Select(k => Mapper.Map<Json.JsonObject, Media>(jsonObj[k] as Json.JsonObject)).ToList();
        }

        /// <summary>
        /// Uses the same filter and mapping as MediaListConversion but returns only the first
        /// nested object in Keys enumeration order, or null when there is none. A null jsonObj is
        /// not guarded and throws.
        /// </summary>
        public Media ConvertToMedium(Json.JsonObject jsonObj)
        {
            return jsonObj.Keys.Where(k => jsonObj[k] is Json.JsonObject).Select(k => Mapper.Map<Json.JsonObject, Media>(jsonObj[k] as Json.JsonObject)).FirstOrDefault();
        }

        public IEnumerable<Json.JsonObject> GetMediaGalleries(int mediaId, int languageId, SearchThumbnailSize thumbnailSize)
        {
            string response = this._Requester.GetResponse(RequestUrlHelper.GetMediaGalleriesUrl(mediaId, languageId, thumbnailSize));

            return this._JsonParser.ParseIntoArrayObjects(response);
        }

        public Json.JsonObject GetMediaComp(int mediaId)
        {
            string response = this._Requester.GetResponse(RequestUrlHelper.GetMediaCompUrl(mediaId));

            return this._JsonParser.ParseIntoSingleObject(response);
        }

        public IEnumerable<Json.JsonObject> GetHomePageImages(int languageId)
        {
            string response = this._Requester.GetResponse(RequestUrlHelper.GetHomePageImagesUrl(languageId));

            return this._JsonParser.ParseIntoArrayObjects(response);
        }

        public Json.JsonObject GetUserData(string sessionId)
        {
            // GetUserDataUrl takes no arguments, so the session id passed alongside it is the only
            // per-user input to the request.
            string response = this._Requester.GetResponse(RequestUrlHelper.GetUserDataUrl(), sessionId);

            return this._JsonParser.ParseIntoSingleObject(response);
        }

        public Json.JsonObject GetUserStats(string sessionId)
        {
            string response = this._Requester.GetResponse(RequestUrlHelper.GetUserStatsUrl(), sessionId);

            return this._JsonParser.ParseIntoSingleObject(response);
        }

        public IEnumerable<Json.JsonObject> GetUsersGalleries(string sessionId)
        {
            string response = this._Requester.GetResponse(RequestUrlHelper.GetUserGalleriesUrl(), sessionId);

            return this._JsonParser.ParseIntoArrayObjects(response);
        }
    }
}
