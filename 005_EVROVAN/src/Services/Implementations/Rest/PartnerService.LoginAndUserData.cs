/*
 * Typed, event-based operations on the partner service for login, user galleries, user data and
 * user statistics, plus the completion plumbing for home-page images. Synchronous methods run a
 * fetch-and-parse lambda through ExecuteQuery; on any exception they hand it to ManageException
 * and return null if that call returns. Async methods start _Requester.GetResponseAsync with a
 * private callback and a Tuple carrying the request key and the caller's userState. The callback
 * parses the body, maps it with AutoMapper, stores it with SetResultInCache and raises the
 * matching Completed event. Cached results and WebExceptions thrown while starting a request are
 * reported through the same event, so subscribers see every outcome in one place.
 */
#region

using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using AutoMapper;
using EVROVAN.Entities;
using EVROVAN.Json;
using EVROVAN.Services.EventArgs;
using EVROVAN.Services.Interfaces;
using EVROVAN.Utilities;
using Microsoft.VisualBasic.CompilerServices;

#endregion

namespace EVROVAN.Services.Implementations.Rest
{
    public partial class PartnerService : BaseService, IPartnerService
    {
        #region IPartnerService Members

        /// <summary>
        /// Returns the session user's galleries, or null when the query fails and ManageException
        /// returns normally.
        /// </summary>
        public IEnumerable<Gallery> GetUserGalleries(string sessionId)
        {
            IEnumerable<Gallery> userGalleries = null;

            try
            {
                // The fetch is wrapped in a lambda and passed to ExecuteQuery together with the
                // operation name and URL. The lambda yields JsonObjects while the assigned value
                // is IEnumerable<Gallery>, so ExecuteQuery is where the conversion to entities
                // happens.
                userGalleries = ExecuteQuery<IEnumerable<Gallery>>("GetUserGalleries", () => _JsonParser.ParseIntoArrayObjects(_Requester.GetResponse(RequestUrlHelper.GetUserGalleriesUrl(), sessionId, "GET")), RequestUrlHelper.GetUserGalleriesUrl());
            }
            catch (Exception ex)
            {
                // SetProjectError records the exception in the Visual Basic runtime's Err state
                // while it is handled, and ClearProjectError resets that state once
                // ManageException has returned.
                ProjectData.SetProjectError(ex);
                Exception exception = ex;
                ManageException(exception);
                ProjectData.ClearProjectError();
            }

            return userGalleries;
        }

        #endregion

        #region IPartnerService Members

        /// <summary>
        /// Completion callback in the shape the requester expects: response body, exception, state.
        /// The state must be a Tuple of language id and the caller's userState, otherwise the cast
        /// throws InvalidCastException.
        /// </summary>
        private void GetHomePageImagesAsyncCallback(string responseString, Exception ex, object stateObject)
        {
            var stateInfo = (Tuple<int, object>)stateObject;

            if (ex == null)
            {
                IEnumerable<JsonObject> jsonObjects = _JsonParser.ParseIntoArrayObjects(responseString);

                GetHomePageImagesCompletedEventArgs completedEventArgs;

                // A null parse result is treated as a failed call: the event carries an Error with
                // an empty Code and the default message, Result false and no images.
                if (jsonObjects != null)
                {
                    IEnumerable<HomeImage> homeImages = Mapper.Map<IEnumerable<JsonObject>, IEnumerable<HomeImage>>(jsonObjects);
                    // The cache key is the operation name plus the language-specific URL, the same
                    // pair GetHomePageImagesAsync looks up, so a later request for the same
                    // language can be answered from cache.
                    SetResultInCache("GetHomePageImages", RequestUrlHelper.GetHomePageImagesUrl(stateInfo.Item1), homeImages);
                    completedEventArgs = new GetHomePageImagesCompletedEventArgs()
                    {
                        Error = default(Error),
                        UserState = stateInfo.Item2,
                        Result = true,
                        Images = homeImages,
                        LanguageId = stateInfo.Item1
                    };
                }
                else
                {
                    completedEventArgs = new GetHomePageImagesCompletedEventArgs { 
                        Error = new Error { Code = "", Message = TelrolinErrorMessages.GetDefaultMessage() },
                        UserState = stateInfo.Item2,
                        Result = false,
                        LanguageId = stateInfo.Item1,
                        Images
                        = null
                    };
                }

                OnGetHomePageImagesCompleted(completedEventArgs);
            }
            else if (ex is System.Net.WebException)
            {
                var webException = (System.Net.WebException)ex;
                OnGetHomePageImagesCompleted(new GetHomePageImagesCompletedEventArgs
                {
                    Error = CreateErrorFromWebException(webException),
                    UserState = stateInfo.Item2,
                    Result = false,
                    Images = null,
                    LanguageId = stateInfo.Item1
                });
            }
            else
            {
                // Any other exception is rethrown from the callback instead of being reported
                // through the event.
                throw ex;
            }
        }

        /// <summary>
        /// The handler list is copied to a local first, so a concurrent unsubscribe between the
        /// null check and the call cannot turn the invocation into a call on null. Handlers run
        /// synchronously on the thread that raises the event.
        /// </summary>
        protected void OnGetHomePageImagesCompleted(GetHomePageImagesCompletedEventArgs e)
        {
            IPartnerService.GetHomePageImagesCompletedEventHandler ev = GetHomePageImagesCompletedEvent;

            if (ev != null)
            {
                ev(this, e);
            }
        }

        /// <summary>
        /// MethodImplOptions.Synchronized on these custom accessors locks on the instance.
        /// Concurrent add and remove calls therefore cannot interleave their read-combine-write of
        /// the delegate field and lose a handler.
        /// </summary>
        public event IPartnerService.GetHomePageImagesCompletedEventHandler GetHomePageImagesCompleted
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                GetHomePageImagesCompletedEvent = (IPartnerService.GetHomePageImagesCompletedEventHandler)System.Delegate.Combine(GetHomePageImagesCompletedEvent, value);
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                GetHomePageImagesCompletedEvent = (IPartnerService.GetHomePageImagesCompletedEventHandler)System.Delegate.Remove(GetHomePageImagesCompletedEvent, value);
            }
        }

        #endregion

        #region IPartnerService Members

        /// <summary>
        /// Posts the credentials and returns the session_token string from the response, or null in
        /// three cases. These are: the key is absent; parsing yields null, so ContainsKey is called
        /// on null, throws, and the exception goes to ManageException; or any other failure occurs
        /// that ManageException returns from.
        /// </summary>
        public string LoginUser(string username, string password)
        {
            string sessionId = null;

            try
            {
                // The login request sends no session id; the credentials travel in the POST body
                // built by RequestPostHelper.
                string jsonString = _Requester.GetResponse(RequestUrlHelper.GetLoginUserUrl(), null, "POST", RequestPostHelper.GetLoginUserPost(username, password));

                JsonObject jsonObject = _JsonParser.ParseIntoSingleObject(jsonString);

                if (jsonObject.ContainsKey("session_token"))
                {
                    sessionId = jsonObject.GetValue<string>("session_token", null);
                } 
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception exception = ex;
                ManageException(exception);
                ProjectData.ClearProjectError();
            }

            return sessionId;
        }

        /// <summary>
        /// Starts a non-blocking login. The username is packed into the state Tuple so
        /// LoginUserAsyncCallback can echo it in LoginUserCompletedEventArgs along with userState.
        /// </summary>
        public void LoginUserAsync(string username, string password, object userState)
        {
            try
            {
                _Requester.GetResponseAsync(RequestUrlHelper.GetLoginUserUrl(), LoginUserAsyncCallback, new Tuple<string, object>(username, userState), "POST", RequestPostHelper.GetLoginUserPost(username, password));
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception exception = ex;
                // Only a WebException thrown while starting the request is converted into a failed
                // LoginUserCompleted event; anything else propagates to the caller.
                // ClearProjectError is reached only on the WebException path.
                if (exception is System.Net.WebException)
                {
                    var webException = (System.Net.WebException)exception;
                    OnLoginUserCompleted(new LoginUserCompletedEventArgs()
                    {
                        Error = CreateErrorFromWebException(webException),
                        SessionId = null,
                        Result = false,
                        UserState = userState,
                        Username = username
                    });
                }
                else
                {
                    throw;
                }

                ProjectData.ClearProjectError();
            }
        }

        /// <summary>
        /// Builds the LoginUserCompletedEventArgs from the asynchronous login response and raises
        /// LoginUserCompleted once per call, except when a non-web exception is rethrown.
        /// </summary>
        private void LoginUserAsyncCallback(string responseString, Exception ex, object stateObject)
        {
            var stateInfo = (Tuple<string, object>)stateObject;

            if (ex == null)
            {
                JsonObject jsonObject = _JsonParser.ParseIntoSingleObject(responseString);

                LoginUserCompletedEventArgs e;

                // Unlike LoginUser, this checks for a null parse result before ContainsKey, so a
                // malformed body gives the default-message failure instead of an exception.
                if (jsonObject != null && jsonObject.ContainsKey("session_token"))
                {
                    string sessionId = jsonObject.GetValue<string>("session_token", null);
                    e = new LoginUserCompletedEventArgs()
                    {
                        Error = default(Error),
                        UserState = stateInfo.Item2,
                        Result = !string.IsNullOrEmpty(sessionId),
                        SessionId = sessionId,
                        Username = stateInfo.Item1
                    };
                }
                else
                {
                    // Responses without a session_token key, such as an error body, are reported
                    // with an empty Code and the default message.
                    e = new LoginUserCompletedEventArgs { 
                        Error = new Error { Code = "", Message = TelrolinErrorMessages.GetDefaultMessage() }, 
                        UserState = stateInfo.Item2, 
                        Result = false, 
                        SessionId = null, 
                        Username = stateInfo.Item1
                    };
                }

                OnLoginUserCompleted(e);
            }
            else if (ex is System.Net.WebException)
            {
                var webException = (System.Net.WebException)ex;
                OnLoginUserCompleted(new LoginUserCompletedEventArgs
                {
                    Error = CreateErrorFromWebException(webException),
                    UserState = stateInfo.Item2,
                    Result = false,
                    SessionId = null,
                    Username = stateInfo.Item1
                });
            }
            else
            {
                throw ex;
            }
        }

        protected void OnLoginUserCompleted(LoginUserCompletedEventArgs e)
        {
            IPartnerService.LoginUserCompletedEventHandler ev = LoginUserCompletedEvent;

            if (ev != null)
            {
                ev(this, e);
            }
        }

        /// <summary>
        /// Synchronized accessors serialize subscription changes on this instance, as for
        /// GetHomePageImagesCompleted.
        /// </summary>
        public event IPartnerService.LoginUserCompletedEventHandler LoginUserCompleted
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                LoginUserCompletedEvent = (IPartnerService.LoginUserCompletedEventHandler)System.Delegate.Combine(LoginUserCompletedEvent, value);
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                LoginUserCompletedEvent = (IPartnerService.LoginUserCompletedEventHandler)System.Delegate.Remove(LoginUserCompletedEvent, value);
            }
        }

        #endregion

        #region IPartnerService Members

        /// <summary>
        /// Synchronous user-data lookup through ExecuteQuery; returns null when the query fails and
        /// ManageException returns normally.
        /// </summary>
        public UserData GetUserData(string sessionId)
        {
            UserData userData = null;

            try
            {
                userData = ExecuteQuery<UserData>("GetUserData", () => _JsonParser.ParseIntoSingleObject(_Requester.GetResponse(RequestUrlHelper.GetUserDataUrl(), sessionId, "GET")), RequestUrlHelper.GetUserDataUrl());
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception exception = ex;
                ManageException(exception);
                ProjectData.ClearProjectError();
            }

            return userData;
        }

        /// <summary>
        /// Answers from the cache when possible, otherwise starts an asynchronous GET. Either way
        /// the outcome arrives through GetUserDataCompleted, not as a return value.
        /// </summary>
        public void GetUserDataAsync(string sessionId, object userState)
        {
            try
            {
                // The cache key is the operation name, the user-data URL and the session id.
                // GetUserDataAsyncCallback stores under the same three values, so each session has
                // its own cached entry.
                UserData userData = GetResultFromCache<UserData>("GetUserData", RequestUrlHelper.GetUserDataUrl(), sessionId);

                if (userData == null)
                {
                    _Requester.GetResponseAsync(RequestUrlHelper.GetUserDataUrl(), sessionId, GetUserDataAsyncCallback, new Tuple<string, object>(sessionId, userState));
                }
                else
                {
                    // On a cache hit the event is raised synchronously before this method returns,
                    // so handlers must be attached before the call.
                    OnGetUserDataCompleted(new GetUserDataCompletedEventArgs
                    {
                        Error = default(Error),
                        Result = true,
                        SessionId = sessionId,
                        UserState = userState,
                        UserData = userData
                    });
                }
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception exception = ex;
                if (exception is System.Net.WebException)
                {
                    var webException = (System.Net.WebException)exception;
                    OnGetUserDataCompleted(new GetUserDataCompletedEventArgs()
                    {
                        Error = CreateErrorFromWebException(webException),
                        Result = false,
                        SessionId = sessionId,
                        UserState = userState,
                        UserData = null
                    });
                }
                else
                {
                    throw;
                }

                ProjectData.ClearProjectError();
            }
        }

        /// <summary>
        /// Parses the user-data response, maps it to UserData, caches it per session and raises
        /// GetUserDataCompleted. The state is the (sessionId, userState) Tuple created by
        /// GetUserDataAsync.
        /// </summary>
        private void GetUserDataAsyncCallback(string responseString, Exception ex, object stateObject)
        {
            var stateInfo = (Tuple<string, object>)stateObject;

            if (ex == null)
            {
                JsonObject jsonObject = _JsonParser.ParseIntoSingleObject(responseString);

                GetUserDataCompletedEventArgs completedEventArgs;

                // Only a null parse result counts as failure here; a parsed object is mapped and
                // reported as success whatever its fields contain.
                if (jsonObject != null)
                {
                    UserData userData = Mapper.Map<JsonObject, UserData>(jsonObject);
                    // The entry is stored before the event is raised, so it is already in place
                    // when handlers run.
                    SetResultInCache("GetUserData", RequestUrlHelper.GetUserDataUrl(), stateInfo.Item1, userData);
                    completedEventArgs = new GetUserDataCompletedEventArgs()
                    {
                        Error = default(Error),
                        UserState = stateInfo.Item2,
                        Result = true,
                        UserData = userData,
                        SessionId = stateInfo.Item1
                    };
                }
                else
                {
                    completedEventArgs = new GetUserDataCompletedEventArgs
                    {
                        Error = new Error { Code = "", Message = TelrolinErrorMessages.GetDefaultMessage() },
                        UserState = stateInfo.Item2,
                        Result = false,
                        UserData = null,
                        SessionId = stateInfo.Item1,
                    };
                }

                OnGetUserDataCompleted(completedEventArgs);
            }
            else if (ex is System.Net.WebException)
            {
                var webException = (System.Net.WebException)ex;
                OnGetUserDataCompleted(new GetUserDataCompletedEventArgs
                {
                    Error = CreateErrorFromWebException(webException),
                    UserState = stateInfo.Item2,
                    Result = false,
                    UserData = null,
                    SessionId = stateInfo.Item1
                });
            }
            else
            {
                throw ex;
            }
        }

        protected void OnGetUserDataCompleted(GetUserDataCompletedEventArgs e)
        {
            IPartnerService.GetUserDataCompletedEventHandler ev = GetUserDataCompletedEvent;

            if (ev != null)
            {
                ev(this, e);
            }
        }

        public event IPartnerService.GetUserDataCompletedEventHandler GetUserDataCompleted
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                GetUserDataCompletedEvent = (IPartnerService.GetUserDataCompletedEventHandler)System.Delegate.Combine(GetUserDataCompletedEvent, value);
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                GetUserDataCompletedEvent = (IPartnerService.GetUserDataCompletedEventHandler)System.Delegate.Remove(GetUserDataCompletedEvent, value);
            }
        }

        #endregion

        #region IPartnerService Members

        /// <summary>
        /// Synchronous statistics lookup. The local named userData holds the UserStats result,
        /// which is null when the query fails and ManageException returns normally.
        /// </summary>
        public UserStats GetUserStats(string sessionId)
        {
            UserStats userData = null;

            try
            {
                userData = ExecuteQuery<UserStats>("GetUserStats", () => _JsonParser.ParseIntoSingleObject(_Requester.GetResponse(RequestUrlHelper.GetUserStatsUrl(), sessionId, "GET")), RequestUrlHelper.GetUserStatsUrl());
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception exception = ex;
                ManageException(exception);
                ProjectData.ClearProjectError();
            }

            return userData;
        }

        public void GetUserStatsAsync(string sessionId, object userState)
        {
            try
            {
                // The stats cache key combines "GetUserStats" with the user-data URL (not the
                // stats URL) and the session id. GetUserStatsAsyncCallback writes under exactly
                // the same combination, so the two must change together.
                UserStats userStats = GetResultFromCache<UserStats>("GetUserStats", RequestUrlHelper.GetUserDataUrl(), sessionId);

                if (userStats == null)
                {
                    // The request itself goes to the stats URL, and the callback receives the
                    // (sessionId, userState) Tuple.
                    _Requester.GetResponseAsync(RequestUrlHelper.GetUserStatsUrl(), sessionId, GetUserStatsAsyncCallback, new Tuple<string, object>(sessionId, userState));
                }
                else
                {
                    OnGetUserStatsCompleted(new GetUserStatsCompletedEventArgs
                    {
                        Error = default(Error),
                        Result = true,
                        SessionId = sessionId,
                        UserState = userState,
                        UserStats = userStats
                    });
                }
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception exception = ex;
                if (exception is System.Net.WebException)
                {
                    var webException = (System.Net.WebException)exception;
                    OnGetUserStatsCompleted(new GetUserStatsCompletedEventArgs()
                    {
                        Error = CreateErrorFromWebException(webException),
                        Result = false,
                        SessionId = sessionId,
                        UserState = userState,
                        UserStats = null
                    });
                }
                else
                {
                    throw;
                }

                ProjectData.ClearProjectError();
            }
        }

        /// <summary>
        /// Mirrors GetUserDataAsyncCallback for statistics. A null parse gives the default-message
        /// failure, and a parsed object is mapped to UserStats, cached per session and reported. A
        /// WebException becomes a failed event, and any other exception is rethrown.
        /// </summary>
        private void GetUserStatsAsyncCallback(string responseString, Exception ex, object stateObject)
        {
            var stateInfo = (Tuple<string, object>)stateObject;

            if (ex == null)
            {
                JsonObject jsonObject = _JsonParser.ParseIntoSingleObject(responseString);

                GetUserStatsCompletedEventArgs completedEventArgs;

                if (jsonObject != null)
                {
                    UserStats userStats = Mapper.Map<JsonObject, UserStats>(jsonObject);
                    SetResultInCache("GetUserStats", RequestUrlHelper.GetUserDataUrl(), stateInfo.Item1, userStats);
                    completedEventArgs = new GetUserStatsCompletedEventArgs()
                    {
                        Error = default(Error),
                        UserState = stateInfo.Item2,
                        Result = true,
                        UserStats = userStats,
                        SessionId = stateInfo.Item1
                    };
                }
                else
                {
                    completedEventArgs = new GetUserStatsCompletedEventArgs
                    {
                        Error = new Error { Code = "", Message = TelrolinErrorMessages.GetDefaultMessage() },
                        UserState = stateInfo.Item2,
                        Result = false,
                        UserStats = null,
                        SessionId = stateInfo.Item1
                    };
                }

                OnGetUserStatsCompleted(completedEventArgs);
            }
            else if (ex is System.Net.WebException)
            {
                var webException = (System.Net.WebException)ex;
                OnGetUserStatsCompleted(new GetUserStatsCompletedEventArgs
                {
                    Error = CreateErrorFromWebException(webException),
                    UserState = stateInfo.Item2,
                    Result = false,
                    UserStats = null,
                    SessionId = stateInfo.Item1
                });
            }
            else
            {
                throw ex;
            }
        }

        /// <summary>
        /// Raises GetUserStatsCompleted with the same copy-then-invoke pattern as the other
        /// raisers.
        /// </summary>
        protected void OnGetUserStatsCompleted(GetUserStatsCompletedEventArgs e)
        {
            IPartnerService.GetUserStatsCompletedEventHandler ev = GetUserStatsCompletedEvent;

            if (ev != null)
            {
                ev(this, e);
            }
        }

        public event IPartnerService.GetUserStatsCompletedEventHandler GetUserStatsCompleted
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                GetUserStatsCompletedEvent = (IPartnerService.GetUserStatsCompletedEventHandler)System.Delegate.Combine(GetUserStatsCompletedEvent, value);
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                GetUserStatsCompletedEvent = (IPartnerService.GetUserStatsCompletedEventHandler)System.Delegate.Remove(GetUserStatsCompletedEvent, value);
            }
        }

        #endregion
    }
}
