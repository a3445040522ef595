/*
 * Media galleries, media comps, comp images fetched by URL and home-page images, each offered as a
 * synchronous method and as an asynchronous method that reports through a Completed event, plus
 * the Synchronized event accessors those events need. Asynchronous methods first check the cache
 * under the operation name and request URL. On a hit they raise the event at once; on a miss they
 * start the request with an inline lambda callback that parses and maps the response, stores it in
 * the cache and raises the event. Null parse results and WebExceptions become failed events, while
 * other exceptions are rethrown. The gallery entry points throw NotSupportedException.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Runtime.CompilerServices;
using EVROVAN.Services.EventArgs;
using EVROVAN.Services.Interfaces;
using System.Collections;
using EVROVAN.Json;
using EVROVAN.Entities;
using AutoMapper;
using EVROVAN.Utilities;
using EVROVAN.Exceptions;

namespace EVROVAN.Services.Implementations.Rest {
public partial class PartnerService : BaseService, IPartnerService {
	/// <summary>
	/// Subscription accessors for GetBulkMediaDataCompleted. Synchronized locks on the instance, so
	/// concurrent add and remove cannot lose a handler in the Combine/Remove read-modify-write.
	/// </summary>
	public event IPartnerService.GetBulkMediaDataCompletedEventHandler GetBulkMediaDataCompleted {
		[MethodImpl(MethodImplOptions.Synchronized)]
		add {
			GetBulkMediaDataCompletedEvent = (IPartnerService.GetBulkMediaDataCompletedEventHandler)Delegate.Combine(GetBulkMediaDataCompletedEvent, value);
		}
		[MethodImpl(MethodImplOptions.Synchronized)]
		remove {
			GetBulkMediaDataCompletedEvent = (IPartnerService.GetBulkMediaDataCompletedEventHandler)Delegate.Remove(GetBulkMediaDataCompletedEvent, value);
		}
	}

	/// <summary>
	/// Get the galleries associated with a given media
	/// </summary>
	/// <param name="mediaId">Unique identifier of the media</param>
	/// <param name="languageId">Locale for the language</param>
	/// <param name="thumbnailSize">thumbnail size of the pictures</param>
	public IEnumerable<Gallery> GetMediaGalleries(int mediaId, int languageId, SearchThumbnailSize thumbnailSize) {
		// Always throws NotSupportedException, so callers receive no galleries from this method.
		throw new NotSupportedException();
	}

	/// <summary>
	/// Get the galleries associated with a given media
	/// </summary>
	/// <param name="mediaId">Unique identifier of the media</param>
	/// <param name="languageId">Locale for the language</param>
	/// <param name="thumbnailSize">thumbnail size of the pictures</param>
	public void GetMediaGalleriesAsync(int mediaId, int languageId, SearchThumbnailSize thumbnailSize, object userState) {
		// Throws before any request is started, so this call never raises
		// GetMediaGalleriesCompleted.
		throw new NotSupportedException();
	}

	/// <summary>
	/// Callback for a gallery request. The state Tuple holds mediaId, languageId, thumbnail size
	/// and userState; the first three both rebuild the cache URL and are echoed in the event
	/// arguments.
	/// </summary>
	private void GetMediaGalleriesAsyncCallback(string responseString, Exception ex, object stateObject) {
		var state = (Tuple<int, int, SearchThumbnailSize, object>)stateObject;
		GetMediaGalleriesCompletedEventArgs eventArgs;

		if (ex == null) {
			IEnumerable<JsonObject> jsonResult = _JsonParser.ParseIntoArrayObjects(responseString);

			if (jsonResult != null) {
				// The whole parsed array is mapped to galleries in one AutoMapper call and cached
				// under the name and URL for that media, language and size.
				IEnumerable<Gallery> result = Mapper.Map<IEnumerable<JsonObject>, IEnumerable<Gallery>>(jsonResult);
				SetResultInCache("GetMediaGalleries", RequestUrlHelper.GetMediaGalleriesUrl(state.Item1, state.Item2, state.Item3), result);

				eventArgs = new GetMediaGalleriesCompletedEventArgs() {
					Error = null,
					UserState = state.Item4,
					Result = true,
					Galleries = result,
					MediaId = state.Item1,
					LanguageId = state.Item2,
					ThumbnailSize = state.Item3
				};
			}
			else {
				eventArgs = new GetMediaGalleriesCompletedEventArgs() {
					Error = new Error() {
						Code = "",
						Message = TelrolinErrorMessages.GetDefaultMessage()
					},
					UserState = state.Item4,
					Result = false,
					Galleries = null,
					MediaId = state.Item1,
					LanguageId = state.Item2,
					ThumbnailSize = state.Item3
				};
			}

			OnGetMediaGalleriesCompleted(eventArgs);
		}
		else if (ex is WebException) {
			var webEx = (WebException)ex;

			OnGetMediaGalleriesCompleted(new GetMediaGalleriesCompletedEventArgs() {
				Error = CreateErrorFromWebException(webEx),
				UserState = state.Item4,
				Result = false,
				Galleries = null,
				MediaId = state.Item1,
				LanguageId = state.Item2,
				ThumbnailSize = state.Item3
			});
		}
		else {
			// Non-web exceptions escape the callback rather than becoming a failed event.
			throw ex;
		}
	}

	/// <summary>
	/// Copies the delegate to a local before the null check, so a concurrent unsubscribe cannot
	/// make the invocation fail.
	/// </summary>
	protected void OnGetMediaGalleriesCompleted(GetMediaGalleriesCompletedEventArgs e) {
		var handlers = GetMediaGalleriesCompletedEvent;
		if (handlers != null)
			handlers(this, e);
	}
	public event IPartnerService.GetMediaGalleriesCompletedEventHandler GetMediaGalleriesCompleted {
		[MethodImpl(MethodImplOptions.Synchronized)]
		add {
			GetMediaGalleriesCompletedEvent = (IPartnerService.GetMediaGalleriesCompletedEventHandler)Delegate.Combine(GetMediaGalleriesCompletedEvent, value);
		}
		[MethodImpl(MethodImplOptions.Synchronized)]
		remove {
			GetMediaGalleriesCompletedEvent = (IPartnerService.GetMediaGalleriesCompletedEventHandler)Delegate.Remove(GetMediaGalleriesCompletedEvent, value);
		}
	}

	/// <summary>
	/// Synchronous comp lookup. The URL is computed once and used both as the fetch target and as
	/// ExecuteQuery's key. On failure ManageException receives the exception, and null is returned
	/// if it returns normally.
	/// </summary>
	public Image GetMediaComp(int mediaId) {
		Image result = null;

		try {
			var requestUrl = RequestUrlHelper.GetMediaCompUrl(mediaId);
			result = ExecuteQuery<Image>("GetMediaComp",
										() => _JsonParser.ParseIntoSingleObject(_Requester.GetResponse(requestUrl)),
										requestUrl);
		}
		catch (Exception ex) {
			ManageException(ex);
		}

		return result;

	}

	/// <summary>
	/// The lambda below closes over requestUrl and result, so the same URL is reused as the cache
	/// key when the response arrives. The Tuple still carries mediaId and userState for the event
	/// arguments.
	/// </summary>
	public void GetMediaCompAsync(int mediaId, object userState) {
		try {
			var requestUrl = RequestUrlHelper.GetMediaCompUrl(mediaId);
			Image result = GetResultFromCache<Image>("GetMediaComp", requestUrl);
			if (result == null) {
				_Requester.GetResponseAsync(requestUrl,
												(responseString, ex, stateObject) => {
													var state = (Tuple<int, object>)stateObject;
													GetMediaCompCompletedEventArgs eventArgs;

													if (ex == null) {
														JsonObject jsonResult = _JsonParser.ParseIntoSingleObject(responseString);

														if (jsonResult != null) {
															// The mapped Image is stored in the captured result
															// variable and then cached under the same URL that
															// was checked before the request.
															result = Mapper.Map<JsonObject, Image>(jsonResult);
															SetResultInCache("GetMediaComp", requestUrl, result);

															eventArgs = new GetMediaCompCompletedEventArgs() {
																Error = null,
																UserState = state.Item2,
																Result = true,
																Image = result,
																MediaId = state.Item1
															};
														}
														else {
															// A null parse result is reported with an empty Code
															// and the default message.
															eventArgs = new GetMediaCompCompletedEventArgs()
																			{
																				Error = new Error()
																						{ 
																							Code = "", 
																							Message = TelrolinErrorMessages.GetDefaultMessage() 
																						},
																				UserState = state.Item2,
																				Result = false,
																				Image = null,
																				MediaId = state.Item1
																			};
														}

														OnGetMediaCompCompleted(eventArgs);
													}
													else if (ex is WebException) {
														var webEx = (WebException)ex;

														OnGetMediaCompCompleted(new GetMediaCompCompletedEventArgs() {
															Error = CreateErrorFromWebException(webEx),
															UserState = state.Item2,
															Result = false,
															Image = null,
															MediaId = state.Item1
														});
													}
													else {
														throw ex;
													}
												},
													new Tuple<int, object>(mediaId, userState));
			}
			else
				OnGetMediaCompCompleted(new GetMediaCompCompletedEventArgs() {
					Error = null, 
					Result =true, 
					UserState=userState,
					Image = result,
					MediaId = mediaId
				});
		}
		catch (Exception ex) {
			// Only a WebException thrown while starting the request becomes a failed event; other
			// exceptions propagate to the caller.
			if (ex is WebException) {
				var webEx = (WebException)ex;
				OnGetMediaCompCompleted(new GetMediaCompCompletedEventArgs() {
					Error = CreateErrorFromWebException(webEx),
					Result = false,
					Image = null,
					UserState = userState,
					MediaId = mediaId
				});
			}
			else
				throw;
		}
	}

	protected void OnGetMediaCompCompleted(GetMediaCompCompletedEventArgs e) {
		var handlers = GetMediaCompCompletedEvent;
		if (handlers != null)
			handlers(this, e);
	}
	public event IPartnerService.GetMediaCompCompletedEventHandler GetMediaCompCompleted {
		[MethodImpl(MethodImplOptions.Synchronized)]
		add {
			GetMediaCompCompletedEvent = (IPartnerService.GetMediaCompCompletedEventHandler)Delegate.Combine(GetMediaCompCompletedEvent, value);
		}
		[MethodImpl(MethodImplOptions.Synchronized)]
		remove {
			GetMediaCompCompletedEvent = (IPartnerService.GetMediaCompCompletedEventHandler)Delegate.Remove(GetMediaCompCompletedEvent, value);
		}
	}

	/// <summary>
	/// Fetches raw comp bytes from an absolute URL and caches them by that URL. A body beginning
	/// with "bad", in any letter case, is treated as an error page and raised as a code 101
	/// TelrolinException, which the catch passes to ManageException.
	/// </summary>
	public byte[] GetMediaCompFromMediaUrl(string url) {
		byte[] compImage = null;

		try {
			compImage = GetResultFromCache<byte[]>("GetMediaCompFromMediaUrl", url);
			if (compImage == null) {
				compImage = _Requester.GetResponseBytes(url);

				// Each byte is taken as a Unicode code point, so values 0 to 255 map one-to-one to
				// characters, and because Take follows a lazy Select only the first 20 bytes are
				// converted. For a body "Bad Request", the bytes 66, 97, 100 and so on give "Bad
				// Request", which lowercases to start with "bad".
				var firstChars = compImage.Select(kar => char.ConvertFromUtf32(kar)).Take(20).Aggregate("", (current, item) => current += item);
				if (firstChars.ToLower().StartsWith("bad")) {
					// The error code string "101" both selects the message and is copied onto the
					// exception's Code.
					TelrolinException ex = new TelrolinException(TelrolinErrorMessages.GetMessageByErrorCode("101"));
					ex.Code = "101";
					throw ex;
				}
				// Only bodies that pass the check are stored, so an error page is never cached.
				SetResultInCache("GetMediaCompFromMediaUrl", url, compImage);
			}
		}
		catch (Exception ex) {
			ManageException(ex);
		}

		return compImage;
	}

	/// <summary>
	/// Asynchronous counterpart that reports through GetMediaCompFromMediaUrlCompleted. The
	/// requester hands the callback raw bytes, and the state Tuple carries the URL and userState.
	/// </summary>
	public void GetMediaCompFromMediaUrlAsync(string url, object userState) {
		try {
			byte[] cacheResult = GetResultFromCache<byte[]>("GetMediaCompFromMediaUrl", url);
			if (cacheResult == null) {
				_Requester.GetResponseBytesAsync(url,
												(responseArray, ex, stateObject) => {
													var state = (Tuple<string, object>)stateObject;
													GetMediaCompFromMediaUrlCompletedEventArgs eventArgs;

													if (ex == null) {
														// A null byte array with no exception counts as a
														// generic failure with the default message.
														if (responseArray != null) {
															var firstChars = responseArray.Select(kar => char.ConvertFromUtf32(kar)).Take(20).Aggregate("", (current, item) => current += item);
															// Here the "bad" check produces a failed event whose
															// Error has Code "101" instead of throwing, so
															// asynchronous callers see the same code the
															// synchronous path puts on its exception.
															if (firstChars.ToLower().StartsWith("bad")) {
																eventArgs = new GetMediaCompFromMediaUrlCompletedEventArgs()
																				{
																					Error = new Error
																								{
																									Code = "101",
																									Message = TelrolinErrorMessages.GetMessageByErrorCode("101")
																								},
																					UserState = state.Item2,
																					Result = false,
																					ImageArray = null,
																					Url = state.Item1
																				};
															}
															else {
																// state.Item1 is the URL, so the entry matches the
																// key that both GetMediaCompFromMediaUrl and this
																// method look up.
																SetResultInCache("GetMediaCompFromMediaUrl", state.Item1, responseArray);

																eventArgs = new GetMediaCompFromMediaUrlCompletedEventArgs() {
																	Error = null,
																	UserState = state.Item2,
																	Result = true,
																	ImageArray = responseArray,
																	Url = state.Item1
																};
															}
														}
														else {
															eventArgs = new GetMediaCompFromMediaUrlCompletedEventArgs() {
																Error = new Error()
																		{ 
																			Code = "", 
																			Message = TelrolinErrorMessages.GetDefaultMessage() 
																		},
																UserState = state.Item2,
																Result = false,
																ImageArray = null,
																Url = state.Item1
															};
														}

														OnGetMediaCompFromMediaUrlCompleted(eventArgs);
													}
													else if (ex is WebException) {
														var webEx = (WebException)ex;

														OnGetMediaCompFromMediaUrlCompleted(new GetMediaCompFromMediaUrlCompletedEventArgs() {
															Error = CreateErrorFromWebException(webEx),
															Result = false,
															UserState = state.Item2,
															ImageArray = null,
															Url = state.Item1
														});
													}
													else {
														throw ex;
													}
												},
													new Tuple<string, object>(url, userState));
			}
			else
				OnGetMediaCompFromMediaUrlCompleted(new GetMediaCompFromMediaUrlCompletedEventArgs() {
					Error = null, 
					Result = true, 
					ImageArray = cacheResult, 
					Url = url,
					UserState = userState
				});
		}
		catch (Exception ex) {
			if (ex is WebException) {
				var webEx = (WebException)ex;
				OnGetMediaCompFromMediaUrlCompleted(new GetMediaCompFromMediaUrlCompletedEventArgs() {
					Error = CreateErrorFromWebException(webEx),
					Result = false,
					UserState = userState,
					ImageArray = null,
					Url = url
				});
			}
			else
				throw;
		}
	}

	protected void OnGetMediaCompFromMediaUrlCompleted(GetMediaCompFromMediaUrlCompletedEventArgs e) {
		var handlers = GetMediaCompFromMediaUrlCompletedEvent;
		if (handlers != null)
			handlers(this, e);
	}
	public event IPartnerService.GetMediaCompFromMediaUrlCompletedEventHandler GetMediaCompFromMediaUrlCompleted {
		[MethodImpl(MethodImplOptions.Synchronized)]
		add {
			GetMediaCompFromMediaUrlCompletedEvent = (IPartnerService.GetMediaCompFromMediaUrlCompletedEventHandler)Delegate.Combine(GetMediaCompFromMediaUrlCompletedEvent, value);
		}
		[MethodImpl(MethodImplOptions.Synchronized)]
		remove {
			GetMediaCompFromMediaUrlCompletedEvent = (IPartnerService.GetMediaCompFromMediaUrlCompletedEventHandler)Delegate.Remove(GetMediaCompFromMediaUrlCompletedEvent, value);
		}
	}

	/// <summary>
	/// Synchronous home-page images. requestUrl is the ExecuteQuery key, while the lambda builds
	/// the same URL again from languageId. Returns null on failure when ManageException returns
	/// normally.
	/// </summary>
	public IEnumerable<HomeImage> GetHomePageImages(int languageId) {
		IEnumerable<HomeImage> result = null;

		try {
			var requestUrl = RequestUrlHelper.GetHomePageImagesUrl(languageId);
			result = ExecuteQuery<IEnumerable<HomeImage>>("GetHomePageImages",
										() => _JsonParser.ParseIntoArrayObjects(_Requester.GetResponse(RequestUrlHelper.GetHomePageImagesUrl(languageId))),
										requestUrl);
		}
		catch (Exception ex) {
			ManageException(ex);
		}

		return result;

	}

	/// <summary>
	/// Asynchronous home-page images, raising GetHomePageImagesCompleted. The lambda callback
	/// caches by requestUrl, the same key GetHomePageImagesAsyncCallback uses for the same
	/// language.
	/// </summary>
	public void GetHomePageImagesAsync(int languageId, object userState) {
		try {
			var requestUrl = RequestUrlHelper.GetHomePageImagesUrl(languageId);
			IEnumerable<HomeImage> result = GetResultFromCache<IEnumerable<HomeImage>>("GetHomePageImages", requestUrl);
			if (result == null) {
				_Requester.GetResponseAsync(requestUrl,
												(responseString, ex, stateObject) => {
													var state = (Tuple<int, object>)stateObject;
													GetHomePageImagesCompletedEventArgs eventArgs;

													if (ex == null) {
														IEnumerable<JsonObject> jsonResult = _JsonParser.ParseIntoArrayObjects(responseString);

														if (jsonResult != null) {
															// The array is mapped as a whole into HomeImage
															// entities and cached before the success event is
															// raised.
															result = Mapper.Map<IEnumerable<JsonObject>, IEnumerable<HomeImage>>(jsonResult);
															SetResultInCache("GetHomePageImages", requestUrl, result);

															eventArgs = new GetHomePageImagesCompletedEventArgs() {
																Error = null,
																UserState = state.Item2,
																Result = true,
																Images = result,
																LanguageId = state.Item1
															};
														}
														else {
															eventArgs = new GetHomePageImagesCompletedEventArgs()
																			{
																				Error = new Error() { Code = "", Message = TelrolinErrorMessages.GetDefaultMessage() },
																				UserState = state.Item2,
																				Result = false,
																				Images = null,
																				LanguageId = state.Item1
																			};
														}

														OnGetHomePageImagesCompleted(eventArgs);
													}
													else if (ex is WebException) {
														var webEx = (WebException)ex;

														OnGetHomePageImagesCompleted(new GetHomePageImagesCompletedEventArgs() {
															Error = CreateErrorFromWebException(webEx),
															UserState = state.Item2,
															Result = false,
															Images = null,
															LanguageId=state.Item1
														});
													}
													else {
														throw ex;
													}
												},
													new Tuple<int, object>(languageId, userState));
			}
			else
				OnGetHomePageImagesCompleted(new GetHomePageImagesCompletedEventArgs() {
					Error = null, 
					Result = true, 
					UserState = userState,
					Images = result,
					LanguageId = languageId
				});
		}
		catch (Exception ex) {
			// A WebException thrown while starting the request is reported as a failed event
			// carrying the language id; anything else propagates.
			if (ex is WebException) {
				var webEx = (WebException)ex;
				OnGetHomePageImagesCompleted(new GetHomePageImagesCompletedEventArgs() {
					Error = CreateErrorFromWebException(webEx),
					Result = false,
					UserState = userState,
					Images = null,
					LanguageId = languageId
				});
			}
			else
				throw;
		}
	}

}
}
