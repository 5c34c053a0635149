/*
 * An immutable progress message for WebDesignerClient.OnUpdateStatus, holding a short status text,
 * a detail text and a StatusCode that defaults to OK.
 */
namespace evrilix.ListLabel23.Web.WebDesigner.Client
{
	using System;
	using System.ComponentModel;

	[Browsable(false)]
	[EditorBrowsable(EditorBrowsableState.Never)]
	public class UpdateStatusEventArgs : EventArgs
	{
		#region Private Members
		private string _statusText;
        private string _detailStatus;
        private StatusCode _statusCode;
        #endregion Private Members

        /// <summary>
        /// WebDesignerClient passes the same translated text twice, except while loading data
        /// sources, where the detail names the source, for example "[Default]".
        /// </summary>
        public UpdateStatusEventArgs(string statusText, string detailStatus, StatusCode statusCode = StatusCode.OK)
        {
            _statusText = statusText;
            _detailStatus = detailStatus;
            _statusCode = statusCode;
        }

        public string StatusText
        {
            get { return _statusText; }
        }

        public string DetailStatus
        {
            get { return _detailStatus; }
        }

        public StatusCode StatusCode
        {
            get { return _statusCode; }
        }

    }
}
