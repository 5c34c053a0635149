using System.Text;

namespace evrilix.ListLabel23.Web
{
	enum LlWebResources : int
	{
		/// <summary>
		/// Values are string resource ids for LoadString, so they must match the resource table of
		/// the engine.
		/// </summary>
		IDS_WEBDESIGNER_WEB_DOWNLOAD_AND_INSTALL_DESCRIPTION	= 33452,
		IDS_WEBDESIGNER_WEB_DESIGNER_START_FAILED				= 33451,

		IDS_RP_EMPTY					= 16118,
		IDS_WEBDESIGNER_WEB_SESSION_INVALID					= 33449,
		IDS_WEBDESIGNER_WEB_ASK_IF_DESIGNER_SHOULD_BE_CLOSED = 33448,
		IDS_WEBDESIGNER_WEB_CONNECTION_TEST					= 33447,
		IDS_WEBDESIGNER_WEB_LOADING_DATASOURCE_DETAIL		= 33446,
		IDS_WEBDESIGNER_WEB_LOADING_DATASOURCES				= 33445,
		IDS_WEBDESIGNER_WEB_LOADING_PROJECT_FILE				= 33444,
		IDS_WEBDESIGNER_WEB_LOAD_CONFIGURATION_FILE			= 33443,
		IDS_WEBDESIGNER_WEB_NO_ONUPDATESTATUS_EVENT_HANDELED= 33442,
		IDS_WEBDESIGNER_WEB_ERROR_OCCURED					= 33441,
		IDS_WEBDESIGNER_WEB_RETRY_MESSAGEBOX					= 33439,
		IDS_WEBDESIGNER_WEB_DOWNLOAD_WEB_DESIGNER				= 33438,
		IDS_WEBDESIGNER_WEB_OK_CLOSE							= 33437,
		IDS_WEBDESIGNER_WEB_NOT_SUPPORTED_DESCRIPTION		= 33436,
		IDS_WEBDESIGNER_WEB_NOT_SUPPORTED					= 33435,
		IDS_WEBDESIGNER_WEB_DESIGNER_TITLE					= 33434,
		IDS_WEBDESIGNER_WEB_DESIGNER_WAS_STARTED				= 33433,
		IDS_WEBDESIGNER_WEB_PLEASE_BE_PATIENT				= 33432,
		IDS_WEBDESIGNER_WEB_DESIGNER_IS_STARTING				= 33430
	}

	internal static class NativeMethods
	{
		/// <summary>
		/// Managed LoadString: copies the text of the id from the engine's string table into the buffer (at most
		/// nBufferMax - 1 characters) and returns its length, 0 when the id is unknown.
		/// </summary>
		internal static int LoadString(System.IntPtr hInstance, uint uID, StringBuilder lpBuffer, int nBufferMax)
		{
			string text = ReportEngine.EngineStrings.Get(hInstance, uID);
			if (text == null || nBufferMax < 1) return 0;
			lpBuffer.Clear().Append(text, 0, System.Math.Min(text.Length, nBufferMax - 1));
			return lpBuffer.Length;
		}
	}

}
