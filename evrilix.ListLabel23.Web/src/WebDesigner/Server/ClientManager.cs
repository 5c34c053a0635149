using evrilix.ListLabel23.Web.WebDesigner.Client;
using System;
using System.Security.Principal;
using System.ComponentModel;
namespace evrilix.ListLabel23.Web.WebDesigner.Server
{
	#region external interfaces

	/// <summary>
	/// This interface defines all opportunities to assign selected properties of the WebDesigner.
	/// </summary>
	public interface IClientJobOptions
	{
		/// <summary>
		/// Set LlOption value.
		/// </summary>
		/// <param name="option">Option that should be set. See SDK docs (LlOption-enumeration) for more information</param>
		/// <param name="value">New value to set the option to</param>
		void SetCoreOption(LlOption option, int value);

		/// <summary>
		/// Set LlOption value.
		/// </summary>
		/// <param name="option">Option that should be set. See SDK docs (LlOptionString-enumeration) for more information</param>
		/// <param name="value">New value to set the option to</param>
		void SetCoreOptionString(LlOptionString option, string value);
	}
	#endregion
	/// <summary>
	/// One designer session as tracked on the server. Disposing it ends the session's resources.
	/// </summary>
	[Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
	public interface IWebDesignerInstance : IDisposable
	{
		string ID { get; }
		evrilix.ListLabel23.DataProviders.IDataProvider Datasource { get; }
		string ClientConfigData { get; set; }
		string SavedJobStateFile { get; set; }
		Repository.IRepository FileRepository { get; }
		string ProjectFile { get; }
		/// <summary>
		/// Called with the raw bytes of a project uploaded from the designer.
		/// </summary>
		Action<byte[]> UploadCompleteAction { get; }
	}


	[Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
	public interface IWebDesignerClientManager
	{
		void AddClientInstance(IWebDesignerInstance instance);
		/// <summary>
		/// The user context is passed along so the manager can check who is asking for the
		/// instance.
		/// </summary>
		IWebDesignerInstance GetClientInstance(string designerInstanceID, IPrincipal userContext);
		/// <summary>
		/// The interval at which clients must call RenewClientInstanceLifetime to keep an instance
		/// alive.
		/// </summary>
		int GetRequiredLifetimeRenewalInterval();
		/// <summary>
		/// Returns false when the instance cannot be renewed, for example when the id is unknown.
		/// </summary>
		bool RenewClientInstanceLifetime(string designerInstanceID);
	}

}
