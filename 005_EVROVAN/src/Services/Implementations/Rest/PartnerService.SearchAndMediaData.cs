/*
 * Fetches search results, single media records and batches of media records from a REST endpoint,
 * each in a blocking form and an asynchronous form that reports through a completion event. The
 * request URL built by RequestUrlHelper, paired with an operation name, is also the key used to
 * read and write the result cache, so a later call with equal arguments can be answered without a
 * request. Responses are parsed into JsonObject trees and turned into Media entities with
 * AutoMapper. Asynchronous calls pack their arguments into a Tuple passed as state to the
 * requester, and the matching callback unpacks it to rebuild the cache key and fill the event
 * arguments. Web failures reach handlers as an Error built from the WebException, while the
 * blocking methods hand exceptions to ManageException.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using EVROVAN.Services.Interfaces;
using EVROVAN.Entities;
using AutoMapper;
using EVROVAN.Json;
using EVROVAN.Services.EventArgs;
using EVROVAN.Utilities;
using System.Net;

namespace EVROVAN.Services.Implementations.Rest
{
    public partial class PartnerService : BaseService, IPartnerService
    {
        #region GetCountries

        /// <summary>
        /// Explicit accessors keep handlers in the GetCountriesCompletedEvent delegate field;
        /// Delegate.Combine on a null field simply yields the added handler, and Delegate.Remove of
        /// a handler that was never added leaves the field unchanged.
        /// </summary>
        public event IPartnerService.GetCountriesCompletedEventHandler GetCountriesCompleted
        {
            add
            {
                GetCountriesCompletedEvent = (IPartnerService.GetCountriesCompletedEventHandler)Delegate.Combine(GetCountriesCompletedEvent, value);
            }
            remove
            {
                GetCountriesCompletedEvent = (IPartnerService.GetCountriesCompletedEventHandler)Delegate.Remove(GetCountriesCompletedEvent, value);
            }
        }

        #endregion

        #region GetSearchResults

        /// <summary>
        /// Returns one response's media and writes nb_results into numberOfResults. The cache is
        /// read only when useCache is true, but every freshly fetched result is written back, so a
        /// later call with useCache set can reuse it. The key is the operation name plus the URL
        /// built from request and columns, so changing either gives a separate entry.
        /// </summary>
        public IEnumerable<Media> GetSearchResults(SearchRequest request, ref int numberOfResults, SearchResultsColumns columns = SearchResultsColumns.All, bool useCache = false)
        {
            IEnumerable<Media> mediaList = null;
            try
            {        
                if (useCache)
                {
                    var mediasFromCache = GetResultFromCache<Tuple<IEnumerable<Media>, int>>("GetSearchResults", RequestUrlHelper.GetSearchResultsUrl(request, columns));
                    // A miss leaves mediaList null, which sends control into the request branch
                    // below; a hit restores both the list and the count from the stored Tuple.
                    if (mediasFromCache != null)
                    {
                        mediaList = mediasFromCache.Item1;
                        numberOfResults = mediasFromCache.Item2;
                    }
                }
                if (mediaList == null)
                {
                    string response = _Requester.GetResponse(RequestUrlHelper.GetSearchResultsUrl(request, columns));
                    JsonObject jsonObjectList = _JsonParser.ParseIntoSingleObject(response);
                    numberOfResults = jsonObjectList.GetValue<int>("nb_results");
                    // Only object-valued entries of the top-level object are taken, and each must
                    // hold its record under "media". For {"nb_results": 2, "a": {"media": {...}},
                    // "b": {"media": {...}}} the number is dropped by OfType and two Media are
                    // mapped.
                    var jsonObjects = jsonObjectList.Values.OfType<JsonObject>().Select(item => (JsonObject)item["media"]);
                    // ToList materializes the mapping here, so the cached Tuple holds a finished
                    // list rather than a query that would map again on each enumeration.
                    mediaList = Mapper.Map<IEnumerable<JsonObject>, IEnumerable<Media>>(jsonObjects).ToList();
                    // The count is stored next to the list because a cache hit has to restore
                    // numberOfResults as well as the media.
                    SetResultInCache("GetSearchResults", RequestUrlHelper.GetSearchResultsUrl(request, columns), new Tuple<IEnumerable<Media>, int>(mediaList, numberOfResults));
                }
            }
            catch (Exception ex)
            {
                // If ManageException returns, mediaList is returned as it stands: null when the
                // request or parsing failed, or the mapped list when only the cache store threw.
                ManageException(ex);
            }

            return mediaList;
        }

        /// <summary>
        /// Asks for all result columns.
        /// </summary>
        public void GetSearchResultsAsync(SearchRequest request, object userState, bool usecache = false)
        {
            GetSearchResultsAsync(request, SearchResultsColumns.All, userState, usecache);
        }

        /// <summary>
        /// When usecache is true and the cache holds an entry, GetSearchResultsCompleted is raised
        /// synchronously, before this method returns; otherwise the event comes later from
        /// GetSearchResultsAsyncCallback.
        /// </summary>
        public void GetSearchResultsAsync(SearchRequest request, SearchResultsColumns columns, object userState, bool usecache = false)
        {
            try
            {
                IEnumerable<Media> mediaList = null;
                int numberOfResults = 0;

                if (usecache)
                {
                    var mediasFromCache = GetResultFromCache<Tuple<IEnumerable<Media>, int>>("GetSearchResults", RequestUrlHelper.GetSearchResultsUrl(request, columns));
                    if (mediasFromCache != null)
                    {
                        mediaList = mediasFromCache.Item1;
                        numberOfResults = mediasFromCache.Item2;
                    }
                }

                if (mediaList == null)
                {
                    // The Tuple carries request and columns so the callback can rebuild the same
                    // cache key, and userState so it can be handed back; the callback casts to
                    // this exact Tuple type, so both sides must change together.
                    _Requester.GetResponseAsync(RequestUrlHelper.GetSearchResultsUrl(request, columns), GetSearchResultsAsyncCallback, new Tuple<SearchRequest, SearchResultsColumns, object>(request, columns, userState));
                }
                else
                {                    
                    OnGetSearchResultsCompleted(new GetSearchResultsCompletedEventArgs()
                    {
                        Error = null,
                        Result = true,
                        MediaList = mediaList,
                        UserState = userState,
                        NumberOfResults = numberOfResults,
                        Request = request,
                        Columns = columns
                    });
                }
            }
            catch (Exception ex)
            {
                // The try also covers the cache read and the synchronous raise on a hit. Only a
                // WebException becomes a failed event with NumberOfResults -1; anything else is
                // rethrown to the caller by the bare throw.
                if (ex is WebException)
                {
                    WebException webEx = (WebException)ex;
                    OnGetSearchResultsCompleted(new GetSearchResultsCompletedEventArgs()
                    {
                        Error = CreateErrorFromWebException(webEx),
                        Result = false,
                        MediaList = null,
                        UserState = userState,
                        NumberOfResults = -1,
                        Request = request,
                        Columns = columns
                    });
                }
                else
                    throw;
            }
        }

        /// <summary>
        /// Invoked by the requester when the call ends, with ex null when no error was reported. A
        /// response that parses to null gives a failed event with the default message and an empty
        /// code; a WebException gives one built from that exception; both report NumberOfResults
        /// -1.
        /// </summary>
        private void GetSearchResultsAsyncCallback(string responseString, System.Exception ex, object stateObject)
        {
            var stateToSend = (Tuple<SearchRequest, SearchResultsColumns, object>)stateObject;
            GetSearchResultsCompletedEventArgs eventArg;

            if (ex == null)
            {
                JsonObject jsonObjectList = _JsonParser.ParseIntoSingleObject(responseString);
                if (jsonObjectList != null)
                {
                    // A missing nb_results yields -1 here instead of aborting the callback.
                    int numberOfResults = jsonObjectList.GetValue<int>("nb_results", -1);
                    var jsonObjects = jsonObjectList.Values.OfType<JsonObject>().Select(item => (JsonObject)item["media"]);
                    IEnumerable<Media> mediaList = Mapper.Map<IEnumerable<JsonObject>, IEnumerable<Media>>(jsonObjects);
                    // The key is rebuilt from state Items 1 and 2, the request and columns, so it
                    // equals the key that GetSearchResults and GetSearchResultsAsync read for the
                    // same arguments.
                    SetResultInCache("GetSearchResults", RequestUrlHelper.GetSearchResultsUrl(stateToSend.Item1, stateToSend.Item2), new Tuple<IEnumerable<Media>, int>(mediaList, numberOfResults));

                    eventArg = new GetSearchResultsCompletedEventArgs()
                    {
                        Error = null,
                        Result = true,
                        MediaList = mediaList,
                        UserState = stateToSend.Item3,
                        NumberOfResults = numberOfResults,
                        Request = stateToSend.Item1,
                        Columns = stateToSend.Item2
                    };
                }
                else
                {
                    eventArg = new GetSearchResultsCompletedEventArgs()
                    {
                        Error = new Error() { Code = "", Message = TelrolinErrorMessages.GetDefaultMessage() },
                        UserState = stateToSend.Item3,
                        Result = false,
                        MediaList = null,
                        NumberOfResults = -1,
                        Request = stateToSend.Item1,
                        Columns = stateToSend.Item2
                    };
                }
                OnGetSearchResultsCompleted(eventArg);
            }
            else
            {
                if (ex is WebException)
                {
                    WebException webEx = (WebException)ex;
                    OnGetSearchResultsCompleted(new GetSearchResultsCompletedEventArgs()
                    {
                        Error = CreateErrorFromWebException(webEx),
                        UserState = stateToSend.Item3,
                        Result = false,
                        MediaList = null,
                        NumberOfResults = -1,
                        Request = stateToSend.Item1,
                        Columns = stateToSend.Item2
                    });
                }
                else
                    throw ex;
            }
        }

        /// <summary>
        /// The null check is needed because the delegate field stays null until a handler is added.
        /// </summary>
        protected void OnGetSearchResultsCompleted(GetSearchResultsCompletedEventArgs e)
        {
            if (GetSearchResultsCompletedEvent != null)
            {
                GetSearchResultsCompletedEvent(this, e);
            }
        }

        public event IPartnerService.GetSearchResultsCompletedEventHandler GetSearchResultsCompleted
        {
            add
            {
                GetSearchResultsCompletedEvent = (IPartnerService.GetSearchResultsCompletedEventHandler)Delegate.Combine(GetSearchResultsCompletedEvent, value);
            }
            remove
            {
                GetSearchResultsCompletedEvent = (IPartnerService.GetSearchResultsCompletedEventHandler)Delegate.Remove(GetSearchResultsCompletedEvent, value);
            }
        }

        #endregion

        #region GetMediaData

        /// <summary>
        /// ExecuteQuery receives the operation name, a lambda that performs the request and parses
        /// the response, and the URL built from the same three arguments; the two remaining
        /// arguments are null here, whereas GetBulkMediaData passes a converter in the last one.
        /// </summary>
        public Media GetMediaData(int mediaId, int languageId, SearchThumbnailSize thumbnailSize)
        {            
            Media media = null;
            try
            {
                media = ExecuteQuery<Media>("GetMediaData", () =>
                {
                    string response = _Requester.GetResponse(RequestUrlHelper.GetMediaDataUrl(mediaId, languageId, thumbnailSize));
                    return _JsonParser.ParseIntoSingleObject(response);
                }, 
                RequestUrlHelper.GetMediaDataUrl(mediaId, languageId, thumbnailSize), null, null);                                    
            }
            catch (Exception ex)
            {
                // If ManageException returns, media keeps null, so callers see null for a failed
                // query as well as for a null result from ExecuteQuery.
                ManageException(ex);
            }

            return media;
        }

        /// <summary>
        /// There is no cache switch: the cache is always checked first, and a hit raises
        /// GetMediaDataCompleted before this method returns, with the caller's ids and size echoed
        /// in the arguments.
        /// </summary>
        public void GetMediaDataAsync(int mediaId, int languageId, SearchThumbnailSize thumbnailSize, object userState)
        {
            try
            {
                var mediaFromCache = GetResultFromCache<Media>("GetMediaData", RequestUrlHelper.GetMediaDataUrl(mediaId, languageId, thumbnailSize));
                if (mediaFromCache == null)
                {
                    _Requester.GetResponseAsync(RequestUrlHelper.GetMediaDataUrl(mediaId, languageId, thumbnailSize), GetMediaDataAsyncCallback, new Tuple<int, int, SearchThumbnailSize, object>(mediaId, languageId, thumbnailSize, userState));
                }
                else
                {
                    OnGetMediaDataCompleted(new GetMediaDataCompletedEventArgs()
                    {
                        Error = null,
                        Result = true,
                        Media = mediaFromCache,
                        UserState = userState,
                        MediaId = mediaId,
                        ThumbnailSize = thumbnailSize,
                        LanguageId = languageId
                    });
                }
            }
            catch (Exception ex)
            {
                if (ex is WebException)
                {
                    WebException webEx = (WebException)ex;
                    OnGetMediaDataCompleted(new GetMediaDataCompletedEventArgs()
                    {
                        Error = CreateErrorFromWebException(webEx),
                        Result = false,
                        Media = null,
                        UserState = userState,
                        MediaId = mediaId,
                        ThumbnailSize = thumbnailSize,
                        LanguageId = languageId
                    });
                }
                else
                    throw;                
            }
        }

        private void GetMediaDataAsyncCallback(string responseString, System.Exception ex, object stateObject)
        {
            // Items are mediaId, languageId, thumbnailSize and userState, in the order
            // GetMediaDataAsync packed them; the first three rebuild the cache URL.
            var stateToSend = (Tuple<int, int, SearchThumbnailSize, object>)stateObject;
            GetMediaDataCompletedEventArgs eventArg;

            if (ex == null)
            {
                JsonObject jsonObject = _JsonParser.ParseIntoSingleObject(responseString);
                if (jsonObject != null)
                {
                    // The whole response object maps to one Media, with no "media" unwrapping as
                    // in the search and bulk paths.
                    Media media = Mapper.Map<JsonObject, Media>(jsonObject);
                    SetResultInCache("GetMediaData", RequestUrlHelper.GetMediaDataUrl(stateToSend.Item1, stateToSend.Item2, stateToSend.Item3), media);
                    eventArg = new GetMediaDataCompletedEventArgs()
                    {
                        Error = null,
                        UserState = stateToSend.Item4,
                        Result = true,
                        Media = media,
                        MediaId = stateToSend.Item1,
                        LanguageId = stateToSend.Item2,
                        ThumbnailSize = stateToSend.Item3
                    };
                }
                else
                {
                    eventArg = new GetMediaDataCompletedEventArgs()
                    {
                        Error = new Error() { Code = "", Message = TelrolinErrorMessages.GetDefaultMessage() },
                        UserState = stateToSend.Item4,
                        Result = false,
                        Media = null,
                        MediaId = stateToSend.Item1,
                        LanguageId = stateToSend.Item2,
                        ThumbnailSize = stateToSend.Item3
                    };
                }
                OnGetMediaDataCompleted(eventArg);
            }
            else
            {
                if (ex is WebException)
                {
                    WebException webEx = (WebException)ex;
                    OnGetMediaDataCompleted(new GetMediaDataCompletedEventArgs()
                    {
                        Error = CreateErrorFromWebException(webEx),
                        UserState = stateToSend.Item4,
                        Result = false,
                        Media = null,
                        MediaId = stateToSend.Item1,
                        LanguageId = stateToSend.Item2,
                        ThumbnailSize = stateToSend.Item3
                    });
                }
                else
                    throw ex;
            }
        }

        protected void OnGetMediaDataCompleted(GetMediaDataCompletedEventArgs e)
        {
            if (GetMediaDataCompletedEvent != null)
            {
                GetMediaDataCompletedEvent(this, e);
            }
        }

        public event IPartnerService.GetMediaDataCompletedEventHandler GetMediaDataCompleted
        {
            add
            {
                GetMediaDataCompletedEvent = (IPartnerService.GetMediaDataCompletedEventHandler)Delegate.Combine(GetMediaDataCompletedEvent, value);
            }
            remove
            {
                GetMediaDataCompletedEvent = (IPartnerService.GetMediaDataCompletedEventHandler)Delegate.Remove(GetMediaDataCompletedEvent, value);
            }
        }

        #endregion

        #region GetBulkMediaData

        /// <summary>
        /// The converter keeps every top-level key except "cpt", reads each value as an object and
        /// maps its "media" entry. For keys "cpt", "10" and "11" two Media come back, in the key
        /// order of the parsed object. Any kept key whose value is not an object makes the cast
        /// throw, and that exception goes to ManageException.
        /// </summary>
        public IEnumerable<Media> GetBulkMediaData(IEnumerable<int> mediaIds, int languageId, SearchThumbnailSize thumbnailSize)
        {
            IEnumerable<Media> medias = null;
            try
            {
                medias = ExecuteQuery<IEnumerable<Media>>("GetBulkMediaData", () =>
                {
                    string response = _Requester.GetResponse(RequestUrlHelper.GetBulkMediaDataUrl(mediaIds, languageId, thumbnailSize));
                    return _JsonParser.ParseIntoSingleObject(response);
                }, RequestUrlHelper.GetBulkMediaDataUrl(mediaIds, languageId, thumbnailSize), null, (JsonObject jsonObjects) =>
                {
                    return jsonObjects.Keys.Where(item => item != "cpt").Select(item => ((JsonObject)jsonObjects[item])["media"]).Select(item => Mapper.Map<JsonObject, Media>((JsonObject)item)).ToList();
                });
            }
            catch (Exception ex)
            {
                ManageException(ex);
            }
            return medias;
        }

        /// <summary>
        /// The single id is wrapped in an array and the first mapped item taken, so a response with
        /// no media entries gives null.
        /// </summary>
        public Media GetBulkMediaData(int mediaId, int languageId, SearchThumbnailSize thumbnailSize)
        {
            return GetBulkMediaData(new[] { mediaId }, languageId, thumbnailSize).FirstOrDefault();
        }

        /// <summary>
        /// Same cache-first pattern as GetMediaDataAsync, keyed by the URL built from the whole id
        /// list, language and size.
        /// </summary>
        public void GetBulkMediaDataAsync(IEnumerable<int> mediaIds, int languageId, SearchThumbnailSize thumbnailSize, object userState)
        {
            try
            {
                var mediaFromCache = GetResultFromCache<IEnumerable<Media>>("GetBulkMediaData", RequestUrlHelper.GetBulkMediaDataUrl(mediaIds, languageId, thumbnailSize));
                if (mediaFromCache == null)
                {
                    _Requester.GetResponseAsync(RequestUrlHelper.GetBulkMediaDataUrl(mediaIds, languageId, thumbnailSize), GetBulkMediaDataAsyncCallback, new Tuple<IEnumerable<int>, int, SearchThumbnailSize, object>(mediaIds, languageId, thumbnailSize, userState));
                }
                else
                {
                    OnGetBulkMediaDataCompleted(new GetBulkMediaDataCompletedEventArgs()
                    {
                        Error = null,
                        Result = true,
                        Medias = mediaFromCache,
                        UserState = userState,
                        MediaIds = mediaIds,
                        ThumbnailSize = thumbnailSize,
                        LanguageId = languageId
                    });
                }
            }
            catch (Exception ex)
            {
                if (ex is WebException)
                {
                    WebException webEx = (WebException)ex;
                    OnGetBulkMediaDataCompleted(new GetBulkMediaDataCompletedEventArgs()
                    {
                        Error = CreateErrorFromWebException(webEx),
                        Result = false,
                        Medias = null,
                        UserState = userState,
                        MediaIds = mediaIds,
                        ThumbnailSize = thumbnailSize,
                        LanguageId = languageId
                    });
                }
                else
                    throw;
            }
        }

        /// <summary>
        /// The event for this overload still carries a list in Medias and a one-element array in
        /// MediaIds.
        /// </summary>
        public void GetBulkMediaDataAsync(int mediaId, int languageId, SearchThumbnailSize thumbnailSize, object userState)
        {
            GetBulkMediaDataAsync(new[] { mediaId }, languageId, thumbnailSize, userState);
        }

        private void GetBulkMediaDataAsyncCallback(string responseString, System.Exception ex, object stateObject)
        {
            var stateToSend = (Tuple<IEnumerable<int>, int, SearchThumbnailSize, object>)stateObject;
            GetBulkMediaDataCompletedEventArgs eventArg;

            if (ex == null)
            {
                JsonObject jsonObject = _JsonParser.ParseIntoSingleObject(responseString);
                if (jsonObject != null)
                {
                    // Same "cpt" filter and "media" unwrapping as the blocking converter; ToList
                    // fixes the list before it is cached and sent to handlers.
                    var media = jsonObject.Keys.Where(item => item != "cpt").Select(item => ((JsonObject)jsonObject[item])["media"]).Select(item => Mapper.Map<JsonObject, Media>((JsonObject)item)).ToList();
                    // The cast stores the list as IEnumerable<Media>, the type
                    // GetBulkMediaDataAsync asks for when reading the entry back.
                    SetResultInCache("GetBulkMediaData", RequestUrlHelper.GetBulkMediaDataUrl(stateToSend.Item1, stateToSend.Item2, stateToSend.Item3), (IEnumerable<Media>)media);
                    eventArg = new GetBulkMediaDataCompletedEventArgs()
                    {
                        Error = null,
                        UserState = stateToSend.Item4,
                        Result = true,
                        Medias = media,
                        MediaIds = stateToSend.Item1,
                        LanguageId = stateToSend.Item2,
                        ThumbnailSize = stateToSend.Item3
                    };
                }
                else
                {
                    eventArg = new GetBulkMediaDataCompletedEventArgs()
                    {
                        Error = new Error() { Code = "", Message = TelrolinErrorMessages.GetDefaultMessage() },
                        UserState = stateToSend.Item4,
                        Result = false,
                        Medias = null,
                        MediaIds = stateToSend.Item1,
                        LanguageId = stateToSend.Item2,
                        ThumbnailSize = stateToSend.Item3
                    };
                }
                OnGetBulkMediaDataCompleted(eventArg);
            }
            else
            {
                if (ex is WebException)
                {
                    WebException webEx = (WebException)ex;
                    OnGetBulkMediaDataCompleted(new GetBulkMediaDataCompletedEventArgs()
                    {
                        Error = CreateErrorFromWebException(webEx),
                        UserState = stateToSend.Item4,
                        Result = false,
                        Medias = null,
                        MediaIds = stateToSend.Item1,
                        LanguageId = stateToSend.Item2,
                        ThumbnailSize = stateToSend.Item3
                    });
                }
                else
                    throw ex;
            }
        }

        /// <summary>
        /// Does nothing when no handler is attached, since the field is null until one is added.
        /// </summary>
        protected void OnGetBulkMediaDataCompleted(GetBulkMediaDataCompletedEventArgs e)
        {
            if (GetBulkMediaDataCompletedEvent != null)
            {
                GetBulkMediaDataCompletedEvent(this, e);
            }
        }

        #endregion
    }
}
