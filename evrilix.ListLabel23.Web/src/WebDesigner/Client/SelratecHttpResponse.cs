namespace evrilix.ListLabel23.Web.WebDesigner.Client
{
    using System;
    using System.ComponentModel;
    using System.Net;

    using Newtonsoft.Json;

    /// <summary>
    /// Wraps the status code and body of one HTTP call; only 200 OK counts as success.
    /// </summary>
    [Browsable(false)]
	[EditorBrowsable(EditorBrowsableState.Never)]
	public class SelratecHttpResponse
	{
		private HttpStatusCode _statusCode;
		private object _resultObj;

		/// <summary>
		/// gets or sets the Result of a http call, it could be a byte array, string or null depending on the content
		/// </summary>
		public object Result
		{
			get
			{
				return _resultObj;
			}

			set
			{
				_resultObj = value;
			}
		}

		public HttpStatusCode StatusCode
		{
			get
			{
				return _statusCode;
			}

			set
			{
				_statusCode = value;
			}
		}

		/// <summary>
		/// Returns whether the operation was successful on the server
		/// </summary>
		public bool Success
		{
			get
			{
				return _statusCode == HttpStatusCode.OK;
			}
		}

        /// <summary>
        /// http response. 
        /// </summary>
        /// <param name="response">WebResponse</param>
        /// <param name="responseFromServer">must be byte[] or string as it is converted depending on the http response type.</param>
        public SelratecHttpResponse(WebResponse response, object responseFromServer)
		{
			// Assumes an HttpWebResponse; any other WebResponse makes this cast null and throws.
			this._statusCode = (response as HttpWebResponse).StatusCode;
			this._resultObj = responseFromServer;
		}

		/// <summary>
		/// with error no response, but just error code
		/// </summary>
		/// <param name="errorCode"></param>
		public SelratecHttpResponse(HttpStatusCode errorCode)
		{
            // Result stays null for error responses.
            this._statusCode = errorCode;
		}

        /// <summary>
        /// Parses the received json object to the given type
        /// </summary>
        /// <typeparam name="T">the type to parse to</typeparam>
        /// <returns></returns>
        public T ReadFromJson<T> ()
        {
            // Returns the stored object directly when it already has the requested type, skipping
            // JSON.
            if (_resultObj is T)
            {
                return (T)_resultObj;
            }

            try
            {
				// Only InvalidCastException is caught; invalid JSON or a null result still throws.
				return JsonConvert.DeserializeObject<T>(_resultObj.ToString());
            }
            catch (InvalidCastException)
            {
                return default(T);
            }
        }

	    /// <summary>
	    /// Parses the received object to the given type
	    /// </summary>
	    /// <typeparam name="T">the type to parse to</typeparam>
	    /// <returns></returns>
	    public T ReadAs<T>()
	    {
	        if (_resultObj is T)
	        {
	            return (T) _resultObj;
	        }

	        try
	        {
	            // Convert.ChangeType covers primitive conversions such as string to int; other
	            // failures besides casts still throw.
	            return (T) Convert.ChangeType (_resultObj, typeof (T));
	        }
	        catch (InvalidCastException)
	        {
	            return default(T);
	        }
	    }
    }
}
