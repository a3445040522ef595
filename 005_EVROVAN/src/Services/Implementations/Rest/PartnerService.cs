/*
 * Fetches partner catalogue data from a REST backend (tags, galleries, seasonal gallery themes and
 * countries), either synchronously or through an event-based asynchronous pattern. Synchronous
 * getters pass a cache name, a fetch-and-parse lambda and the request URL to ExecuteQuery, and
 * send any exception to ManageException. Each Async method first looks in the cache under its
 * method name plus the request URL. On a hit it raises its Completed event at once. On a miss it
 * starts a request whose callback parses the JSON array, maps it with AutoMapper, stores it under
 * the same key and then raises the event. Handlers must be subscribed before an Async call, since
 * a cache hit raises the event before the call returns.
 */
using System;
using System.Collections.Generic;
using AutoMapper;
using EVROVAN.Entities;
using EVROVAN.Json;
using EVROVAN.Services.EventArgs;
using EVROVAN.Services.Interfaces;
using EVROVAN.Utilities;

namespace EVROVAN.Services.Implementations.Rest
{
    /// <summary>
    /// Partners' service allows to retrieve Telrolin partners' footage in order to offer this latter to your users.
    /// </summary>
    public partial class PartnerService : BaseService, IPartnerService
    {
        #region Callback methods

        /// <summary>
        /// Completion callback for the tags request, given to the requester with a (languageId,
        /// TagType, userState) tuple. A parsed body, an unparseable body and a web failure each end
        /// in one GetTagsCompleted raise, while any other exception escapes without an event.
        /// </summary>
        private void GetTagsAsyncCallback(string responseString, Exception ex, object stateObject)
        {
            // The cast requires exactly this tuple shape; a state object of another type throws
            // InvalidCastException before any event is raised.
            var state = (Tuple<int, TagType, object>)stateObject;
            
            if (ex == null)
            {
                // A null from the parser is treated as an unusable body and reported through the
                // failure branch below rather than thrown.
                var objects = _JsonParser.ParseIntoArrayObjects(responseString); 
                if (objects != null)
                {
                    // AutoMapper turns the JSON objects into Tag entities using mappings
                    // configured elsewhere; a missing mapping would throw here and no event would
                    // fire.
                    var tagList = Mapper.Map<IEnumerable<JsonObject>, IEnumerable<Tag> >(objects);
                    // The list is cached before the event is raised, so a handler that immediately
                    // asks for the same language and tag type finds it in the cache; the key is
                    // the method name plus the URL rebuilt from the state's first two items.
                    SetResultInCache("GetTags", RequestUrlHelper.GetTagsUrl(state.Item1, state.Item2), tagList);

                    // The event echoes the language and tag type so handlers serving several
                    // concurrent requests can tell the responses apart.
                    OnGetTagsCompleted(new GetTagsCompletedEventArgs
                    {
                        Error = null,
                        UserState = state.Item3,
                        Result = true,
                        Tags = tagList,
                        Type = state.Item2,
                        LanguageId = state.Item1
                    });
                                                
                }
                else
                {
                    // There is no server error to relay here, so the code is left empty and only
                    // the default message is supplied.
                    OnGetTagsCompleted(new GetTagsCompletedEventArgs
                    {
                        Error = new Error
                        {
                            Code = "",
                            Message = TelrolinErrorMessages.GetDefaultMessage()
                        },
                        UserState = state.Item3,
                        Result = false,
                        Tags = null,
                        LanguageId = state.Item1,
                        Type = state.Item2
                    });
                }
            }
            else if (ex is System.Net.WebException)
            {
                // Network and HTTP failures are turned into an Error by the base class helper and
                // delivered through the event instead of being thrown.
                var error = (System.Net.WebException)ex;
                OnGetTagsCompleted(new GetTagsCompletedEventArgs
                {
                    Error = CreateErrorFromWebException(error),
                    Result = false,
                    UserState = state.Item3,
                    Tags = null,   
                    LanguageId = state.Item1,
                    Type = state.Item2
                });
            }
            else
            {
                // Anything that is not a WebException is rethrown from the callback, on whatever
                // thread the requester runs it, so no Completed event fires for that request.
                throw ex;
            }
        }

        /// <summary>
        /// Raises the GetTagsCompleted event.
        /// </summary>
        /// <param name="e">GetTagsCompletedEventArgs that contains both the server's response and the potential error</param>
        protected void OnGetTagsCompleted(GetTagsCompletedEventArgs e)
        {
            // With no subscribers the result is dropped; the check avoids a NullReferenceException
            // on the delegate call.
            if (GetTagsCompletedEvent != null)
            {
                GetTagsCompletedEvent(this, e);
            }
        }

        /// <summary>
        /// Provides event trigered when GetTags has completed retrieving information. This event retrieves the list of tags
        /// </summary>
        public event IPartnerService.GetTagsCompletedEventHandler GetTagsCompleted
        {
            // Handlers live in a multicast delegate field; Combine appends, so handlers run in
            // subscription order and a handler added twice runs twice.
            add { GetTagsCompletedEvent = (IPartnerService.GetTagsCompletedEventHandler) System.Delegate.Combine(GetTagsCompletedEvent, value); }
            // Remove takes out the last occurrence of the handler; removing one that was never
            // added leaves the field unchanged.
            remove { GetTagsCompletedEvent = (IPartnerService.GetTagsCompletedEventHandler) System.Delegate.Remove(GetTagsCompletedEvent, value); }
        }
        #endregion

        #region GetGalleries

        /// <summary>
        /// Get the list of all galleries
        /// </summary>
        /// <param name="languageId">Language identifier. You can find this information using GetLanguages method</param>
        /// <param name="thumbnailSize">Gallery illustration thumbnails size</param>
        /// <returns>A list of Gallery</returns>
        public IEnumerable<Gallery> GetGalleries(int languageId, GalleryThumbnailSize thumbnailSize)
        {
            // Stays null if ExecuteQuery throws and ManageException returns without rethrowing, so
            // callers can receive null instead of a list.
            IEnumerable<Gallery> galleries = null;
            try
            {
                // The lambda only fetches and parses; ExecuteQuery is what yields Gallery items
                // from those JSON objects. The name and URL passed with it are the same pair the
                // Async path uses as its cache key.
                galleries = this.ExecuteQuery<IEnumerable<Gallery>>(
                    "GetGalleries",
                    () => (  _JsonParser.ParseIntoArrayObjects(_Requester.GetResponse(RequestUrlHelper.GetGalleriesUrl(languageId, thumbnailSize)))),
                    RequestUrlHelper.GetGalleriesUrl(languageId, thumbnailSize)); 
                                          
            }
            catch(Exception ex)
            {
                // Every exception, web failures included, goes to the base class handler here,
                // unlike the Async variant, which turns web failures into a failed event.
                ManageException(ex);
                
            }
            return galleries;
        }

        /// <summary>
        /// Get the list of all galleries
        /// </summary>
        /// <param name="languageId">Language identifier. You can find this information using GetLanguages method</param>
        /// <param name="thumbnailSize">Gallery illustration thumbnails size</param>
        /// <param name="userState">Any object that you can attach to the request and that will be available in the callback method</param>
        public void GetGalleriesAsync(int languageId, GalleryThumbnailSize thumbnailSize, object userState)
        {
            try
            {
                // The lookup key is the method name plus the URL; for example language 2 with a
                // given thumbnail size looks up ("GetGalleries", GetGalleriesUrl(2, size)), and a
                // null result means a miss.
                IEnumerable<Gallery> results = GetResultFromCache<IEnumerable<Gallery>>("GetGalleries",  RequestUrlHelper.GetGalleriesUrl(languageId, thumbnailSize));
                // On a miss the request starts and this method returns at once; the tuple order
                // (languageId, thumbnailSize, userState) must match the cast in
                // GetGalleriesAsyncCallback.
                if(results == null)
                    _Requester.GetResponseAsync(RequestUrlHelper.GetGalleriesUrl(languageId, thumbnailSize), new Action<string, Exception, object>(GetGalleriesAsyncCallback), new Tuple<int, GalleryThumbnailSize, object>(languageId, thumbnailSize, userState));
                else
                {
                    // On a hit the event is raised synchronously on the caller's thread with the
                    // cached list instance itself, so no network call is made.
                    this.OnGetGalleriesCompleted(new GetGalleriesCompletedEventArgs
                    {
                        Error = null,
                        Result = true,
                        Galleries = results,
                        UserState = userState,
                        LanguageId = languageId
                    });
                }
                    
                
            }
            catch (Exception ex)
            {
                // A WebException thrown while starting the request becomes a failed event of the
                // same shape the callback produces, so subscribers handle both the same way.
                if (ex is System.Net.WebException)
                {
                    var error = (System.Net.WebException)ex;
                    this.OnGetGalleriesCompleted(new GetGalleriesCompletedEventArgs
                    {
                        Error = CreateErrorFromWebException(error),
                        Result = false,
                        Galleries = null,
                        UserState = userState,
                        LanguageId = languageId
                    });
                }
                else
                {
                    // Other exceptions propagate to the caller of GetGalleriesAsync with their
                    // original stack trace.
                    throw;
                }
                
            }
        }

        /// <summary>
        /// Follows the same parse, map, cache and raise sequence as the tags callback, with state
        /// (languageId, thumbnailSize, userState).
        /// </summary>
        private void GetGalleriesAsyncCallback(string responseString, Exception ex, object stateObject)
        {
            var state = (Tuple<int, GalleryThumbnailSize, object>)stateObject;
            if (ex == null)
            {
                var objects = _JsonParser.ParseIntoArrayObjects(responseString); 
                if (objects != null)
                {
                    // Maps with AutoMapper; the mapped result, not the raw JSON, is what gets
                    // cached and handed to handlers.
                    var galleryList = Mapper.Map<IEnumerable<JsonObject>, IEnumerable<Gallery> >(objects);
                    // The key is rebuilt from the state's language and thumbnail size, so it
                    // equals the one GetGalleriesAsync looked up; a later GetGalleriesAsync(2,
                    // size, x) then takes the hit branch.
                    SetResultInCache("GetGalleries", RequestUrlHelper.GetGalleriesUrl(state.Item1, state.Item2), galleryList);

                    // UserState is the caller's object passed through untouched, so handlers can
                    // match this response to the call that started it.
                    OnGetGalleriesCompleted(new GetGalleriesCompletedEventArgs
                        {
                            Error = null,
                            UserState = state.Item3,
                            Result = true,
                            Galleries = galleryList,
                            LanguageId = state.Item1
                        });
                        
                                                
                }
                else
                {
                    // Parsing gave nothing usable, so a failure is reported with an empty code and
                    // the default message.
                    OnGetGalleriesCompleted(new GetGalleriesCompletedEventArgs
                    {
                        Error = new Error
                        {
                            Code = "",
                            Message = TelrolinErrorMessages.GetDefaultMessage()
                        },
                        UserState = state.Item3,
                        Result = false,
                        Galleries = null,
                        LanguageId = state.Item1
                    });
                }
            }
            else if (ex is System.Net.WebException)
            {
                var error = (System.Net.WebException)ex;
                // The web failure is converted by the base class helper and reported with the
                // original language and user state.
                OnGetGalleriesCompleted(new GetGalleriesCompletedEventArgs
                {
                    Error = CreateErrorFromWebException(error),
                    Result = false,
                    UserState = state.Item3,
                    Galleries = null,
                    LanguageId = state.Item1
                });
            }
            else
            {
                // Non-web exceptions escape from the callback and no GetGalleriesCompleted event
                // is raised.
                throw ex;
            }
            
        }

        /// <summary>
        /// Raises the GetGalleriesCompleted event.
        /// </summary>
        /// <param name="e">GetGalleriesCompletedEventArgs that contains both the server's response and the potential error</param>
        protected void OnGetGalleriesCompleted(GetGalleriesCompletedEventArgs e)
        {
            // Invokes every subscribed handler in order; with none, the result is dropped.
            if (GetGalleriesCompletedEvent != null)
            {
                GetGalleriesCompletedEvent(this, e);
            }
        }

        /// <summary>
        /// Provides event trigered when GetGalleries has completed retrieving information. This event retrieves the list of all galleries
        /// </summary>
        public event IPartnerService.GetGalleriesCompletedEventHandler GetGalleriesCompleted
        {
            // Add and remove go through Delegate.Combine and Delegate.Remove on the backing field,
            // with the same ordering and duplicate rules as the tags event.
            add { GetGalleriesCompletedEvent = (IPartnerService.GetGalleriesCompletedEventHandler) System.Delegate.Combine(GetGalleriesCompletedEvent, value); }
            remove { GetGalleriesCompletedEvent = (IPartnerService.GetGalleriesCompletedEventHandler) System.Delegate.Remove(GetGalleriesCompletedEvent, value); }
        }

        #endregion

        #region GetSeasonalsGalleries

        /// <summary>
        /// Get the list of all seasonal galleries or all seasonal galleries with the same given theme
        /// </summary>
        /// <param name="languageId">Language identifier. You can find this information using GetLanguages method </param>
        /// <param name="thumbnailSize">Gallery illustration thumbnails size</param>
        /// <param name="themeId">Gallery theme for which you want to obtain information </param>
        /// <returns>List of GalleryTheme</returns>
        public IEnumerable<GalleryTheme> GetSeasonalGalleries(int languageId, GalleryThumbnailSize thumbnailSize, int? themeId)
        {
            // Remains null when an exception is handled by ManageException without being rethrown.
            IEnumerable<GalleryTheme> themes = null;

            try
            {
                // themeId is nullable, so one method serves both the full seasonal list and a
                // single theme. It feeds the URL and so the cache key, and each distinct URL is
                // cached on its own.
                themes = this.ExecuteQuery<IEnumerable<GalleryTheme>>(
                    "GetSeasonalGalleries",
                    () => (_JsonParser.ParseIntoArrayObjects(_Requester.GetResponse(RequestUrlHelper.GetSeasonalGalleriesUrl(languageId,thumbnailSize,themeId)))),
                    RequestUrlHelper.GetSeasonalGalleriesUrl(languageId, thumbnailSize, themeId)); 
                                         
            }
            catch (Exception ex)
            {
                // All exceptions are routed to the shared base class handler.
                ManageException(ex);
            }

            return themes;
        }

        /// <summary>
        /// Get the list of all seasonal galleries or all seasonal galleries with the same given theme
        /// </summary>
        /// <param name="languageId">Language identifier. You can find this information using GetLanguages method </param>
        /// <param name="thumbnailSize">Gallery illustration thumbnails size</param>
        /// <param name="themeId">Gallery theme for which you want to obtain information </param>
        /// <param name="userState">Any object that you can attach to the request and that will be available in the callback method</param>
        public void GetSeasonalGalleriesAsync(int languageId, GalleryThumbnailSize thumbnailSize, int? themeId, object userState)
        {
            try
            {
                // All three arguments go into the URL, so language, thumbnail size and theme
                // together decide whether this is a hit.
                IEnumerable<GalleryTheme> results = GetResultFromCache<IEnumerable<GalleryTheme>>("GetSeasonalGalleries", RequestUrlHelper.GetSeasonalGalleriesUrl(languageId, thumbnailSize, themeId));
                // This request uses a four-item tuple with userState last as Item4, unlike the
                // three-item tuples of the galleries and tags requests.
                if(results == null)
                    _Requester.GetResponseAsync(RequestUrlHelper.GetSeasonalGalleriesUrl(languageId, thumbnailSize, themeId), new Action<string, Exception, object>(GetSeasonalGalleriesAsyncCallback), new Tuple<int, GalleryThumbnailSize, int?, object>(languageId, thumbnailSize, themeId, userState));
                else
                {
                    // The hit event carries ThumbnailSize and ThemeId as well, so handlers can
                    // identify which seasonal query it answers.
                    OnGetSeasonalGalleriesCompleted(new GetSeasonalGalleriesCompletedEventArgs
                    {
                        Error = null,
                        Result = true,
                        GalleryThemes = results,
                        UserState = userState,
                        LanguageId = languageId,
                        ThemeId = themeId,
                        ThumbnailSize = thumbnailSize
                    });
                }
                
                
            }
            catch (Exception ex)
            {
                // A WebException raised while starting the request is reported through the event
                // instead of thrown.
                if (ex is System.Net.WebException)
                {
                    var error = (System.Net.WebException)ex;
                    OnGetSeasonalGalleriesCompleted(new GetSeasonalGalleriesCompletedEventArgs
                    {
                        Error = CreateErrorFromWebException(error),
                        Result = false,
                        GalleryThemes = null,
                        UserState = userState,
                        LanguageId = languageId,
                        ThemeId = themeId,
                        ThumbnailSize = thumbnailSize
                    });
                }
                else
                {
                    // Non-web exceptions are rethrown to the caller unchanged.
                    throw;
                }
                
            }
        }

        /// <summary>
        /// Callback for seasonal galleries; its state is (languageId, thumbnailSize, themeId,
        /// userState).
        /// </summary>
        private void GetSeasonalGalleriesAsyncCallback(string responseString, Exception ex, object stateObject)
        {
            // Must match the four-item tuple built in GetSeasonalGalleriesAsync, or the cast
            // throws.
            var state = (Tuple<int, GalleryThumbnailSize, int?,object>)stateObject;
            if (ex == null)
            {
                var objects = _JsonParser.ParseIntoArrayObjects(responseString); 
                if (objects != null)
                {
                    // AutoMapper produces GalleryTheme entities from the parsed objects.
                    var themeList = Mapper.Map<IEnumerable<JsonObject>, IEnumerable<GalleryTheme>>(objects);
                    // Caching under the URL rebuilt from all three state values keeps the key
                    // identical to the lookup key, including the nullable theme.
                    SetResultInCache("GetSeasonalGalleries", RequestUrlHelper.GetSeasonalGalleriesUrl(state.Item1, state.Item2,state.Item3), themeList);

                    // Every request argument is echoed back, with userState taken from Item4.
                    OnGetSeasonalGalleriesCompleted(new GetSeasonalGalleriesCompletedEventArgs
                    {
                        Error = null,
                        UserState = state.Item4,
                        Result = true,
                        GalleryThemes = themeList,
                        LanguageId = state.Item1,
                        ThumbnailSize = state.Item2,
                        ThemeId = state.Item3
                    });
                        
                                                
                }
                else
                {
                    // An unparseable body is reported with an empty code and the default message,
                    // and nothing is cached.
                    OnGetSeasonalGalleriesCompleted(new GetSeasonalGalleriesCompletedEventArgs
                    {
                        Error = new Error
                        {
                            Code = "",
                            Message = TelrolinErrorMessages.GetDefaultMessage()
                        },
                        UserState = state.Item4,
                        Result = false,
                        GalleryThemes = null,
                        LanguageId = state.Item1,
                        ThumbnailSize = state.Item2,
                        ThemeId = state.Item3
                    });
                }
            }
            else if (ex is System.Net.WebException)
            {
                var error = (System.Net.WebException)ex;
                // The web failure is converted by the base class helper and delivered with all
                // request arguments.
                OnGetSeasonalGalleriesCompleted(new GetSeasonalGalleriesCompletedEventArgs
                {
                    Error = CreateErrorFromWebException(error),
                    Result = false,
                    UserState = state.Item4,
                    GalleryThemes = null,
                    LanguageId = state.Item1,
                    ThumbnailSize = state.Item2,
                    ThemeId = state.Item3
                });
            }
            else
            {
                // Other exceptions escape the callback, so no completion event fires for this
                // request.
                throw ex;
            }
            
        }

        /// <summary>
        /// Raises the GetSeasonalGalleriesCompleted event.
        /// </summary>
        /// <param name="e">GetSeasonalGalleriesCompletedEventArgs that contains both the server's response and the potential error</param>
        protected void OnGetSeasonalGalleriesCompleted(GetSeasonalGalleriesCompletedEventArgs e)
        {
            // Raises only when at least one handler is attached.
            if (GetSeasonalGalleriesCompletedEvent != null)
            {
                GetSeasonalGalleriesCompletedEvent(this, e);
            }
        }

        /// <summary>
        /// Provides event trigered when GetSeasonalGalleries has completed retrieving information. This event retrieves the list of seasonal gallery themes
        /// </summary>
        public event IPartnerService.GetSeasonalGalleriesCompletedEventHandler GetSeasonalGalleriesCompleted
        {
            // Handlers are combined into and removed from the backing delegate field.
            add { GetSeasonalGalleriesCompletedEvent = (IPartnerService.GetSeasonalGalleriesCompletedEventHandler) System.Delegate.Combine(GetSeasonalGalleriesCompletedEvent, value); }
            remove { GetSeasonalGalleriesCompletedEvent = (IPartnerService.GetSeasonalGalleriesCompletedEventHandler) System.Delegate.Remove(GetSeasonalGalleriesCompletedEvent, value); }
        }

        #endregion

        #region GetCountries

        /// <summary>
        /// Retrieves the list of all countries of origin
        /// </summary>
        /// <param name="languageId">Language identifier. You can find this information using GetLanguages method</param>
        /// <returns>The list of all countries of origin</returns>
        public IEnumerable<Country> GetCountries(int languageId)
        {
            // Null is returned when the exception path does not rethrow.
            IEnumerable<Country> countries = null;
            try
            {

                // Only languageId shapes the URL, so countries are fetched and cached once per
                // language.
                countries = this.ExecuteQuery<IEnumerable<Country>>(
                    "GetCountries",
                    () => (_JsonParser.ParseIntoArrayObjects(_Requester.GetResponse(RequestUrlHelper.GetCountriesUrl(languageId)))),
                    RequestUrlHelper.GetCountriesUrl(languageId)); 
                                            
            }

            catch (Exception ex)
            {
                // Failures go to the shared base class exception handler.
                ManageException(ex);
            }

            return countries;
        }

        /// <summary>
        /// Retrieves the list of all countries of origin
        /// </summary>
        /// <param name="languageId">Language identifier. You can find this information using GetLanguages method</param>
        /// <param name="userState">Any object that you can attach to the request and that will be available in the callback method</param>
        public void GetCountriesAsync(int languageId, object userState)
        {
            try
            {
                // Example: GetCountriesAsync(3, s) misses on its first call and starts a request.
                // Once its callback has cached the list, a second call with 3 hits and gets the
                // event immediately, while a call with 4 misses again.
                IEnumerable<Country> results = GetResultFromCache<IEnumerable<Country>>("GetCountries", RequestUrlHelper.GetCountriesUrl(languageId));
                
                // On a miss the state is a two-item tuple (languageId, userState), matching the
                // cast in GetCountriesAsyncCallback.
                if(results == null)
                    _Requester.GetResponseAsync(RequestUrlHelper.GetCountriesUrl(languageId), new Action<string, Exception, object>(GetCountriesAsyncCallback), new Tuple<int, object>(languageId, userState));
                else
                {
                    // On a hit the cached list is delivered synchronously before this method
                    // returns.
                    this.OnGetCountriesCompleted(new GetCountriesCompletedEventArgs
                    {
                        Error = null,
                        Result = true,
                        Countries = results,
                        UserState = userState,
                        LanguageId = languageId
                    });
                }
                    
                
            }
            catch (Exception ex)
            {
                // Web failures at request start become a failed event, mirroring the callback's
                // web failure branch.
                if (ex is System.Net.WebException)
                {
                    var error = (System.Net.WebException)ex;
                    this.OnGetCountriesCompleted(new GetCountriesCompletedEventArgs
                    {
                        Error = CreateErrorFromWebException(error),
                        Result = false,
                        Countries = null,
                        UserState = userState,
                        LanguageId = languageId
                    });
                }
                else
                {
                    // Non-web exceptions propagate to the caller with their stack trace intact.
                    throw;
                }
                
            }
        }

        /// <summary>
        /// Callback for the countries request; its state is (languageId, userState).
        /// </summary>
        private void GetCountriesAsyncCallback(string responseString, Exception ex, object stateObject)
        {
            // The cast fails if the state is not the two-item tuple built by GetCountriesAsync.
            var state = (Tuple<int, object>)stateObject;
            if (ex == null)
            {
                var objects = _JsonParser.ParseIntoArrayObjects(responseString); 
                if (objects != null)
                {
                    // The countries are mapped from the parsed JSON objects with AutoMapper.
                    var countryList = Mapper.Map<IEnumerable<JsonObject>, IEnumerable<Country>>(objects);
                    // Cached under the per-language URL, the same key GetCountriesAsync checks, so
                    // later calls for this language skip the network.
                    SetResultInCache("GetCountries", RequestUrlHelper.GetCountriesUrl(state.Item1), countryList);

                    // User state comes from Item2 here because this tuple has only two items.
                    OnGetCountriesCompleted(new GetCountriesCompletedEventArgs
                        {
                            Error = null,
                            UserState = state.Item2,
                            Result = true,
                            Countries = countryList,
                            LanguageId = state.Item1
                        });
                        
                                                
                }
                else
                {
                    // An unparseable body gives a failure with an empty code and the default
                    // message, and the cache is left untouched.
                    OnGetCountriesCompleted(new GetCountriesCompletedEventArgs
                    {
                        Error = new Error
                        {
                            Code = "",
                            Message = TelrolinErrorMessages.GetDefaultMessage()
                        },
                        UserState = state.Item2,
                        Result = false,
                        Countries = null,
                        LanguageId = state.Item1
                    });
                }
            }
            else if (ex is System.Net.WebException)
            {
                // The web failure becomes an Error and is reported with the language and user
                // state.
                var error = (System.Net.WebException)ex;
                OnGetCountriesCompleted(new GetCountriesCompletedEventArgs
                {
                    Error = CreateErrorFromWebException(error),
                    Result = false,
                    UserState = state.Item2,
                    Countries = null,
                    LanguageId = state.Item1
                });
            }
            else
            {
                // Other exceptions are rethrown from the callback and no countries event is
                // raised.
                throw ex;
            }
            
        }

        /// <summary>
        /// Raises the GetCountriesCompleted event.
        /// </summary>
        /// <param name="e">GetCountriesCompletedEventArgs that contains both the server's response and the potential error</param>
        protected void OnGetCountriesCompleted(GetCountriesCompletedEventArgs e)
        {
            // Reads the GetCountriesCompletedEvent delegate and skips the raise when no handler is
            // attached.
            if (GetCountriesCompletedEvent != null)
            {
                GetCountriesCompletedEvent(this, e);
            }
        }
        #endregion

    }
}
