/*
 * Describes a load or runtime failure of WebDesignerClient: an ErrorCode, the HTTP response
 * involved (possibly null), and either extra information or an exception. The exception
 * constructor fixes the code to Error_SeeUserDisplayableException. The other constructors leave
 * UserDisplayableException null.
 */
namespace evrilix.ListLabel23.Web.WebDesigner.Client
{
	using System;
	using System.ComponentModel;

	[Browsable(false)]
	[EditorBrowsable(EditorBrowsableState.Never)]
	public class OnLoadFailedEventArgs : EventArgs
	{
		#region Private Members
		private ErrorCode _errorCode;
		private SelratecHttpResponse _errorResponse;
		/// <summary>
		/// Set only by the three-argument constructor. For a version mismatch, WebDesignerClient
		/// passes a Tuple of the combined handler URL and the UpdateResult.
		/// </summary>
		private object _extraInformation;
		#endregion Private Members

		/// <summary>
		/// Gets the exception describing the root cause. Might not exist
		/// </summary>
		public Exception UserDisplayableException { get; private set; }

		public ErrorCode GetErrorCode
		{
			get { return _errorCode; }
		}

		public SelratecHttpResponse ErrorResponse
		{
			get { return _errorResponse; }
		}

		public object GetExtraInformation
		{
			get { return _extraInformation; }
		}

		public OnLoadFailedEventArgs(ErrorCode errorCode, SelratecHttpResponse errorResponse)
		{
			_errorCode = errorCode;
			_errorResponse = errorResponse;
		}

		public OnLoadFailedEventArgs(ErrorCode errorCode, SelratecHttpResponse errorResponse, object extraInformation)
		{
			_errorCode = errorCode;
			_errorResponse = errorResponse;
			_extraInformation = extraInformation;
		}


		public OnLoadFailedEventArgs(Exception e, SelratecHttpResponse errorResponse = null)
		{
			_errorCode = ErrorCode.Error_SeeUserDisplayableException;
			_errorResponse = errorResponse;
			this.UserDisplayableException = e;
		}
	}
}
