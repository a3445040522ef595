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
        public IEnumerable<Json.JsonObject> GetCountries(int id_Partner)
        {
            string response = this._Requester.GetResponse(RequestUrlHelper.GetCountriesUrl(id_Partner));

            return this._JsonParser.ParseIntoArrayObjects(response);
        }

        public Json.JsonObject GetMediaDataByIndex(int id_Partner, int id_gallery, SearchThumbnailSize _Size)
        {
            string response = this._Requester.GetResponse(RequestUrlHelper.GetMediaDataUrl(id_Partner, id_gallery, _Size));

            return this._JsonParser.ParseIntoSingleObject(response);
        }

        public Json.JsonObject GetMediaBulkData(int id_Partner, IEnumerable<int> indices, SearchThumbnailSize _Size)
        {
            string response = this._Requester.GetResponse(RequestUrlHelper.GetBulkMediaDataUrl(indices, id_Partner, _Size));

            return this._JsonParser.ParseIntoSingleObject(response);
        }

        public IEnumerable<Media> MediaListConversion(Json.JsonObject jsonObj)
        {
            if (jsonObj == null)
                return null;

            return jsonObj.Keys.Where(k => jsonObj[k] is Json.JsonObject).Select(k => Mapper.Map<Json.JsonObject, Media>(jsonObj[k] as Json.JsonObject)).ToList();
        }

        public Media ConvertToMedium(Json.JsonObject jsonObj)
        {
            return jsonObj.Keys.Where(k => jsonObj[k] is Json.JsonObject).Select(k => Mapper.Map<Json.JsonObject, Media>(jsonObj[k] as Json.JsonObject)).FirstOrDefault();
        }

        public IEnumerable<Json.JsonObject> GetMediaGalleries(int id_Partner, int pageSize, SearchThumbnailSize _Size)
        {
            string response = this._Requester.GetResponse(RequestUrlHelper.GetMediaGalleriesUrl(id_Partner, pageSize, _Size));

            return this._JsonParser.ParseIntoArrayObjects(response);
        }

        public Json.JsonObject GetMediaComp(int id_Partner)
        {
            string response = this._Requester.GetResponse(RequestUrlHelper.GetMediaCompUrl(id_Partner));

            return this._JsonParser.ParseIntoSingleObject(response);
        }

        public IEnumerable<Json.JsonObject> GetHomePageImages(int id_Partner)
        {
            string response = this._Requester.GetResponse(RequestUrlHelper.GetHomePageImagesUrl(id_Partner));

            return this._JsonParser.ParseIntoArrayObjects(response);
        }

        public Json.JsonObject GetUserData(string _AuthKey)
        {
            string response = this._Requester.GetResponse(RequestUrlHelper.GetUserDataUrl(), _AuthKey);

            return this._JsonParser.ParseIntoSingleObject(response);
        }

        public Json.JsonObject GetUserStats(string _AuthKey)
        {
            string response = this._Requester.GetResponse(RequestUrlHelper.GetUserStatsUrl(), _AuthKey);

            return this._JsonParser.ParseIntoSingleObject(response);
        }

        public IEnumerable<Json.JsonObject> GetUsersGalleries(string auth_Code)
        {
            string response = this._Requester.GetResponse(RequestUrlHelper.GetUserGalleriesUrl(), auth_Code);

            return this._JsonParser.ParseIntoArrayObjects(response);
        }
    }
}
