/*
 * Sends gallery reordering requests (move up, move down, move to top) to a remote service, each in
 * a blocking form that returns a bool and an asynchronous form that reports through an event, and
 * it finishes the advanced user stats request by parsing, mapping, caching and raising its event.
 * Each asynchronous call packs its inputs into a Tuple handed to _Requester.GetResponseAsync as
 * state, and the matching callback unpacks that tuple by position. The callback raises the
 * completed event with Result true when no exception arrived, or with Result false and an error
 * built from a WebException. Any other exception is thrown from the callback and raises no event.
 * Event subscriptions are combined into delegate fields under an instance lock, and each
 * On...Completed method copies the field before invoking it.
 */
using System;
using System.Collections.Generic;
using EVROVAN.Entities;
using EVROVAN.Json;
using EVROVAN.Services.Interfaces;
using EVROVAN.Services.EventArgs;
using EVROVAN.Utilities;
using AutoMapper;

namespace EVROVAN.Services.Implementations.Rest
{
    public partial class PartnerService : BaseService, EVROVAN.Services.Interfaces.IPartnerService
    {
        /// <summary>
        /// Completion callback for the advanced stats request, run when the response or a failure
        /// is available.
        /// </summary>
        private void GetUserAdvancedStatsAsyncCallback(string responseString, Exception ex, object stateObject)
        {
            // The cast requires the state to be exactly this seven-item tuple: session id, stats
            // type, time range, optional period, optional start date, optional end date and the
            // caller's user state. Any other shape throws InvalidCastException here, before any
            // branch runs.
            Tuple<string, UserStatsType, UserStatsTimeRange, UserStatsDatePeriod?, DateTime?, DateTime?, object> state = (Tuple<string, UserStatsType, UserStatsTimeRange, UserStatsDatePeriod?, DateTime?, DateTime?, object>)stateObject;

            if (ex == null)
            {
                // Only reached when the request produced no exception, so the response string is
                // expected to hold one JSON object.
                JsonObject jsonObject = _JsonParser.ParseIntoSingleObject(responseString);
                // The type and range travel with the parsed JSON into the mapper, so the mapping
                // can depend on them as well as on the response body.
                UserAdvancedStats userStats = Mapper.Map<Tuple<JsonObject, UserStatsType, UserStatsTimeRange>, UserAdvancedStats>(new Tuple<JsonObject, UserStatsType, UserStatsTimeRange>(jsonObject, state.Item2, state.Item3));

                // The cache entry is keyed by the operation name, the same URL the request inputs
                // produce and the session id. It is stored before the event is raised, so the
                // entry already exists when handlers run.
                this.SetResultInCache("GetUserAdvancedStats", RequestUrlHelper.GetUserAdvancedStatsUrl(state.Item2, state.Item3, state.Item4, state.Item5, state.Item6), state.Item1, userStats);

                // Every request input is echoed back in the event args, so a handler serving
                // several concurrent requests can tell which one completed.
                OnGetUserAdvancedStatsCompleted(new GetUserAdvancedStatsCompletedEventArgs
                {
                    EndDate = state.Item6,
                    Error = null,
                    Period = state.Item4,
                    Range = state.Item3,
                    Result = true,
                    SessionId = state.Item1,
                    StartDate = state.Item5,
                    Type = state.Item2,
                    UserState = state.Item7,
                    UserStats = userStats
                });
            }
            else if (ex is System.Net.WebException)
            {
                // Only a WebException becomes a failed result; UserStats is null and nothing is
                // cached in this branch.
                System.Net.WebException webException = (System.Net.WebException)ex;

                OnGetUserAdvancedStatsCompleted(new GetUserAdvancedStatsCompletedEventArgs
                {
                    EndDate = state.Item6,
                    Error = CreateErrorFromWebException(webException),
                    Period = state.Item4,
                    Range = state.Item3,
                    Result = false,
                    SessionId = state.Item1,
                    StartDate = state.Item5,
                    Type = state.Item2,
                    UserState = state.Item7,
                    UserStats = null
                });
            }
            else
            {
                // Reached for any non-web failure; the exception goes to whoever invoked the
                // callback and the completed event is not raised.
                throw ex;
            }
        }

        /// <summary>
        /// Raises the stats event, doing nothing when no handler is subscribed.
        /// </summary>
        protected void OnGetUserAdvancedStatsCompleted(GetUserAdvancedStatsCompletedEventArgs e)
        {
            // The field is read once into a local, so a handler removed on another thread between
            // the null check and the call cannot leave a null delegate to invoke.
            IPartnerService.GetUserAdvancedStatsCompletedEventHandler handler = GetUserAdvancedStatsCompletedEvent;

            if (handler != null)
            {
                handler(this, e);
            }
        }

        /// <summary>
        /// Custom accessors store subscribers in a delegate field that the raise method reads
        /// directly.
        /// </summary>
        public event IPartnerService.GetUserAdvancedStatsCompletedEventHandler GetUserAdvancedStatsCompleted
        {
            // Synchronized on an instance accessor locks the service object, so adds and removes
            // on every event here run one at a time. For example, with handler A subscribed,
            // adding B gives the invocation list A then B; removing A leaves B; removing B sets
            // the field to null, which the raise method checks for.
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add
            {
                GetUserAdvancedStatsCompletedEvent = (IPartnerService.GetUserAdvancedStatsCompletedEventHandler)System.Delegate.Combine(GetUserAdvancedStatsCompletedEvent, value);
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove
            {
                GetUserAdvancedStatsCompletedEvent = (IPartnerService.GetUserAdvancedStatsCompletedEventHandler)System.Delegate.Remove(GetUserAdvancedStatsCompletedEvent, value);
            }
        }

        /// <summary>
        /// Blocking move up: it returns true only when GetResponse returns without throwing, and
        /// false otherwise.
        /// </summary>
        public bool MoveUpMediaInUserGallery(string sessionId, int mediaId, string galleryId)
        {
            bool ret = false;

            try
            {
                string responseString = _Requester.GetResponse(RequestUrlHelper.MoveUpMediaInUserGalleryUrl(), sessionId, "POST", RequestPostHelper.MoveUpMediaInUserGalleryPost(mediaId, galleryId));
                // Success is judged by the absence of an exception alone; the response body is not
                // inspected.
                ret = true;
            }
            catch (Exception ex)
            {
                // Any exception, web-related or not, goes to ManageException. If that call
                // returns, the method returns false.
                ManageException(ex);
            }

            return ret;
        }

        /// <summary>
        /// Starts a move up without blocking; the outcome arrives through
        /// MoveUpMediaInUserGalleryCompleted, not as a return value.
        /// </summary>
        public void MoveUpMediaInUserGalleryAsync(string sessionId, int mediaId, string galleryId, object userState)
        {
            try
            {
                // The tuple order (session id, media id, gallery id, user state) must match the
                // cast in the callback, which reads the values back by position.
                _Requester.GetResponseAsync(RequestUrlHelper.MoveUpMediaInUserGalleryUrl(), sessionId, MoveUpMediaInUserGalleryAsyncCallback, new Tuple<string, int, string, object>(sessionId, mediaId, galleryId, userState), "POST", RequestPostHelper.MoveUpMediaInUserGalleryPost(mediaId, galleryId));
            }
            catch (Exception ex)
            {
                // A WebException thrown while the request is being started is reported through the
                // same event as a failure, so callers handle one path for both early and late web
                // errors.
                if (ex is System.Net.WebException)
                {
                    System.Net.WebException webException = (System.Net.WebException)ex;
                    OnMoveUpMediaInUserGalleryCompleted(new MoveUpMediaInUserGalleryCompletedEventArgs
                    {
                        Error = CreateErrorFromWebException(webException),
                        SessionId = sessionId,
                        Result = false,
                        UserState = userState,
                        GalleryId = galleryId,
                        MediaId = mediaId
                    });
                }
                else
                {
                    // Non-web exceptions from starting the request are rethrown unchanged to the
                    // caller and raise no event.
                    throw;
                }
            }
        }

        /// <summary>
        /// Completion callback for move up; like the blocking form, it treats the absence of an
        /// exception as success and ignores the response body.
        /// </summary>
        private void MoveUpMediaInUserGalleryAsyncCallback(string responseString, Exception ex, object stateObject)
        {
            // This fails with InvalidCastException if the state is not the four-item tuple built
            // when the request started.
            Tuple<string, int, string, object> state = (Tuple<string, int, string, object>)stateObject;

            if (ex == null)
            {
                OnMoveUpMediaInUserGalleryCompleted(new MoveUpMediaInUserGalleryCompletedEventArgs
                {
                    Error = null,
                    SessionId = state.Item1,
                    UserState = state.Item4,
                    Result = true,
                    GalleryId = state.Item3,
                    MediaId = state.Item2
                });
            }
            else if (ex is System.Net.WebException)
            {
                // The failure event carries the same identifying values as the success event, with
                // Result false and an error built from the web exception.
                System.Net.WebException webException = (System.Net.WebException)ex;

                OnMoveUpMediaInUserGalleryCompleted(new MoveUpMediaInUserGalleryCompletedEventArgs
                {
                    Error = CreateErrorFromWebException(webException),
                    SessionId = state.Item1,
                    UserState = state.Item4,
                    Result = false,
                    GalleryId = state.Item3,
                    MediaId = state.Item2
                });
            }
            else
            {
                // Any non-web failure leaves the callback and no completed event is raised for
                // this request.
                throw ex;
            }
        }

        /// <summary>
        /// Raises the move up event through a local copy of the delegate field, skipping the call
        /// when nobody is subscribed.
        /// </summary>
        protected void OnMoveUpMediaInUserGalleryCompleted(MoveUpMediaInUserGalleryCompletedEventArgs e)
        {
            IPartnerService.MoveUpMediaInUserGalleryCompletedEventHandler handler = MoveUpMediaInUserGalleryCompletedEvent;

            if (handler != null)
            {
                handler(this, e);
            }
        }

        /// <summary>
        /// Subscriptions are combined into the delegate field under the instance lock shared with
        /// the other event accessors.
        /// </summary>
        public event IPartnerService.MoveUpMediaInUserGalleryCompletedEventHandler MoveUpMediaInUserGalleryCompleted
        {
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add
            {
                MoveUpMediaInUserGalleryCompletedEvent = (IPartnerService.MoveUpMediaInUserGalleryCompletedEventHandler)System.Delegate.Combine(MoveUpMediaInUserGalleryCompletedEvent, value);
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove
            {
                MoveUpMediaInUserGalleryCompletedEvent = (IPartnerService.MoveUpMediaInUserGalleryCompletedEventHandler)System.Delegate.Remove(MoveUpMediaInUserGalleryCompletedEvent, value);
            }
        }

        /// <summary>
        /// Blocking move down; it mirrors the move up flow but uses the move down URL and POST
        /// body.
        /// </summary>
        public bool MoveDownMediaInUserGallery(string sessionId, int mediaId, string galleryId)
        {
            bool ret = false;

            try
            {
                // Only whether this call throws matters; the returned string is not read.
                string responseString = _Requester.GetResponse(RequestUrlHelper.MoveDownMediaInUserGalleryUrl(), sessionId, "POST", RequestPostHelper.MoveDownMediaInUserGalleryPost(mediaId, galleryId));
                ret = true;
            }
            catch (Exception ex)
            {
                // After ManageException returns, ret is still false, because the assignment to
                // true follows the request that threw.
                ManageException(ex);
            }

            return ret;
        }

        /// <summary>
        /// Asynchronous move down; its result is delivered only through
        /// MoveDownMediaInUserGalleryCompleted.
        /// </summary>
        public void MoveDownMediaInUserGalleryAsync(string sessionId, int mediaId, string galleryId, object userState)
        {
            try
            {
                // The state tuple is passed through the requester untouched and comes back to the
                // callback as the stateObject argument.
                _Requester.GetResponseAsync(RequestUrlHelper.MoveDownMediaInUserGalleryUrl(), sessionId, MoveDownMediaInUserGalleryAsyncCallback, new Tuple<string, int, string, object>(sessionId, mediaId, galleryId, userState), "POST", RequestPostHelper.MoveDownMediaInUserGalleryPost(mediaId, galleryId));
            }
            catch (Exception ex)
            {
                // An early WebException becomes a failed event using the method's own arguments,
                // because no state tuple has reached a callback.
                if (ex is System.Net.WebException)
                {
                    System.Net.WebException webException = (System.Net.WebException)ex;
                    OnMoveDownMediaInUserGalleryCompleted(new MoveDownMediaInUserGalleryCompletedEventArgs
                    {
                        Error = CreateErrorFromWebException(webException),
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
        /// Completion callback for move down; it follows the same three-way branch on the exception
        /// as the other callbacks.
        /// </summary>
        private void MoveDownMediaInUserGalleryAsyncCallback(string responseString, Exception ex, object stateObject)
        {
            // The positions here match the tuple built when the request started: Item1 session,
            // Item2 media id, Item3 gallery id, Item4 user state.
            Tuple<string, int, string, object> state = (Tuple<string, int, string, object>)stateObject;

            if (ex == null)
            {
                OnMoveDownMediaInUserGalleryCompleted(new MoveDownMediaInUserGalleryCompletedEventArgs
                {
                    Error = null,
                    SessionId = state.Item1,
                    UserState = state.Item4,
                    Result = true,
                    GalleryId = state.Item3,
                    MediaId = state.Item2
                });
            }
            else if (ex is System.Net.WebException)
            {
                // Only WebException failures are turned into a reported failure.
                System.Net.WebException webException = (System.Net.WebException)ex;

                OnMoveDownMediaInUserGalleryCompleted(new MoveDownMediaInUserGalleryCompletedEventArgs
                {
                    Error = CreateErrorFromWebException(webException),
                    SessionId = state.Item1,
                    UserState = state.Item4,
                    Result = false,
                    GalleryId = state.Item3,
                    MediaId = state.Item2
                });
            }
            else
            {
                // Non-web exceptions escape to the requester's calling code.
                throw ex;
            }
        }

        /// <summary>
        /// Raises the move down event only when at least one handler is present.
        /// </summary>
        protected void OnMoveDownMediaInUserGalleryCompleted(MoveDownMediaInUserGalleryCompletedEventArgs e)
        {
            IPartnerService.MoveDownMediaInUserGalleryCompletedEventHandler handler = MoveDownMediaInUserGalleryCompletedEvent;

            if (handler != null)
            {
                handler(this, e);
            }
        }

        /// <summary>
        /// Subscribers are kept in the move down delegate field that the raise method reads.
        /// </summary>
        public event IPartnerService.MoveDownMediaInUserGalleryCompletedEventHandler MoveDownMediaInUserGalleryCompleted
        {
            // These accessors take the same object lock as the others, so concurrent subscribes
            // cannot drop a handler from the combined list.
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add
            {
                MoveDownMediaInUserGalleryCompletedEvent = (IPartnerService.MoveDownMediaInUserGalleryCompletedEventHandler)System.Delegate.Combine(MoveDownMediaInUserGalleryCompletedEvent, value);
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove
            {
                MoveDownMediaInUserGalleryCompletedEvent = (IPartnerService.MoveDownMediaInUserGalleryCompletedEventHandler)System.Delegate.Remove(MoveDownMediaInUserGalleryCompletedEvent, value);
            }
        }

        /// <summary>
        /// Blocking move to top; it returns true on a request that does not throw.
        /// </summary>
        public bool MoveMediaToTopInUserGallery(string sessionId, int mediaId, string galleryId)
        {
            bool ret = false;

            try
            {
                // The URL and the POST body that carries the media and gallery ids come from the
                // helpers for this operation.
                string responseString = _Requester.GetResponse(RequestUrlHelper.MoveMediaToTopInUserGalleryUrl(), sessionId, "POST", RequestPostHelper.MoveMediaToTopInUserGalleryPost(mediaId, galleryId));
                ret = true;
            }
            catch (Exception ex)
            {
                ManageException(ex);
            }

            return ret;
        }

        /// <summary>
        /// Asynchronous move to top, completed through MoveMediaToTopInUserGalleryCompleted.
        /// </summary>
        public void MoveMediaToTopInUserGalleryAsync(string sessionId, int mediaId, string galleryId, object userState)
        {
            try
            {
                // The state tuple has the same four-item shape as the move up and move down
                // requests, and the callback casts it back.
                _Requester.GetResponseAsync(RequestUrlHelper.MoveMediaToTopInUserGalleryUrl(), sessionId, MoveMediaToTopInUserGalleryAsyncCallback, new Tuple<string, int, string, object>(sessionId, mediaId, galleryId, userState), "POST", RequestPostHelper.MoveMediaToTopInUserGalleryPost(mediaId, galleryId));
            }
            catch (Exception ex)
            {
                // Start-time web errors become a failed event, so the caller does not need a try
                // block around this call for them.
                if (ex is System.Net.WebException)
                {
                    System.Net.WebException webException = (System.Net.WebException)ex;
                    OnMoveMediaToTopInUserGalleryCompleted(new MoveMediaToTopInUserGalleryCompletedEventArgs
                    {
                        Error = CreateErrorFromWebException(webException),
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
        /// Completion callback for move to top; it raises the event with Result true when the
        /// requester reports no exception.
        /// </summary>
        private void MoveMediaToTopInUserGalleryAsyncCallback(string responseString, Exception ex, object stateObject)
        {
            // A state object of any other shape throws InvalidCastException here.
            Tuple<string, int, string, object> state = (Tuple<string, int, string, object>)stateObject;

            if (ex == null)
            {
                OnMoveMediaToTopInUserGalleryCompleted(new MoveMediaToTopInUserGalleryCompletedEventArgs
                {
                    Error = null,
                    SessionId = state.Item1,
                    UserState = state.Item4,
                    Result = true,
                    GalleryId = state.Item3,
                    MediaId = state.Item2
                });
            }
            else if (ex is System.Net.WebException)
            {
                // The error passed to handlers is built from the web exception; the other fields
                // echo the request.
                System.Net.WebException webException = (System.Net.WebException)ex;

                OnMoveMediaToTopInUserGalleryCompleted(new MoveMediaToTopInUserGalleryCompletedEventArgs
                {
                    Error = CreateErrorFromWebException(webException),
                    SessionId = state.Item1,
                    UserState = state.Item4,
                    Result = false,
                    GalleryId = state.Item3,
                    MediaId = state.Item2
                });
            }
            else
            {
                // Non-web exceptions raise no event and propagate from the callback.
                throw ex;
            }
        }

        /// <summary>
        /// Raises the move to top event only when a handler is subscribed, using the delegate
        /// copied from the field.
        /// </summary>
        protected void OnMoveMediaToTopInUserGalleryCompleted(MoveMediaToTopInUserGalleryCompletedEventArgs e)
        {
            IPartnerService.MoveMediaToTopInUserGalleryCompletedEventHandler handler = MoveMediaToTopInUserGalleryCompletedEvent;

            if (handler != null)
            {
                handler(this, e);
            }
        }

        /// <summary>
        /// These accessors lock the service instance, keeping the delegate field consistent under
        /// concurrent subscription.
        /// </summary>
        public event IPartnerService.MoveMediaToTopInUserGalleryCompletedEventHandler MoveMediaToTopInUserGalleryCompleted
        {
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add
            {
                MoveMediaToTopInUserGalleryCompletedEvent = (IPartnerService.MoveMediaToTopInUserGalleryCompletedEventHandler)System.Delegate.Combine(MoveMediaToTopInUserGalleryCompletedEvent, value);
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove
            {
                MoveMediaToTopInUserGalleryCompletedEvent = (IPartnerService.MoveMediaToTopInUserGalleryCompletedEventHandler)System.Delegate.Remove(MoveMediaToTopInUserGalleryCompletedEvent, value);
            }
        }
    }
}
