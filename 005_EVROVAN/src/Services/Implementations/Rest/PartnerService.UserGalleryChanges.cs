/*
 * Sends gallery edits (deleting a gallery, adding or removing a media item) and user
 * advanced-statistics queries to the partner REST service, in blocking and event-based
 * asynchronous forms. The blocking methods call _Requester.GetResponse, parse the reply with
 * _JsonParser and return a value. If anything throws, they hand the exception to ManageException
 * and return the default. The asynchronous methods pack their arguments into a Tuple that
 * _Requester.GetResponseAsync hands back to a private callback, which builds event args and raises
 * the matching Completed event through its On... method. The statistics methods first look in a
 * cache keyed by the method name, the request URL and the session, and the blocking one writes
 * fresh results back into it.
 */
using System;

using System.Collections.Generic;
using System.Diagnostics.Contracts;
using System.Net;
using System.Runtime.CompilerServices;

using EVROVAN.Entities;
using EVROVAN.Json;
using EVROVAN.Services.EventArgs;
using EVROVAN.Services.Interfaces;
using EVROVAN.Utilities;
using AutoMapper;

namespace EVROVAN.Services.Implementations.Rest
{
    public partial class PartnerService : BaseService, IPartnerService
    {
        #region IPartnerService Members

        #region DeleteUserGallery

        /// <summary>
        /// Starts a delete without blocking; the outcome is delivered only through
        /// DeleteUserGalleryCompleted. The tuple carries sessionId, galleryId and userState so the
        /// callback can fill the event args with no other shared state.
        /// </summary>
        public void DeleteUserGalleryAsync(string sessionId, string galleryId, object userState)
        {
            try
            {
                // The tuple's type and order (sessionId, galleryId, userState) must match the cast
                // in DeleteUserGalleryAsyncCallback; a different type fails that cast, and swapped
                // strings would silently swap SessionId and GalleryId.
                _Requester.GetResponseAsync(
                    RequestUrlHelper.DeleteUserGalleryUrl(),
                    sessionId,
                    DeleteUserGalleryAsyncCallback,
                    new Tuple<string, string, object>(sessionId, galleryId, userState),
                    "POST",
                    RequestPostHelper.DeleteUserGalleryPost(galleryId));
            }
            catch (Exception ex)
            {
                // A WebException raised while starting the request is reported through the event
                // with Result false, the same shape as a failure that arrives later in the
                // callback, so subscribers handle both alike.
                if (ex is WebException)
                {
                    WebException webEx = (WebException)ex;
                    OnDeleteUserGalleryCompleted(new DeleteUserGalleryCompletedEventArgs()
                                                 {
                                                     Error = this.CreateErrorFromWebException(webEx),
                                                     SessionId = sessionId,
                                                     Result = false,
                                                     UserState = userState,
                                                     GalleryId = galleryId
                                                 });
                }
                else
                {
                    // Exceptions other than WebException reach the caller of
                    // DeleteUserGalleryAsync unchanged, with their stack trace kept, and no event
                    // is raised for them.
                    throw;
                }
            }
        }

        /// <summary>
        /// Receives either a response string with ex null, or an exception. It settles on one of
        /// three outcomes: a parsed server answer, a default error when the reply lacks the
        /// expected key, or an error built from a WebException.
        /// </summary>
        private void DeleteUserGalleryAsyncCallback(string responseString, Exception ex, object stateObject)
        {
            // Item1 is the session, Item2 the gallery and Item3 the caller's user state, as packed
            // by DeleteUserGalleryAsync.
            Tuple<string /*sessionId*/, string /*galleryId*/, object /*userState*/> args = (Tuple<string, string, object>)stateObject;
            
            if (ex == null)
            {
                JsonObject jsonObj = this._JsonParser.ParseIntoSingleObject(responseString);

                DeleteUserGalleryCompletedEventArgs evArgs;
                // A null parse result or a reply without the "deleteUserGallery" key counts as an
                // unrecognized response and takes the else branch instead of throwing.
                if (jsonObj != null && jsonObj.ContainsKey("deleteUserGallery"))
                {
                    // Result is true only when the value equals "success" ignoring case under the
                    // invariant culture, e.g. "SUCCESS" gives true. A value of "failed", or a
                    // missing value (null from the default), compares unequal and gives false
                    // while Error stays null.
                    evArgs = new DeleteUserGalleryCompletedEventArgs()
                                 {
                                     Error = null,
                                     SessionId = args.Item1,
                                     UserState = args.Item3,
                                     Result = string.Compare(jsonObj.GetValue<string>("deleteUserGallery", null), "success", StringComparison.InvariantCultureIgnoreCase) == 0,
                                     GalleryId = args.Item2
                                 };
                }
                else
                {
                    // An Error with an empty Code and the default message lets subscribers tell an
                    // unreadable reply apart from a server-side refusal, which has Error null and
                    // Result false.
                    evArgs = new DeleteUserGalleryCompletedEventArgs()
                    {
                        Error = new Error() { Code = "", Message = TelrolinErrorMessages.GetDefaultMessage() },
                        SessionId = args.Item1,
                        UserState = args.Item3,
                        Result = false,
                        GalleryId = args.Item2
                    };
                }

                // Raised from inside the callback, so handlers run on whichever thread the
                // requester uses to invoke it.
                OnDeleteUserGalleryCompleted(evArgs);
            }
            else
            {
                // Only web failures are turned into event args; any other exception is thrown out
                // of the callback and no Completed event is raised.
                if (ex is WebException)
                {
                    WebException webEx = (WebException)ex;
                    OnDeleteUserGalleryCompleted(new DeleteUserGalleryCompletedEventArgs()
                    {
                        Error = this.CreateErrorFromWebException(webEx),
                        SessionId = args.Item1,
                        UserState = args.Item3,
                        Result = false,
                        GalleryId = args.Item2
                    });
                }
                else
                {
                    throw ex;
                }
            }
        }

        /// <summary>
        /// Copies the delegate into a local before the null check, so an unsubscribe between the
        /// check and the call cannot leave a null delegate to invoke. Handlers run synchronously on
        /// the raising thread.
        /// </summary>
        protected void OnDeleteUserGalleryCompleted(DeleteUserGalleryCompletedEventArgs e)
        {
            IPartnerService.DeleteUserGalleryCompletedEventHandler handler = DeleteUserGalleryCompletedEvent;
            if (handler != null)
            {
                handler(this, e);
            }
        }
        /// <summary>
        /// Accessors marked Synchronized lock on this instance, so concurrent add and remove calls
        /// cannot lose a subscriber while combining or removing on the backing field
        /// DeleteUserGalleryCompletedEvent. Raising reads that field without the lock.
        /// </summary>
        public event IPartnerService.DeleteUserGalleryCompletedEventHandler DeleteUserGalleryCompleted
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                DeleteUserGalleryCompletedEvent = (IPartnerService.DeleteUserGalleryCompletedEventHandler)Delegate.Combine(DeleteUserGalleryCompletedEvent, value);
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                DeleteUserGalleryCompletedEvent = (IPartnerService.DeleteUserGalleryCompletedEventHandler)Delegate.Remove(DeleteUserGalleryCompletedEvent, value);
            }
        }

        #endregion

        #region AddToUserGallery

        /// <summary>
        /// Blocking add of a media item. It returns true only when the reply's "addtousergallery"
        /// value equals "success" ignoring case. It returns false when the key is absent, the value
        /// differs, or an exception was passed to ManageException and that call returned.
        /// </summary>
        public bool AddToUserGallery(string sessionId, int mediaId, string galleryId)
        {
            bool result = false;

            try
            {
                string responseString = _Requester.GetResponse(
                    RequestUrlHelper.AddToUserGalleryUrl(), 
                    sessionId,
                    "POST",
                    RequestPostHelper.AddToUserGalleryPost(mediaId, galleryId));

                // A null parse result makes the next line throw; that exception is handled like
                // any other, through ManageException.
                JsonObject jsonObj = this._JsonParser.ParseIntoSingleObject(responseString);

                if (jsonObj.ContainsKey("addtousergallery"))
                {
                    // The three-argument String.Compare ignores case under the current culture,
                    // while the async callback compares with the invariant culture.
                    result = String.Compare(jsonObj.GetValue<String>("addtousergallery", null), "success", true) == 0;
                }
            }
            catch (Exception ex)
            {
                this.ManageException(ex);
            }

            return result;
        }

        /// <summary>
        /// Same launch pattern as DeleteUserGalleryAsync, with a four-item tuple that also carries
        /// mediaId for the event args.
        /// </summary>
        public void AddToUserGalleryAsync(string sessionId, int mediaId, string galleryId, object userState)
        {
            try
            {
                // Tuple order is (sessionId, mediaId, galleryId, userState); the callback reads
                // Item2 as MediaId, Item3 as GalleryId and Item4 as UserState.
                _Requester.GetResponseAsync(
                    RequestUrlHelper.AddToUserGalleryUrl(),
                    sessionId,
                    AddToUserGalleryAsyncCallback,
                    new Tuple<string, int, string, object>(sessionId, mediaId, galleryId, userState),
                    "POST",
                    RequestPostHelper.AddToUserGalleryPost(mediaId, galleryId));
            }
            catch (Exception ex)
            {
                if (ex is WebException)
                {
                    WebException webEx = (WebException)ex;
                    OnAddToUserGalleryCompleted(new AddToUserGalleryCompletedEventArgs()
                    {
                        Error = this.CreateErrorFromWebException(webEx),
                        SessionId = sessionId,
                        Result = false,
                        UserState = userState,
                        GalleryId = galleryId,
                        MediaId = mediaId
                    });
                }
                else
                {
                    throw;
                }
            }
        }

        /// <summary>
        /// Mirrors DeleteUserGalleryAsyncCallback but reads the "addtousergallery" key and also
        /// echoes MediaId back to subscribers.
        /// </summary>
        private void AddToUserGalleryAsyncCallback(string responseString, Exception ex, object stateObject)
        {
            Tuple<string /*sessionId*/, int /*mediaId*/, string /*galleryId*/, object /*userState*/> args = (Tuple<string, int, string, object>)stateObject;

            if (ex == null)
            {
                JsonObject jsonObj = this._JsonParser.ParseIntoSingleObject(responseString);

                AddToUserGalleryCompletedEventArgs evArgs;
                // The key checked is lowercase "addtousergallery", matching the blocking method,
                // and must match the reply's key as the JSON object stores it.
                if (jsonObj != null && jsonObj.ContainsKey("addtousergallery"))
                {
                    evArgs = new AddToUserGalleryCompletedEventArgs()
                    {
                        Error = null,
                        SessionId = args.Item1,
                        UserState = args.Item4,
                        Result = string.Compare(jsonObj.GetValue<string>("addtousergallery", null), "success", StringComparison.InvariantCultureIgnoreCase) == 0,
                        GalleryId = args.Item3,
                        MediaId = args.Item2
                    };
                }
                else
                {
                    // Unrecognized replies get the empty-code default error and Result false, the
                    // same convention as the delete callback.
                    evArgs = new AddToUserGalleryCompletedEventArgs()
                    {
                        Error = new Error() { Code = "", Message = TelrolinErrorMessages.GetDefaultMessage() },
                        SessionId = args.Item1,
                        UserState = args.Item4,
                        Result = false,
                        GalleryId = args.Item3,
                        MediaId = args.Item2
                    };
                }

                OnAddToUserGalleryCompleted(evArgs);
            }
            else
            {
                // A WebException becomes the Error; any other exception type is rethrown out of
                // the callback without raising AddToUserGalleryCompleted.
                if (ex is WebException)
                {
                    WebException webEx = (WebException)ex;
                    OnAddToUserGalleryCompleted(new AddToUserGalleryCompletedEventArgs()
                    {
                        Error = this.CreateErrorFromWebException(webEx),
                        SessionId = args.Item1,
                        UserState = args.Item4,
                        Result = false,
                        GalleryId = args.Item3,
                        MediaId = args.Item2
                    });
                }
                else
                {
                    throw ex;
                }
            }
        }

        /// <summary>
        /// Same snapshot-then-invoke pattern as OnDeleteUserGalleryCompleted; it is called both
        /// from the launch method's catch block and from the callback.
        /// </summary>
        protected void OnAddToUserGalleryCompleted(AddToUserGalleryCompletedEventArgs e)
        {
            IPartnerService.AddToUserGalleryCompletedEventHandler handler = AddToUserGalleryCompletedEvent;
            if (handler != null)
            {
                handler(this, e);
            }
        }
        /// <summary>
        /// add and remove are serialized on this instance through Synchronized, protecting the
        /// combine and remove on AddToUserGalleryCompletedEvent.
        /// </summary>
        public event IPartnerService.AddToUserGalleryCompletedEventHandler AddToUserGalleryCompleted
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                AddToUserGalleryCompletedEvent = (IPartnerService.AddToUserGalleryCompletedEventHandler)Delegate.Combine(AddToUserGalleryCompletedEvent, value);
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                AddToUserGalleryCompletedEvent = (IPartnerService.AddToUserGalleryCompletedEventHandler)Delegate.Remove(AddToUserGalleryCompletedEvent, value);
            }
        }

        #endregion

        #region RemoveFromUserGallery

        /// <summary>
        /// Blocking removal with the same rules as AddToUserGallery. It returns true only for a
        /// case-insensitive "success" under "removefromusergallery", otherwise false, including
        /// after ManageException handles an exception and returns.
        /// </summary>
        public bool RemoveFromUserGallery(string sessionId, int mediaId, string galleryId)
        {
            bool result = false;

            try
            {
                string responseString = _Requester.GetResponse(
                    RequestUrlHelper.RemoveFromUserGalleryUrl(),
                    sessionId,
                    "POST",
                    RequestPostHelper.RemoveFromUserGalleryPost(mediaId, galleryId));

                JsonObject jsonObj = this._JsonParser.ParseIntoSingleObject(responseString);

                // Absence of the key leaves result false rather than reporting an error.
                if (jsonObj.ContainsKey("removefromusergallery"))
                {
                    result = String.Compare(jsonObj.GetValue<String>("removefromusergallery", null), "success", true) == 0;
                }
            }
            catch (Exception ex)
            {
                this.ManageException(ex);
            }

            return result;
        }

        /// <summary>
        /// Starts the removal without blocking; failures while starting follow the same
        /// WebException-to-event rule as the add and delete launchers.
        /// </summary>
        public void RemoveFromUserGalleryAsync(string sessionId, int mediaId, string galleryId, object userState)
        {
            try
            {
                // The four-item tuple must keep the (sessionId, mediaId, galleryId, userState)
                // order that RemoveFromUserGalleryAsyncCallback casts back.
                _Requester.GetResponseAsync(
                    RequestUrlHelper.RemoveFromUserGalleryUrl(),
                    sessionId,
                    RemoveFromUserGalleryAsyncCallback,
                    new Tuple<string, int, string, object>(sessionId, mediaId, galleryId, userState),
                    "POST",
                    RequestPostHelper.RemoveFromUserGalleryPost(mediaId, galleryId));
            }
            catch (Exception ex)
            {
                if (ex is WebException)
                {
                    WebException webEx = (WebException)ex;
                    OnRemoveFromUserGalleryCompleted(new RemoveFromUserGalleryCompletedEventArgs()
                    {
                        Error = this.CreateErrorFromWebException(webEx),
                        SessionId = sessionId,
                        Result = false,
                        UserState = userState,
                        GalleryId = galleryId,
                        MediaId = mediaId
                    });
                }
                else
                {
                    throw;
                }
            }
        }

        /// <summary>
        /// Same three-way outcome as the add callback, reading the "removefromusergallery" key.
        /// </summary>
        private void RemoveFromUserGalleryAsyncCallback(string responseString, Exception ex, object stateObject)
        {
            Tuple<string /*sessionId*/, int /*mediaId*/, string /*galleryId*/, object /*userState*/> args = (Tuple<string, int, string, object>)stateObject;

            if (ex == null)
            {
                JsonObject jsonObj = this._JsonParser.ParseIntoSingleObject(responseString);

                RemoveFromUserGalleryCompletedEventArgs evArgs;
                if (jsonObj != null && jsonObj.ContainsKey("removefromusergallery"))
                {
                    evArgs = new RemoveFromUserGalleryCompletedEventArgs()
                    {
                        Error = null,
                        SessionId = args.Item1,
                        UserState = args.Item4,
                        Result = string.Compare(jsonObj.GetValue<string>("removefromusergallery", null), "success", StringComparison.InvariantCultureIgnoreCase) == 0,
                        GalleryId = args.Item3,
                        MediaId = args.Item2
                    };
                }
                else
                {
                    evArgs = new RemoveFromUserGalleryCompletedEventArgs()
                    {
                        Error = new Error() { Code = "", Message = TelrolinErrorMessages.GetDefaultMessage() },
                        SessionId = args.Item1,
                        UserState = args.Item4,
                        Result = false,
                        GalleryId = args.Item3,
                        MediaId = args.Item2
                    };
                }

                OnRemoveFromUserGalleryCompleted(evArgs);
            }
            else
            {
                // Only web failures are reported through RemoveFromUserGalleryCompleted; other
                // exceptions are thrown out of the callback.
                if (ex is WebException)
                {
                    WebException webEx = (WebException)ex;
                    OnRemoveFromUserGalleryCompleted(new RemoveFromUserGalleryCompletedEventArgs()
                    {
                        Error = this.CreateErrorFromWebException(webEx),
                        SessionId = args.Item1,
                        UserState = args.Item4,
                        Result = false,
                        GalleryId = args.Item3,
                        MediaId = args.Item2
                    });
                }
                else
                {
                    throw ex;
                }
            }
        }

        /// <summary>
        /// Handlers run synchronously on the raising thread, from either the launch method's catch
        /// block or the callback.
        /// </summary>
        protected void OnRemoveFromUserGalleryCompleted(RemoveFromUserGalleryCompletedEventArgs e)
        {
            IPartnerService.RemoveFromUserGalleryCompletedEventHandler handler = RemoveFromUserGalleryCompletedEvent;
            if (handler != null)
            {
                handler(this, e);
            }
        }
        /// <summary>
        /// Synchronized accessors serialize subscription changes on
        /// RemoveFromUserGalleryCompletedEvent.
        /// </summary>
        public event IPartnerService.RemoveFromUserGalleryCompletedEventHandler RemoveFromUserGalleryCompleted
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                RemoveFromUserGalleryCompletedEvent = (IPartnerService.RemoveFromUserGalleryCompletedEventHandler)Delegate.Combine(RemoveFromUserGalleryCompletedEvent, value);
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                RemoveFromUserGalleryCompletedEvent = (IPartnerService.RemoveFromUserGalleryCompletedEventHandler)Delegate.Remove(RemoveFromUserGalleryCompletedEvent, value);
            }
        }

        #endregion

        #region UserAdvancedStats

        /// <summary>
        /// Named-period form: passes null start and end dates, so the request URL is built from the
        /// period.
        /// </summary>
        public UserAdvancedStats GetUserAdvancedStats(string sessionId, UserStatsType type, UserStatsTimeRange range, UserStatsDatePeriod period)
        {
            return this.GetUserAdvancedStats(sessionId, type, range, period, null, null);
        }
        /// <summary>
        /// Explicit date-range form: passes a null period, so the URL carries the two dates
        /// instead.
        /// </summary>
        public UserAdvancedStats GetUserAdvancedStats(string sessionId, UserStatsType type, UserStatsTimeRange range, DateTime startDate, DateTime endDate)
        {
            return this.GetUserAdvancedStats(sessionId, type, range, null, startDate, endDate);
        }
        /// <summary>
        /// Shared implementation. It checks the cache first, and on a miss it sends a GET, maps the
        /// JSON, stores the result and returns it.
        /// </summary>
        private UserAdvancedStats GetUserAdvancedStats(string sessionId, UserStatsType type, UserStatsTimeRange range, UserStatsDatePeriod? period, DateTime? startDate, DateTime? endDate)
        {
            // Thrown outside the try block, so a null or empty sessionId reaches the caller
            // directly instead of going to ManageException.
            if (string.IsNullOrEmpty(sessionId)) throw new ArgumentException("SessionId must be not null");

            UserAdvancedStats result = null;

            try
            {
                // The URL built from type, range, period and dates is part of the cache key, so
                // queries that differ only in period or dates get separate entries.
                result = this.GetResultFromCache<UserAdvancedStats>("GetUserAdvancedStats", RequestUrlHelper.GetUserAdvancedStatsUrl(type, range, period, startDate, endDate), sessionId);

                if (result == null)
                {
                    string responseString = _Requester.GetResponse(
                        RequestUrlHelper.GetUserAdvancedStatsUrl(type, range, period, startDate, endDate),
                        sessionId,
                        "GET",
                        null);

                    JsonObject jsonObj = this._JsonParser.ParseIntoSingleObject(responseString);

                    // AutoMapper needs a configured map from this exact Tuple<JsonObject,
                    // UserStatsType, UserStatsTimeRange> to UserAdvancedStats; the mapping
                    // receives type and range alongside the JSON.
                    result = Mapper.Map<Tuple<JsonObject, UserStatsType, UserStatsTimeRange>, UserAdvancedStats>(new Tuple<JsonObject, UserStatsType, UserStatsTimeRange>(jsonObj, type, range));

                    // Later calls with the same method name, URL and session then return this
                    // object from GetResultFromCache without a request.
                    this.SetResultInCache<UserAdvancedStats>("GetUserAdvancedStats", RequestUrlHelper.GetUserAdvancedStatsUrl(type, range, period, startDate, endDate), sessionId, result);
                }
            }
            catch (Exception ex)
            {
                // If ManageException returns, the method returns whatever result held when the
                // exception occurred: null if the failure came before mapping finished.
                this.ManageException(ex);
            }

            return result;
        }

        /// <summary>
        /// Named-period async form; it delegates with null dates, mirroring the blocking overload.
        /// </summary>
        public void GetUserAdvancedStatsAsync(string sessionId, UserStatsType type, UserStatsTimeRange range, UserStatsDatePeriod period, object userState)
        {
            this.GetUserAdvancedStatsAsync(sessionId, type, range, period, null, null, userState);
        }
        /// <summary>
        /// Date-range async form; it delegates with a null period.
        /// </summary>
        public void GetUserAdvancedStatsAsync(string sessionId, UserStatsType type, UserStatsTimeRange range, DateTime startDate, DateTime endDate, object userState)
        {
            this.GetUserAdvancedStatsAsync(sessionId, type, range, null, startDate, endDate, userState);
        }
        /// <summary>
        /// Unlike the blocking version, this does not validate sessionId. The cache is consulted
        /// first, with the same key as the blocking path, and only a miss starts a request.
        /// </summary>
        private void GetUserAdvancedStatsAsync(string sessionId, UserStatsType type, UserStatsTimeRange range, UserStatsDatePeriod? period, DateTime? startDate, DateTime? endDate, object userState)
        {
            try
            {
                // A hit here means an earlier blocking call stored this exact query for this
                // session.
                var r = this.GetResultFromCache<UserAdvancedStats>("GetUserAdvancedStats", RequestUrlHelper.GetUserAdvancedStatsUrl(type, range, period, startDate, endDate), sessionId);

                if (r == null)
                {
                    // The seven-item tuple's order and types must match the cast in
                    // GetUserAdvancedStatsAsyncCallback, or that cast fails.
                    _Requester.GetResponseAsync(
                        RequestUrlHelper.GetUserAdvancedStatsUrl(type, range, period, startDate, endDate),
                        sessionId,
                        GetUserAdvancedStatsAsyncCallback,
                        new Tuple<string, UserStatsType, UserStatsTimeRange, UserStatsDatePeriod?, DateTime?, DateTime?, object>(sessionId, type, range, period, startDate, endDate, userState),
                        "GET",
                        null);
                }
                else
                {
                    // On a cache hit the event is raised synchronously, before
                    // GetUserAdvancedStatsAsync returns. Handlers must therefore be attached
                    // before the call, or they miss the result.
                    this.OnGetUserAdvancedStatsCompleted(new GetUserAdvancedStatsCompletedEventArgs()
                    {
                        Error = null,
                        Result = true,
                        UserState = userState,
                        EndDate = endDate,
                        Period = period,
                        Range = range,
                        SessionId = sessionId,
                        StartDate = startDate,
                        Type = type,
                        UserStats = r
                    });
                }
            }
            catch (Exception ex)
            {
                // A WebException from the cache lookup or from starting the request is reported
                // with Result false and UserState null. Other exceptions propagate to the caller
                // unchanged.
                if (ex is WebException)
                {
                    WebException webEx = (WebException)ex;
                    this.OnGetUserAdvancedStatsCompleted(new GetUserAdvancedStatsCompletedEventArgs()
                    {
                        Error = this.CreateErrorFromWebException(webEx),
                        Result = false,
                        UserState = userState,
                        EndDate = endDate,
                        Period = period,
                        Range = range,
                        SessionId = sessionId,
                        StartDate = startDate,
                        Type = type,
                        UserStats = null
                    });
                }
                else
                {
                    throw;
                }
            }
        }

        #endregion

        #endregion

    }
}
