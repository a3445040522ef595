/*
 * Reads and changes a signed-in user's galleries over a REST endpoint: listing galleries, paging
 * through one gallery's media, creating a gallery and deleting one. Every request passes the
 * session id to the requester, and cache lookups and stores pass that session id alongside the
 * operation name and URL. Listing and paging answer from the cache at once through their
 * completion event when an entry exists, or else send a request whose callback parses the
 * response, caches it and raises the event. Gallery creation has blocking and asynchronous forms
 * and touches no cache, and deletion is blocking only. Asynchronous state travels to callbacks as
 * Tuples whose item order both sides depend on.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using EVROVAN.Services.Interfaces;
using EVROVAN.Entities;
using EVROVAN.Utilities;
using EVROVAN.Services.EventArgs;
using EVROVAN.Json;
using AutoMapper;

namespace EVROVAN.Services.Implementations.Rest
{
    public partial class PartnerService : BaseService, IPartnerService
    {
        #region GetUserGalleries
        /// <summary>
        /// On a cache hit GetUserGalleriesCompleted is raised synchronously with the cached
        /// galleries; on a miss a GET with no body is sent under the session id and
        /// GetUserGalleriesAsyncCallback finishes the work.
        /// </summary>
        public void GetUserGalleriesAsync(string sessionId, Object userState)
        {
            try
            {
                //On vérifie d'abord si on a la requéte dans le cache
                IEnumerable<Gallery> cached = GetResultFromCache<IEnumerable<Gallery>>("GetUserGalleries", RequestUrlHelper.GetUserGalleriesUrl(), sessionId);
                if (cached == null)
                {
                    // The state Tuple holds sessionId, needed by the callback to store the result
                    // under the same session, and userState to return to the caller; the callback
                    // casts it back to Tuple<String, Object>.
                    _Requester.GetResponseAsync(
                        RequestUrlHelper.GetUserGalleriesUrl(),
                        sessionId,
                        GetUserGalleriesAsyncCallback,
                        new Tuple<string, Object>(sessionId, userState),
                        "GET",
                        null
                    );
                }
                else
                {
                    this.OnGetUserGalleriesCompleted(new GetUserGalleriesCompletedEventArgs
                    {
                        Error = null,
                        Result = true,
                        SessionId = sessionId,
                        UserState = userState,
                        Galleries = cached
                    });
                }
            }
            catch (Exception ex)
            {
                // The try covers the cache read and the synchronous raise too. Only a WebException
                // becomes a failed event with Galleries null; anything else propagates to the
                // caller through the bare throw.
                if (ex is System.Net.WebException)
                {
                    System.Net.WebException wex = (System.Net.WebException)ex;
                    this.OnGetUserGalleriesCompleted(new GetUserGalleriesCompletedEventArgs
                    {
                        Error = this.CreateErrorFromWebException(wex),
                        Result = false,
                        SessionId = sessionId,
                        UserState = userState,
                        Galleries = null
                    });
                }
                else
                {
                    throw;
                }
            }
        }

        /// <summary>
        /// Turns the finished request into a GetUserGalleriesCompleted event; ex is null when the
        /// requester reported no error, and State Item1 is sessionId, Item2 userState.
        /// </summary>
        private void GetUserGalleriesAsyncCallback(String responseString, System.Exception ex, Object stateObject)
        {
            var state = (Tuple<String, Object>)stateObject;
            if (ex == null)
            {
                // Unlike the other responses in these files, this one is parsed as an array, and
                // each element maps to one Gallery.
                var jsonArray = _JsonParser.ParseIntoArrayObjects(responseString);
                if (jsonArray != null)
                {
                    var galleriesList = Mapper.Map<IEnumerable<JsonObject>, IEnumerable<Gallery>>(jsonArray);
                    // Stored under the same name, URL and sessionId that GetUserGalleriesAsync
                    // reads, so the next call for this session is answered from the cache.
                    this.SetResultInCache("GetUserGalleries", RequestUrlHelper.GetUserGalleriesUrl(), state.Item1, galleriesList);
                    OnGetUserGalleriesCompleted(new GetUserGalleriesCompletedEventArgs
                    {
                        Error = null,
                        UserState = state.Item2,
                        Result = true,
                        Galleries = galleriesList,
                        SessionId = state.Item1
                    });
                }
                else
                {
                    // A response that does not parse to an array yields a failed event with an
                    // empty code and the default message, and nothing is cached.
                    OnGetUserGalleriesCompleted(new GetUserGalleriesCompletedEventArgs
                    {
                        Error = new Error { 
                            Code = "",
                            Message = TelrolinErrorMessages.GetDefaultMessage()
                        },
                        UserState = state.Item2,
                        Result = false,
                        Galleries = null,
                        SessionId = state.Item1
                    });
                }
            }
            else
            {
                if (ex is System.Net.WebException)
                {
                    System.Net.WebException wex = (System.Net.WebException)ex;
                    OnGetUserGalleriesCompleted(new GetUserGalleriesCompletedEventArgs
                    {
                        Error = this.CreateErrorFromWebException(wex),
                        UserState = state.Item2,
                        Result = false,
                        Galleries = null,
                        SessionId = state.Item1
                    });
                }
                else
                {
                    // Other exceptions leave the callback and surface in the requester that
                    // invoked it, not at the GetUserGalleriesAsync call.
                    throw ex;
                }
            }
        }

        #region Events
        /// <summary>
        /// Skips raising while the delegate field is null, which it is until a handler is added.
        /// </summary>
        protected void OnGetUserGalleriesCompleted(GetUserGalleriesCompletedEventArgs e)
        {
            if (GetUserGalleriesCompletedEvent != null)
                GetUserGalleriesCompletedEvent(this, e);
        }

        /// <summary>
        /// Handlers are combined into and removed from GetUserGalleriesCompletedEvent; removing a
        /// handler that was never added leaves the field as it was.
        /// </summary>
        public event IPartnerService.GetUserGalleriesCompletedEventHandler GetUserGalleriesCompleted
        {
            add
            {
                GetUserGalleriesCompletedEvent = (IPartnerService.GetUserGalleriesCompletedEventHandler)System.Delegate.Combine(GetUserGalleriesCompletedEvent, value);
            }
            remove
            {
                GetUserGalleriesCompletedEvent = (IPartnerService.GetUserGalleriesCompletedEventHandler)System.Delegate.Remove(GetUserGalleriesCompletedEvent, value);
            }
        }
        #endregion

        #endregion

        #region GetUserGalleryMedias
        /// <summary>
        /// Returns one page of a gallery's media and writes nb_results into numberOfResults, or -1
        /// when that key is absent. The cache is always read first, with no switch, and its key
        /// covers every paging argument plus sessionId, so page 1 and page 2, or two sessions, are
        /// separate entries.
        /// </summary>
        public IEnumerable<Media> GetUserGalleryMedias(string sessionId, string galleryId, ref int numberOfResults, int pageNumber = 1, int mediaPerPage = 32, SearchThumbnailSize thumbnailSize = SearchThumbnailSize.width_500, SearchDetailLevel detailLevel = SearchDetailLevel.none)
        {
            IEnumerable<Media> mediaList = null;
            try
            {
                //On vérifie d'abord si on a la requéte dans le cache
                Tuple<IEnumerable<Media>, int> cached = GetResultFromCache<Tuple<IEnumerable<Media>, int>>("GetUserGalleryMedias", RequestUrlHelper.GetUserGalleryMediasUrl(pageNumber, mediaPerPage, thumbnailSize, galleryId, detailLevel), sessionId);
                if (cached != null)
                {
                    mediaList = cached.Item1;
                    numberOfResults = cached.Item2;
                }
                // Control reaches the request both on a miss and when a cached Tuple holds a null
                // list.
                if (mediaList == null)
                {
                    // The blocking requester takes sessionId, method and body explicitly: GET with
                    // a null body here.
                    string responseString = _Requester.GetResponse(RequestUrlHelper.GetUserGalleryMediasUrl(pageNumber, mediaPerPage, thumbnailSize, galleryId, detailLevel), sessionId, "GET", null);
                    var singleObject = _JsonParser.ParseIntoSingleObject(responseString);
                    numberOfResults = singleObject.GetValue<int>("nb_results", -1);
                    // Each object-valued entry is mapped as a media record directly, without the
                    // "media" unwrapping the search results need; non-object values such as the
                    // nb_results number are dropped by OfType.
                    var mediaDocumentsList = singleObject.Values.OfType<JsonObject>().Select(i => (i)).ToList();
                    mediaList = Mapper.Map<IEnumerable<JsonObject>, IEnumerable<Media>>(mediaDocumentsList);
                    this.SetResultInCache("GetUserGalleryMedias", RequestUrlHelper.GetUserGalleryMediasUrl(pageNumber, mediaPerPage, thumbnailSize, galleryId, detailLevel), sessionId, new Tuple<IEnumerable<Media>, int>(mediaList, numberOfResults));
                }
            }
            catch (Exception ex)
            {
                // If ManageException returns, mediaList is returned as it stands, null when the
                // request or parsing failed.
                ManageException(ex);
            }
            return mediaList;
        }

        /// <summary>
        /// Asynchronous form of GetUserGalleryMedias with the same defaults; a cache hit raises
        /// GetUserGalleryMediasCompleted before this method returns, a miss leaves the event to the
        /// callback.
        /// </summary>
        public void GetUserGalleryMediasAsync(string sessionId, string galleryId, Object userState, int pageNumber = 1, int mediaPerPage = 32, SearchThumbnailSize thumbnailSize = SearchThumbnailSize.width_500, SearchDetailLevel detailLevel = SearchDetailLevel.none)
        {
            try
            {
                IEnumerable<Media> mediaList = null;
                int numberOfResults = 0;
                //On vérifie d'abord si on a la requéte dans le cache
                Tuple<IEnumerable<Media>, int> cached = GetResultFromCache<Tuple<IEnumerable<Media>, int>>("GetUserGalleryMedias", RequestUrlHelper.GetUserGalleryMediasUrl(pageNumber, mediaPerPage, thumbnailSize, galleryId, detailLevel), sessionId);
                if (cached != null)
                {
                    mediaList = cached.Item1;
                    numberOfResults = cached.Item2;
                }
                if (mediaList == null)
                {
                    // The seven Items are sessionId, galleryId, pageNumber, mediaPerPage,
                    // thumbnailSize, detailLevel and userState; the callback relies on this order
                    // to rebuild the URL and fill the event.
                    _Requester.GetResponseAsync(
                        RequestUrlHelper.GetUserGalleryMediasUrl(pageNumber, mediaPerPage, thumbnailSize, galleryId, detailLevel),
                        sessionId,
                        GetUserGalleryMediasAsyncCallback,
                        new Tuple<string, string, int, int, SearchThumbnailSize, SearchDetailLevel, Object>(sessionId, galleryId, pageNumber, mediaPerPage, thumbnailSize, detailLevel, userState),
                        "GET",
                        null
                    );
                }
                else
                {
                    this.OnGetUserGalleryMediasCompleted(new GetUserGalleryMediasCompletedEventArgs
                    {
                        Error = null,
                        Result = true,
                        MediaList = mediaList,
                        UserState = userState,
                        NumberOfResults = numberOfResults,
                        DetailLevel = detailLevel,
                        MediaPerPage = mediaPerPage,
                        PageNumber = pageNumber,
                        SessionId = sessionId,
                        ThumbnailSize = thumbnailSize
                    });
                }
            }
            catch (Exception ex)
            {
                // Only a WebException, from the cache read, the request start or a synchronous
                // raise, becomes a failed event with NumberOfResults -1; other exceptions go back
                // to the caller.
                if (ex is System.Net.WebException)
                {
                    System.Net.WebException wex = (System.Net.WebException)ex;
                    this.OnGetUserGalleryMediasCompleted(new GetUserGalleryMediasCompletedEventArgs
                    {
                        Error = this.CreateErrorFromWebException(wex),
                        Result = false,
                        MediaList = null,
                        UserState = userState,
                        NumberOfResults = -1,
                        DetailLevel = detailLevel,
                        MediaPerPage = mediaPerPage,
                        PageNumber = pageNumber,
                        SessionId = sessionId,
                        ThumbnailSize = thumbnailSize
                    });
                }
                else
                {
                    throw;
                }
            }
        }

        private void GetUserGalleryMediasAsyncCallback(String responseString, System.Exception ex, Object stateObject)
        {
            // The cast must match the seven-item Tuple packed in GetUserGalleryMediasAsync
            // exactly, or it throws.
            var state = (Tuple<string, string, int, int, SearchThumbnailSize, SearchDetailLevel, Object>)stateObject;
            if (ex == null)
            {
                var singleObject = _JsonParser.ParseIntoSingleObject(responseString);
                if (singleObject != null)
                {
                    int numberOfResults = singleObject.GetValue<int>("nb_results", -1);
                    var mediaDocumentsList = singleObject.Values.OfType<JsonObject>().Select(i => (i));
                    // ToList fixes the mapped list, so the cache and the handlers share one
                    // finished list rather than a query that would map again on each enumeration.
                    var mediaList = Mapper.Map<IEnumerable<JsonObject>, IEnumerable<Media>>(mediaDocumentsList).ToList();
                    // The URL helper takes page, per-page, thumbnail, gallery and detail, so Items
                    // 3, 4, 5, 2 and 6 are passed in that order; any other order would store under
                    // a key the reads never build.
                    SetResultInCache("GetUserGalleryMedias", RequestUrlHelper.GetUserGalleryMediasUrl(state.Item3, state.Item4, state.Item5, state.Item2, state.Item6), state.Item1, new Tuple<IEnumerable<Media>, int>(mediaList, numberOfResults));
                    OnGetUserGalleryMediasCompleted(new GetUserGalleryMediasCompletedEventArgs
                    {
                        Error = null,
                        Result = true,
                        MediaList = mediaList,
                        UserState = state.Item7,
                        NumberOfResults = numberOfResults,
                        DetailLevel = state.Item6,
                        MediaPerPage = state.Item4,
                        PageNumber = state.Item3,
                        SessionId = state.Item1,
                        ThumbnailSize = state.Item5
                    });
                }
                else
                {
                    // A response that does not parse to an object yields a failed event with an
                    // empty code, the default message and NumberOfResults -1, and nothing is
                    // cached.
                    OnGetUserGalleryMediasCompleted(new GetUserGalleryMediasCompletedEventArgs
                    {
                        Error = new Error {
                            Code = "",
                            Message = TelrolinErrorMessages.GetDefaultMessage()
                        },
                        Result = false,
                        MediaList = null,
                        UserState = state.Item7,
                        NumberOfResults = -1,
                        DetailLevel = state.Item6,
                        MediaPerPage = state.Item4,
                        PageNumber = state.Item3,
                        SessionId = state.Item1,
                        ThumbnailSize = state.Item5 
                    });
                }
            }
            else
            {
                if (ex is System.Net.WebException)
                {
                    System.Net.WebException wex = (System.Net.WebException)ex;
                    OnGetUserGalleryMediasCompleted(new GetUserGalleryMediasCompletedEventArgs
                    {
                        Error = this.CreateErrorFromWebException(wex),
                        Result = false,
                        MediaList = null,
                        UserState = state.Item7,
                        NumberOfResults = -1,
                        DetailLevel = state.Item6,
                        MediaPerPage = state.Item4,
                        PageNumber = state.Item3,
                        SessionId = state.Item1,
                        ThumbnailSize = state.Item5 
                    });
                }
                else
                {
                    // Other exceptions leave the callback and surface in the requester that
                    // invoked it.
                    throw ex;
                }
            }
        }

        #region Events
        protected void OnGetUserGalleryMediasCompleted(GetUserGalleryMediasCompletedEventArgs e)
        {
            if (GetUserGalleryMediasCompletedEvent != null)
                GetUserGalleryMediasCompletedEvent(this, e);
        }

        public event IPartnerService.GetUserGalleryMediasCompletedEventHandler GetUserGalleryMediasCompleted
        {
            add
            {
                GetUserGalleryMediasCompletedEvent = (IPartnerService.GetUserGalleryMediasCompletedEventHandler)System.Delegate.Combine(GetUserGalleryMediasCompletedEvent, value);
            }
            remove
            {
                GetUserGalleryMediasCompletedEvent = (IPartnerService.GetUserGalleryMediasCompletedEventHandler)System.Delegate.Remove(GetUserGalleryMediasCompletedEvent, value);
            }
        }
        #endregion

        #endregion

        #region Create gallery
        /// <summary>
        /// Sends a POST whose body comes from RequestPostHelper and returns the "id" value of the
        /// response, or null when the key is missing or when the call fails and ManageException
        /// returns. No cache is read or written.
        /// </summary>
        public String CreateUserGallery(string sessionId, string galleryName)
        {
            String createdGalleryId = null;
            try
            {
                string responseString = _Requester.GetResponse(RequestUrlHelper.CreateUserGalleryUrl(), sessionId, "POST", RequestPostHelper.CreateUserGalleryPost(galleryName));

                var singleObject = _JsonParser.ParseIntoSingleObject(responseString);
                // ContainsKey guards the read, so a response without "id" leaves createdGalleryId
                // null.
                if (singleObject.ContainsKey("id"))
                {
                    createdGalleryId = singleObject.GetValue<string>("id", null);
                }
            }
            catch (Exception ex)
            {
                ManageException(ex);
            }
            return createdGalleryId;
        }

        /// <summary>
        /// There is no cache step: every call sends the POST, and the event is raised only from the
        /// callback or from the WebException handler below.
        /// </summary>
        public void CreateUserGalleryAsync(string sessionId, string galleryName, Object userState)
        {
            try
            {
                _Requester.GetResponseAsync(
                    RequestUrlHelper.CreateUserGalleryUrl(),
                    sessionId,
                    CreateUserGalleryAsyncCallback,
                    new Tuple<string, string, Object>(sessionId, galleryName, userState),
                    "POST",
                    RequestPostHelper.CreateUserGalleryPost(galleryName)
                );
            }
            catch (Exception ex)
            {
                if (ex is System.Net.WebException)
                {
                    System.Net.WebException wex = (System.Net.WebException)ex;
                    this.OnCreateUserGalleryCompleted(new CreateUserGalleryCompletedEventArgs
                    {
                        Error = this.CreateErrorFromWebException(wex),
                        SessionId = sessionId,
                        Result = false,
                        UserState = userState,
                        GalleryName = galleryName,
                        GalleryId = null
                    });
                }
                else
                {
                    throw;
                }
            }
        }

        /// <summary>
        /// State Items are sessionId, galleryName and userState, echoed into every event so
        /// handlers can match results to their calls.
        /// </summary>
        private void CreateUserGalleryAsyncCallback(String responseString, System.Exception ex, Object stateObject)
        {
            var state = (Tuple<string, string, Object>)stateObject;
            if (ex == null)
            {
                var singleObject = _JsonParser.ParseIntoSingleObject(responseString);
                // A null parse and a missing "id" both lead to the failure event; an id that is
                // present but empty, as in {"id": ""}, gives Result false with Error null and
                // GalleryId "".
                if (singleObject != null && singleObject.ContainsKey("id"))
                {
                    string galleryCreatedId = singleObject.GetValue<string>("id", null);
                    OnCreateUserGalleryCompleted(new CreateUserGalleryCompletedEventArgs
                    {
                        Error = null,
                        SessionId = state.Item1,
                        UserState = state.Item3,
                        Result = !String.IsNullOrEmpty(galleryCreatedId),
                        GalleryId = galleryCreatedId,
                        GalleryName = state.Item2
                    });
                }
                else
                {
                    OnCreateUserGalleryCompleted(new CreateUserGalleryCompletedEventArgs
                    {
                        Error = new Error { 
                            Code ="",
                            Message = TelrolinErrorMessages.GetDefaultMessage()
                        },
                        SessionId = state.Item1,
                        UserState = state.Item3,
                        Result = false,
                        GalleryId = null,
                        GalleryName = state.Item2
                    });
                }
            }
            else
            {
                if (ex is System.Net.WebException)
                {
                    System.Net.WebException wex = (System.Net.WebException)ex;
                    OnCreateUserGalleryCompleted(new CreateUserGalleryCompletedEventArgs
                    {
                        Error = this.CreateErrorFromWebException(wex),
                        SessionId = state.Item1,
                        UserState = state.Item3,
                        Result = false,
                        GalleryId = null,
                        GalleryName = state.Item2
                    });
                }
                else
                {
                    // Other exceptions leave the callback and surface in the requester that
                    // invoked it.
                    throw ex;
                }
            }
        }

        #region Events
        /// <summary>
        /// Skips raising while no handler is attached, since the field is null until then.
        /// </summary>
        protected void OnCreateUserGalleryCompleted(CreateUserGalleryCompletedEventArgs e)
        {
            if (CreateUserGalleryCompletedEvent != null)
                CreateUserGalleryCompletedEvent(this, e);
        }

        /// <summary>
        /// Handlers are combined into and removed from CreateUserGalleryCompletedEvent with
        /// Delegate.Combine and Delegate.Remove.
        /// </summary>
        public event IPartnerService.CreateUserGalleryCompletedEventHandler CreateUserGalleryCompleted
        {
            add
            {
                CreateUserGalleryCompletedEvent = (IPartnerService.CreateUserGalleryCompletedEventHandler)System.Delegate.Combine(CreateUserGalleryCompletedEvent, value);
            }
            remove
            {
                CreateUserGalleryCompletedEvent = (IPartnerService.CreateUserGalleryCompletedEventHandler)System.Delegate.Remove(CreateUserGalleryCompletedEvent, value);
            }
        }
        #endregion

        #endregion

        #region Delete gallery
        /// <summary>
        /// Posts the gallery id and reports success only when "deleteUserGallery" holds "success"
        /// in any letter case: "SUCCESS" gives true, while "failed" or a missing key gives false.
        /// </summary>
        public bool DeleteUserGallery(string sessionId, string galleryId)
        {
            bool deleted = false;
            try
            {
                string responseString = _Requester.GetResponse(RequestUrlHelper.DeleteUserGalleryUrl(), sessionId, "POST", RequestPostHelper.DeleteUserGalleryPost(galleryId));

                var singleObject = _JsonParser.ParseIntoSingleObject(responseString);
                if (singleObject.ContainsKey("deleteUserGallery"))
                {
                    // String.Compare with ignoreCase true returns 0 only on a match; a null value
                    // sorts before "success", so it gives false instead of throwing.
                    deleted = String.Compare(singleObject.GetValue<string>("deleteUserGallery", null), "success", true) == 0;
                }
            }
            catch (Exception ex)
            {
                // If ManageException returns, deleted keeps its false value, so a failed call
                // reads the same as a refused deletion.
                ManageException(ex);
            }
            return deleted;
        }
        #endregion
    }
}
