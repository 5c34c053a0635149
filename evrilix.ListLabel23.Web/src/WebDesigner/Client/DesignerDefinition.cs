/*
 * Error and status codes for the web designer client, plus the delegate type for upload-completion
 * events.
 */
using System.ComponentModel;

namespace evrilix.ListLabel23.Web.WebDesigner.Client
{
	#region interfaces, enums
	[Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
	public enum ErrorCode
	{
		Error_LoadDataSources,
		Error_LoadProjectFile,
		Error_SetDesignerGuid,
		Error_WrongWebDesignerServerVersion,
		Error_ConnectionTest,
		Error_ParsingConfigurationFile,
		Error_LoadConfigurationFileFromServer,
		Error_DesignerForSessionAlreadyStarted,
		/// <summary>
		/// Values are implicit and count from 0 in declaration order, so Error_NoError is 8 and
		/// inserting a member above it shifts the numbers.
		/// </summary>
		Error_NoError,
		Error_ProjectUploadFailed,
		Error_Unauthorized,
		Error_SeeUserDisplayableException
	}

	[Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
	public enum StatusCode
	{
		OK,
		WARNING,
		ERROR
	}
	#endregion

}

namespace evrilix.ListLabel23.Web
{
	#region custom event handler delegates and arguemtns
	public delegate void UploadCompleteHandler(object sender, WebDesigner.Server.UploadCompleteEventArgs e);
	#endregion
}
