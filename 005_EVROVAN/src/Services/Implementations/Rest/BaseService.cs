/*
 * Wraps a REST API behind synchronous and event-based asynchronous calls, with optional result
 * caching. Each call builds a URL, fetches the response through the shared RestRequester, parses
 * it with the JsonParser and maps the JSON to entities through AutoMapper mappings registered once
 * in the static constructor. Synchronous calls turn a WebException into a TelrolinException read
 * from the response body. Asynchronous calls report a WebException through their completed event
 * as an Error. Cache keys combine the API key, operation name, request URL and optional session
 * id, so results never cross API keys.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.Contracts;
using System.IO;
using System.Net;
using AutoMapper;
using EVROVAN.Entities;
using EVROVAN.Exceptions;
using EVROVAN.Json;
using EVROVAN.Services.EventArgs;
using EVROVAN.Services.Interfaces;
using EVROVAN.Services.Interfaces.Rest;
using EVROVAN.Utilities;

namespace EVROVAN.Services.Implementations.Rest
{
	public abstract class BaseService : IBaseService
	{
		/// <summary>
		/// Stays null when the single-argument constructor is used, and the cache helpers then skip
		/// caching entirely.
		/// </summary>
		private ICacheAdapter _CacheAdapter;
		protected string _ApiKey;
		protected RestRequester _Requester = null;
		protected IJsonParser _JsonParser = new JsonParser();

		static BaseService()
		{
			// Registers the JsonObject-to-entity mappings before any instance exists, because
			// every Mapper.Map call in this class depends on them.
			BaseServiceMapping.DefineMapping();
		}

		public BaseService(string apiKey, ICacheAdapter cacheAdapter)
		{
			// ApiKey is assigned while _Requester is still null, so its setter skips the requester
			// update and the requester is created with the key on the next line.
			this.ApiKey = apiKey;
			this.CacheAdapter = cacheAdapter;
			this._Requester = new RestRequester(apiKey);
		}

		public BaseService(string apiKey)
		{
			this.ApiKey = apiKey;
			this._Requester = new RestRequester(apiKey);
		}

		public ICacheAdapter CacheAdapter
		{
			get
			{
				return _CacheAdapter;
			}
			set
			{
				// States the precondition that a cache adapter, once assigned, is not null; to run
				// uncached, use the single-argument constructor instead.
				Contract.Requires<ArgumentNullException>(value != null, "CacheAdapter must be not null!");
				this._CacheAdapter = value;
			}
		}
		public string ApiKey
		{
			get
			{
				return _ApiKey;
			}
			set
			{
				Contract.Requires<ArgumentNullException>(!string.IsNullOrEmpty(value), "ApiKey must be not null!");
				this._ApiKey = value;
				// Keeps the requester's key in step with this one, so later requests and cache
				// keys use the same value.
				if (_Requester != null) {
					this._Requester.ApiKey = value;
				}
			}
		}

		public virtual bool Test()
		{
			bool returnValue = false;

			try {
				var responseString = this._Requester.GetResponse(RequestUrlHelper.TestRequestUrl());
				JsonObject jsonObject = this._JsonParser.ParseIntoSingleObject(responseString);

				// A response without a "test" field leaves the result false; only a value of
				// "SUCCESS" in any letter case gives true.
				if (jsonObject.ContainsKey("test")) {
					returnValue = string.Compare(jsonObject["test"].ToString(), "SUCCESS", true) == 0;
				}
			} catch (Exception ex) {
				// ManageException always throws, so this method either returns the parsed result
				// or throws.
				ManageException(ex);
			}

			return returnValue;
		}
		public virtual void TestAsync(object userState)
		{
			try {
				_Requester.GetResponseAsync(RequestUrlHelper.TestRequestUrl(), TestAsyncCallback, userState);
			} catch (WebException webException) {
				// Only a WebException raised synchronously is reported through TestCompleted;
				// every other exception reaches the caller.
				OnTestCompleted(new TestCompletedEventArgs() { Error = CreateErrorFromWebException(webException), Result = false, UserState = userState });
			} catch (Exception) {
				throw;
			}
		}
		private void TestAsyncCallback(string responseString, Exception ex, object stateObject)
		{
			if (ex == null) {
				JsonObject jsonObject = _JsonParser.ParseIntoSingleObject(responseString);

				TestCompletedEventArgs eventArgs = null;
				if (jsonObject.ContainsKey("test")) {
					eventArgs = new TestCompletedEventArgs() { Error = null, UserState = stateObject, Result = String.Compare(jsonObject["test"].ToString(), "SUCCESS", StringComparison.InvariantCultureIgnoreCase) == 0 };
				} else {
					eventArgs = new TestCompletedEventArgs() { Error = null, UserState = stateObject, Result = false };
				}
				OnTestCompleted(eventArgs);
			} else if (ex is WebException) {
				OnTestCompleted(new TestCompletedEventArgs() { Error = CreateErrorFromWebException((WebException)ex), Result = false, UserState = stateObject });
			} else {
				// Exceptions other than WebException are rethrown inside the requester's callback
				// rather than reported through the event.
				throw ex;
			}
		}
		public event IBaseService.TestCompletedEventHandler TestCompleted;
		protected void OnTestCompleted(TestCompletedEventArgs e)
		{
			// With no subscribers the event is simply not raised.
			TestCompleted?.Invoke(this, e);
		}


		public virtual TelrolinData GetData()
		{
			TelrolinData returnValue = null;

			try {
				// ExecuteQuery consults the cache first, so the lambda and its network call run
				// only on a cache miss.
				returnValue = ExecuteQuery<TelrolinData>("GetData", () => {
					string responseString = this._Requester.GetResponse(RequestUrlHelper.GetDataRequestUrl());
					return this._JsonParser.ParseIntoSingleObject(responseString);
				}, RequestUrlHelper.GetDataRequestUrl(), null);
			} catch (Exception ex) {
				ManageException(ex);
			}

			return returnValue;
		}
		public virtual void GetDataAsync(object userState)
		{
			try {
				// A cache hit raises GetDataCompleted immediately on the caller's thread, without
				// any request.
				TelrolinData result = GetResultFromCache<TelrolinData>("GetData", RequestUrlHelper.GetDataRequestUrl());
				if (result != null) {
					OnGetDataCompleted(new GetDataCompletedEventArgs() { Error = null, Result = true, TelrolinData = result, UserState = userState });
				} else {
					_Requester.GetResponseAsync(RequestUrlHelper.GetDataRequestUrl(), GetDataAsyncCallback, userState);
				}
			} catch (WebException webException) {
				OnGetDataCompleted(new GetDataCompletedEventArgs() { Error = CreateErrorFromWebException(webException), Result = false, TelrolinData = null, UserState = userState });
			} catch (Exception) {
				throw;
			}
		}
		private void GetDataAsyncCallback(string responseString, Exception ex, object stateObject)
		{
			if (ex == null) {
				JsonObject jsonObject = _JsonParser.ParseIntoSingleObject(responseString);

				GetDataCompletedEventArgs eventArgs = null;
				// A parse that yields null is reported as a failure with an empty code and the
				// default message, and nothing is cached.
				if (jsonObject != null) {
					TelrolinData telrolinData = Mapper.Map<JsonObject, TelrolinData>(jsonObject);
					// Storing the mapped result lets the next GetData or GetDataAsync with the
					// same key skip the request.
					SetResultInCache<TelrolinData>("GetData", RequestUrlHelper.GetDataRequestUrl(), telrolinData);
					eventArgs = new GetDataCompletedEventArgs() { Error = null, UserState = stateObject, Result = true, TelrolinData = telrolinData };
				} else {
					eventArgs = new GetDataCompletedEventArgs() { Error = new Error() { Code = "", Message = TelrolinErrorMessages.GetDefaultMessage() }, UserState = stateObject, Result = false, TelrolinData = null };
				}
				OnGetDataCompleted(eventArgs);
			} else if (ex is WebException) {
				OnGetDataCompleted(new GetDataCompletedEventArgs() { Error = CreateErrorFromWebException((WebException)ex), Result = false, UserState = stateObject, TelrolinData = null });
			} else {
				throw ex;
			}
		}
		public event IBaseService.GetDataCompletedEventHandler GetDataCompleted;
		protected void OnGetDataCompleted(GetDataCompletedEventArgs e)
		{
			GetDataCompleted?.Invoke(this, e);
		}

		protected void ManageException(Exception ex)
		{
			if (ex is WebException) {
				Exception created = CreateException((WebException)ex);
				// When the error body cannot be turned into a TelrolinException, the original
				// WebException is rethrown instead.
				throw created ?? ex;
			} else {
				throw ex;
			}
		}
		protected TelrolinException CreateException(WebException webException)
		{
			Contract.Requires<ArgumentNullException>(webException != null, "webException must be not null!");

			TelrolinException returnValue = null;

			// Any failure while reading or parsing the error body is swallowed and yields null,
			// letting ManageException fall back.
			try {
				Stream stream = webException.Response.GetResponseStream();
				using (StreamReader wr = new StreamReader(stream)) {
					string errorContent = wr.ReadToEnd();
					JsonObject jsonObject = _JsonParser.ParseIntoSingleObject(errorContent);

					if (jsonObject != null) {
						returnValue = Mapper.Map<JsonObject, TelrolinException>(jsonObject);
					}
				}
			} catch (Exception ex) {
			}

			return returnValue;
		}

		protected Error CreateErrorFromWebException(WebException webException)
		{
			Contract.Requires<ArgumentNullException>(webException != null, "webException must be not null!");

			Error returnValue = null;

			try {
				Stream stream = webException.Response.GetResponseStream();
				using (StreamReader wr = new StreamReader(stream)) {
					string errorContent = wr.ReadToEnd();
					JsonObject jsonObject = _JsonParser.ParseIntoSingleObject(errorContent);

					// If the body parses to null the method returns null, while a read or parse
					// failure yields an Error with an empty code and the WebException message.
					if (jsonObject != null) {
						returnValue = Mapper.Map<JsonObject, Error>(jsonObject);
					}
				}
			} catch (Exception ex) {
				returnValue = new Error { Code = "", Message = webException.Message };
			}

			return returnValue;
		}

		protected T GetResultFromCache<T>(string operationName, string requestUrl, string sessionId = null)
		{
			T returnValue = default(T);

			if (this.CacheAdapter != null) {
				try {
					// For example, a GetData call without a session id uses the key built from the
					// API key, "GetData", the data URL and null.
					string key = HashGenerator.GenerateKey(this.ApiKey, operationName, requestUrl, sessionId);
					returnValue = this.CacheAdapter.GetData<T>(key);
				} catch (Exception ex) {
					returnValue = default(T);
				}
			}

			return returnValue;
		}

		protected void SetResultInCache<T>(string operationName, string requestUrl, T resultValue)
		{
			// The session id is passed as null, matching keys read by GetResultFromCache without a
			// session id.
			this.SetResultInCache(operationName, requestUrl, null, resultValue);
		}
		protected void SetResultInCache<T>(string operationName, string requestUrl, string sessionId, T resultValue)
		{
			if (this.CacheAdapter != null) {
				try {
					string key = HashGenerator.GenerateKey(this.ApiKey, operationName, requestUrl, sessionId);
					// Errors while writing to the cache are ignored, so caching never changes a
					// call's outcome.
					this.CacheAdapter.SetData(key, resultValue);
				} catch (Exception ex) {
				}
			}
		}

		/// <summary>
		/// The mapping function, when supplied, replaces the AutoMapper mapping from JsonObject to
		/// Tout.
		/// </summary>
		protected Tout ExecuteQuery<Tout>(string operationName, Func<JsonObject> noCacheFunc, string requestUrl, string sessionId = null, Func<JsonObject, Tout> mappingFunc = null)
		{
			Tout returnValue = this.GetResultFromCache<Tout>(operationName, requestUrl, sessionId);
			// A null result means a miss; for a value-type Tout the result is never null, so each
			// call skips straight to the return.
			if (returnValue == null) {
				JsonObject jsonObject = noCacheFunc();
				if (mappingFunc != null) {
					returnValue = mappingFunc(jsonObject);
				} else {
					returnValue = Mapper.Map<JsonObject, Tout>(jsonObject);
				}
				// Whatever the mapping returns, including null, is written back under the same
				// key.
				this.SetResultInCache<Tout>(operationName, requestUrl, sessionId, returnValue);
			}

			return returnValue;
		}

		/// <summary>
		/// Same cache-then-fetch flow as the single-object overload, for responses that parse into
		/// a list of JSON objects.
		/// </summary>
		protected Tout ExecuteQuery<Tout>(string operationName, Func<IEnumerable<JsonObject>> noCacheFunc, string requestUrl, string sessionId = null, Func<IEnumerable<JsonObject>, Tout> mappingFunc = null)
		{
			Tout returnValue = this.GetResultFromCache<Tout>(operationName, requestUrl, sessionId);
			if (returnValue == null) {
				IEnumerable<JsonObject> jsonObjectList = noCacheFunc();
				if (mappingFunc != null) {
					returnValue = mappingFunc(jsonObjectList);
				} else {
					returnValue = Mapper.Map<IEnumerable<JsonObject>, Tout>(jsonObjectList);
				}
				this.SetResultInCache<Tout>(operationName, requestUrl, sessionId, returnValue);
			}

			return returnValue;
		}
	}
}
