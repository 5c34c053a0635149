/*
 * Keeps designer sessions alive and serves them to the designer client. The client manager holds
 * each session under its ID with the time it was last added or renewed. WebDesignerServer builds
 * the XML configuration, and every URL in it ends in that ID. WebDesignerHandlerController
 * resolves the ID through the configured client manager on each call and answers 410 Gone once the
 * session has expired. SerializableServerTable pages a data provider's rows out to the client and
 * remembers each row it sends under a guid, so later calls can address it. The small classes at
 * the end are the shapes the client reads or sends.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Http;
using System.Security.Principal;
using System.Text;
using System.Web;
using System.Web.Http;
using System.Web.Http.Controllers;
using System.Web.Http.Filters;
using System.Xml.Linq;
using evrilix.ListLabel23.DataProviders;
using evrilix.ListLabel23.Repository;
using evrilix.ListLabel23.Web.DataProviders;

namespace evrilix.ListLabel23.Web.WebDesigner.Server
{
	/// <summary>
	/// The built-in client manager: keeps the designer instances of this process by ID until they are not renewed in time.
	/// </summary>
	public class WebdesignerClientManager : IWebDesignerClientManager
	{
		/// <summary>
		/// IDs match case-insensitively. Each value pairs the instance with its last add or renewal
		/// time in UTC, which is the only thing the expiry sweep looks at.
		/// </summary>
		private readonly ConcurrentDictionary<string, Tuple<IWebDesignerInstance, DateTime>> _instances = new ConcurrentDictionary<string, Tuple<IWebDesignerInstance, DateTime>>(StringComparer.OrdinalIgnoreCase);

		/// <summary>
		/// Adding an ID that is already present overwrites the entry, and the replaced instance is
		/// not disposed.
		/// </summary>
		public void AddClientInstance(IWebDesignerInstance instance) => _instances[instance.ID] = Tuple.Create(instance, DateTime.UtcNow);

		public IWebDesignerInstance GetClientInstance(string designerInstanceID, IPrincipal userContext)
		{
			// The renewal interval is 60 seconds, so this is 180 seconds. An entry is swept once
			// it is older than 1 hour plus 180 seconds, that is 3780 seconds.
			var lifetime = TimeSpan.FromSeconds(GetRequiredLifetimeRenewalInterval() * 3);
			// Sweeping happens only here on lookup, so an expired instance stays until some later
			// lookup. ToList takes a snapshot first, so entries can be removed while the loop
			// runs. userContext is not used by this manager.
			foreach (var old in _instances.Where(i => DateTime.UtcNow - i.Value.Item2 > TimeSpan.FromHours(1) + lifetime).ToList())
			{
				// Only the caller whose TryRemove succeeds disposes the instance, so two
				// concurrent sweeps cannot dispose the same one twice.
				if (_instances.TryRemove(old.Key, out var removed)) removed.Item1.Dispose();
			}
			// A null ID returns null rather than reaching TryGetValue, which throws on a null key.
			return designerInstanceID != null && _instances.TryGetValue(designerInstanceID, out var entry) ? entry.Item1 : null;
		}

		/// <summary>
		/// The value is in seconds. It is written into the client configuration and sets the expiry
		/// window above.
		/// </summary>
		public int GetRequiredLifetimeRenewalInterval() => 60;

		public bool RenewClientInstanceLifetime(string designerInstanceID)
		{
			// Returns false for an unknown or already swept ID, and the client gets that false
			// back from RenewInstanceLifetime.
			if (designerInstanceID == null || !_instances.TryGetValue(designerInstanceID, out var entry)) return false;
			_instances[designerInstanceID] = Tuple.Create(entry.Item1, DateTime.UtcNow);
			return true;
		}
	}

	/// <summary>
	/// One designer session: its project, data source, repository, saved job state and client configuration.
	/// </summary>
	public class WebdesignerInstance : IWebDesignerInstance
	{
		/// <summary>
		/// A fresh GUID for every instance. It is the key in the manager and the last segment of
		/// every handler URL.
		/// </summary>
		public string ID { get; } = Guid.NewGuid().ToString();
		public IDataProvider Datasource { get; set; }
		public string ClientConfigData { get; set; }
		/// <summary>
		/// Dispose deletes this file, and GetJobState reads it.
		/// </summary>
		public string SavedJobStateFile { get; set; }
		public IRepository FileRepository { get; set; }
		public string ProjectFile { get; set; }
		/// <summary>
		/// UploadProject passes the decoded bytes to this action. Leaving it null makes uploads
		/// answer 403.
		/// </summary>
		public Action<byte[]> UploadCompleteAction { get; set; }

		public void Dispose()
		{
			// Only the job state file is removed. The project file and the repository are left
			// untouched.
			if (SavedJobStateFile != null && File.Exists(SavedJobStateFile)) File.Delete(SavedJobStateFile);
		}
	}

	/// <summary>
	/// Options of a designer session that go into its client configuration.
	/// </summary>
	public class WebDesignerOptions
	{
		public string TempDirectory { get; set; }
		public LlAutoMasterMode AutoMasterMode { get; set; }
		public string DataMember { get; set; }
		public bool AddVarsToFields { get; set; }
	}

	/// <summary>
	/// Builds the client configuration (the XML the designer client reads, see ConfigFileParser).
	/// </summary>
	internal static class WebDesignerServer
	{
		/// <summary>The component's translation dictionaries, as the client applies them (ListLabelProperties).</summary>
		internal static string SerializeGenericLlProperties(ListLabel ll)
		{
			// Turns each translation list into an LCID → (key → value) map. Within one LCID, a
			// duplicate key makes ToDictionary throw.
			Dictionary<int, Dictionary<string, string>> Of(IQueryableTranslationList list) => list.LCIDs.ToDictionary(lcid => lcid, lcid => list[lcid].ToDictionary(p => p.Key, p => p.Value));
			var d = ll.Dictionary;
			// The JSON has the ListLabelProperties shape, the string that CreateClientConfigXML
			// can embed as OtherLlProperties.
			return Newtonsoft.Json.JsonConvert.SerializeObject(new Client.ListLabelProperties { Dictionaries = new Client.ListLabelProperties.TranslationDictionaries
				{ Identifiers = Of(d.Identifiers), Relations = Of(d.Relations), SortOrders = Of(d.SortOrders), StaticTexts = Of(d.StaticTexts), Tables = Of(d.Tables) } });
		}

		internal static string CreateClientConfigXML(IWebDesignerInstance instance, LlProject projectType, string licensingInfo, WebDesignerOptions options, HttpContextBase context, string componentProperties)
		{
			string handler = WebDesignerConfig.WebDesignerHandlerRoutePrefix + "/WebDesignerHandler/";
			// The element names are what the client reads, so renaming one breaks the client.
			var root = new XElement("DesignerConfig",
				new XElement("GetJobStateUrl", handler + "GetJobState/" + instance.ID),
				new XElement("GetProjectUrl", handler + "GetProject/" + instance.ID),
				new XElement("UploadProjectFileUrl", handler + "UploadProject/" + instance.ID),
				new XElement("SetDesignerGUIDUrl", handler + "SetDesignerGUID/" + instance.ID),
				new XElement("RenewInstanceLifetimeUrl", handler + "RenewInstanceLifetime/" + instance.ID),
				new XElement("RenewInstanceLifetimeInterval", WebDesignerConfig.ClientManager.GetRequiredLifetimeRenewalInterval()),
				new XElement("ServerAdress", WebHelper.GetServerAdress(context, true)),
				new XElement("RealDataPreviewControllerName", WebDesignerConfig.RealDataPreviewRoutePrefix + "/" + WebDesignerConfig.RealDataPreviewControllerName),
				new XElement("HandlerUrl", WebDesignerConfig.WebDesignerHandlerRoutePrefix),
				new XElement("LlLicKey", licensingInfo ?? string.Empty),
				new XElement("DataMember", options.DataMember ?? string.Empty),
				new XElement("LL.AddVarsToFields", options.AddVarsToFields),
				new XElement("OtherLlProperties", componentProperties),
				new XElement("ServerLlWebVersion", typeof(WebDesignerServer).Assembly.GetName().Version),
				new XElement("DesignerInstanceID", instance.ID),
				new XElement("ProjectType", (int)projectType),
				new XElement("AutoMasterMode", (int)options.AutoMasterMode));
			// {0} takes the action name, and the four braces become the literal {{repoItemID}} for
			// the client to fill in. Example: "GetItems" gives
			// prefix/WebDesignerRepository/GetItems/<ID>?repoItemID={{repoItemID}}.
			string repository = WebDesignerConfig.WebDesignerHandlerRoutePrefix + "/WebDesignerRepository/{0}/" + instance.ID + "?repoItemID={{{{repoItemID}}}}";
			// The repository elements appear only when the session has a repository. Split('?')[0]
			// strips the item query from the GetItems and StoreItemContent URLs, and the other
			// four keep it.
			if (instance.FileRepository != null)
				root.Add(new XElement("UseFileRepository", true), new XElement("Repository_InitialProjectID", instance.ProjectFile),
					new XElement("Repository_GetItemsUrl", string.Format(repository, "GetItems").Split('?')[0]),
					new XElement("Repository_DeleteItemUrl", string.Format(repository, "DeleteItem")),
					new XElement("Repository_LoadItemContentUrl", string.Format(repository, "LoadItemContent")),
					new XElement("Repository_StoreItemContentUrl", string.Format(repository, "StoreItemContent").Split('?')[0]),
					new XElement("Repository_GetItemMetadataUrl", string.Format(repository, "GetItemMetadata")),
					new XElement("Repository_SetLockStateUrl", string.Format(repository, "SetLockState")));
			// Produces indented XML with no declaration.
			return root.ToString();
		}
	}

	/// <summary>
	/// Serves a designer session to the designer client: configuration, project, job state, upload and lifetime renewal.
	/// </summary>
	[AuthorizeIfRequired]
	public class WebDesignerHandlerController : ApiController
	{
		/// <summary>
		/// Uses the custom protocol, the request's host and port, and the application path.
		/// Trimming the trailing slash and adding one back keeps a single slash: "/" gives "/" and
		/// "/app/" gives "/app/". The language goes in as its numeric value.
		/// </summary>
		internal static string BuildLaunchDesignerUrl(HttpContextBase context, string instanceId, LlLanguage language) =>
			WebDesignerConfig.WEBDESIGNER_CUSTOM_PROTOCOL + context.Request.Url.Authority + context.Request.ApplicationPath.TrimEnd('/') + "/"
			+ WebDesignerConfig.WebDesignerHandlerRoutePrefix + "/WebDesignerHandler/GetConfigFile/" + instanceId + "?language=" + (int)language;

		/// <summary>
		/// Every action that goes through this answers 410 Gone when the ID is unknown or has been
		/// swept.
		/// </summary>
		private IWebDesignerInstance Instance(string id) =>
			WebDesignerConfig.ClientManager.GetClientInstance(id, User) ?? throw new HttpResponseException(HttpStatusCode.Gone);

		/// <summary>
		/// No content type is set, so the body goes out as plain bytes.
		/// </summary>
		private static HttpResponseMessage Bytes(byte[] data) => new HttpResponseMessage(HttpStatusCode.OK) { Content = new ByteArrayContent(data) };

		/// <summary>
		/// The stored configuration string is returned as UTF-8 text/xml.
		/// </summary>
		[HttpGet]
		public HttpResponseMessage GetConfigFile(string id) =>
			new HttpResponseMessage(HttpStatusCode.OK) { Content = new StringContent(Instance(id).ClientConfigData, Encoding.UTF8, "text/xml") };

		[HttpGet]
		public HttpResponseMessage GetProject(string id)
		{
			var instance = Instance(id);
			// With a repository, ProjectFile is treated as a repository item ID. Without one, it
			// is treated as a file path.
			if (instance.FileRepository != null)
			{
				using (var buffer = new MemoryStream())
				{
					// The token is never cancelled, so the load always runs to completion.
					instance.FileRepository.LoadItem(instance.ProjectFile, buffer, new System.Threading.CancellationToken());
					return Bytes(buffer.ToArray());
				}
			}
			// A missing project file gives an empty body, not an error.
			return Bytes(File.Exists(instance.ProjectFile) ? File.ReadAllBytes(instance.ProjectFile) : new byte[0]);
		}

		/// <summary>
		/// File.ReadAllBytes throws if the job state file is missing or its path is null.
		/// </summary>
		[HttpGet]
		public HttpResponseMessage GetJobState(string id) => Bytes(File.ReadAllBytes(Instance(id).SavedJobStateFile));

		[HttpPost]
		public HttpResponseMessage UploadProject(string id, [FromBody] string base64File)
		{
			var instance = Instance(id);
			if (instance.UploadCompleteAction == null) return new HttpResponseMessage(HttpStatusCode.Forbidden);
			// A body that is not valid base64 throws FormatException before the action runs.
			instance.UploadCompleteAction(Convert.FromBase64String(base64File));
			return new HttpResponseMessage(HttpStatusCode.OK);
		}

		/// <summary>
		/// Skips Instance(), so an expired ID yields false instead of 410.
		/// </summary>
		[HttpGet]
		public bool RenewInstanceLifetime(string id) => WebDesignerConfig.ClientManager.RenewClientInstanceLifetime(id);

		/// <summary>
		/// Instance() throws for an unknown ID, so this returns true whenever it returns at all.
		/// </summary>
		[HttpGet]
		public bool SetDesignerGUID(string id) => Instance(id) != null;
	}

	/// <summary>
	/// Writes the launcher of a designer session: a link with the launch URL and the texts of the engine.
	/// </summary>
	internal class SimpleWebDesignerRenderer
	{
		/// <summary>
		/// Only url is attribute-encoded. instanceId is inserted as given, and the texts come
		/// already HTML-formatted from GetAsHtml.
		/// </summary>
		internal string RenderLauncherControl(string url, string instanceId, TranslationHandler translation, HttpContextBase context) =>
			"<div class=\"ll-webdesigner\" data-instance=\"" + instanceId + "\"><h3>" + translation.GetAsHtml(LlWebResources.IDS_WEBDESIGNER_WEB_DESIGNER_TITLE)
			+ "</h3><a class=\"ll-webdesigner-start\" href=\"" + HttpUtility.HtmlAttributeEncode(url) + "\">"
			+ translation.GetAsHtml(LlWebResources.IDS_WEBDESIGNER_WEB_DESIGNER_IS_STARTING) + "</a><p>"
			+ translation.GetAsHtml(LlWebResources.IDS_WEBDESIGNER_WEB_DOWNLOAD_AND_INSTALL_DESCRIPTION) + "</p></div>";
	}

	/// <summary>
	/// Checks that the repository holds the project the designer is to open.
	/// </summary>
	internal class RepositoryValidator
	{
		private readonly IRepository _repository;
		public RepositoryValidator(IRepository repository) { _repository = repository; }
		public string ItemToOpenInDesigner { get; set; }

		public void ValidateRepository()
		{
			// The format check runs first, so a malformed ID gets its own message before the
			// repository is asked.
			if (!RepositoryItem.IsValidItemId(ItemToOpenInDesigner))
				throw new ListLabelException("The project to open must be a repository ID (repository://{...}): " + ItemToOpenInDesigner);
			if (!_repository.ContainsItem(ItemToOpenInDesigner))
				throw new ListLabelException("The repository does not contain the project " + ItemToOpenInDesigner);
		}
	}

	/// <summary>
	/// Lets a request pass as WebDesignerConfig.AuthenticationMode requires.
	/// </summary>
	internal class AuthorizeIfRequiredAttribute : AuthorizeAttribute
	{
		protected override bool IsAuthorized(HttpActionContext actionContext)
		{
			// The mode is read on every request, so a change in WebDesignerConfig applies to the
			// next call.
			switch (WebDesignerConfig.AuthenticationMode)
			{
				case WebDesignerAuthenticationModes.None:
					return true;
				case WebDesignerAuthenticationModes.CustomCookie:
					// Passes when a cookie with the configured name is present. Its value is not
					// examined, and with no current HttpContext the request is refused.
					return HttpContext.Current?.Request.Cookies[WebDesignerConfig.AuthenticationCustomCookieName] != null;
				default:
					// Any other mode uses the standard Web API authorization check.
					return base.IsAuthorized(actionContext);
			}
		}
	}

	/// <summary>
	/// Writes each call of an action to the web designer log.
	/// </summary>
	internal class TraceInWebDesignerLogAttribute : ActionFilterAttribute
	{
		/// <summary>
		/// Each argument is formatted through string concatenation, so a null value shows as an
		/// empty string after its name.
		/// </summary>
		public override void OnActionExecuting(HttpActionContext actionContext) =>
			WebDesignerConfig.Logger.Debug(LogCategory.Webdesigner, "WebDesigner: {0}({1})", actionContext.ActionDescriptor.ActionName,
				string.Join(", ", actionContext.ActionArguments.Select(a => a.Key + ": " + a.Value)));
	}

	/// <summary>
	/// Server side of a designer table: wraps the data provider's table, pages its rows out to the client and keeps
	/// the rows sent so later calls can address them by their guid.
	/// </summary>
	public class SerializableServerTable : SerializableBaseTable, ICanHandleUsedIdentifiers, ISupportTableOptions, ISupportNativeAggregateFunctions
	{
		/// <summary>
		/// Sent rows stay here for the table's lifetime, so GetRowById can resolve any row handed
		/// out earlier, across iterations.
		/// </summary>
		private readonly Dictionary<string, ITableRow> _sentRows = new Dictionary<string, ITableRow>();
		/// <summary>
		/// Names the enumeration that _enumerator belongs to, and GetNextRows compares it to decide
		/// whether to continue.
		/// </summary>
		private string _iteratorGuid;

		public SerializableServerTable(ITable table) : base(table)
		{
			TableGuid = Guid.NewGuid().ToString();
			// Recorded once at construction from the wrapped table.
			SupportsTableOptions = table is ISupportTableOptions;
		}

		[Newtonsoft.Json.JsonIgnore]
		public ITable WrappedTable => _table;

		[Newtonsoft.Json.JsonProperty(PropertyName = "SD")]
		public override ReadOnlyCollection<string> SortDescriptions => _table.SortDescriptions;

		/// <summary>
		/// The schema row is wrapped lazily on first access and reused after that.
		/// </summary>
		public override ITableRow SchemaRow => _schemaRow ?? (_schemaRow = new SerializableServerTableRow(_table.SchemaRow) { ParentTableGuid = TableGuid });

		public override void ApplySort(string sortDescription) => _table.ApplySort(sortDescription);

		public override void ApplyFilter(string filter) => _table.ApplyFilter(filter);

		/// <summary>
		/// Tables without IAdvancedFiltering ignore the call silently. The option and aggregate
		/// members below likewise fall back to false or null.
		/// </summary>
		public override void ApplyAdvancedFilter(string filter, object[] parameters) => (_table as IAdvancedFiltering)?.ApplyAdvancedFilter(filter, parameters);

		public override object TranslateFilterSyntax(LlExpressionPart part, ref object name, int argumentCount, object[] arguments) =>
			_table is IAdvancedFiltering f ? f.TranslateFilterSyntax(part, ref name, argumentCount, arguments) : null;

		public void SetUsedIdentifiers(ReadOnlyCollection<string> identifiers) => (_table as ICanHandleUsedIdentifiers)?.SetUsedIdentifiers(identifiers);

		public bool SetOption(TableOption option, object value) => _table is ISupportTableOptions t && t.SetOption(option, value);

		public bool GetOption(TableOption option, ref object value) => _table is ISupportTableOptions t && t.GetOption(option, ref value);

		public bool SupportsNativeAggregateFunction(NativeAggregateFunction function) => _table is ISupportNativeAggregateFunctions t && t.SupportsNativeAggregateFunction(function);

		public object ExecuteNativeAggregateFunction(ExecuteNativeAggregateFunctionArguments args) => (_table as ISupportNativeAggregateFunctions)?.ExecuteNativeAggregateFunction(args);

		public bool CheckNativeAggregateFunctionSyntax(CheckNativeAggregateFunctionSyntaxArguments args) => _table is ISupportNativeAggregateFunctions t && t.CheckNativeAggregateFunctionSyntax(args);

		/// <summary>
		/// The next rows of the enumeration named by iteratorGuid (a new guid starts over), at most count of them.
		/// </summary>
		public GetRowsResponse GetNextRows(string iteratorGuid, int count)
		{
			// A missing enumerator or a different guid starts again from the first row. Repeating
			// the same guid continues where the last call stopped.
			if (_enumerator == null || iteratorGuid != _iteratorGuid)
			{
				DisposeEnumerator();
				_enumerator = _table.Rows.GetEnumerator();
				_iteratorGuid = iteratorGuid;
			}
			var response = new GetRowsResponse { Rows = new List<SerializableServerTableRow>() };
			// Example with count 50 and 120 rows: the calls return 50, 50 and 20. With exactly 100
			// rows, the second call still reports more, and a third returns 0 rows.
			while (response.Rows.Count < count && _enumerator.MoveNext())
			{
				// Each sent row gets a new guid, even if the same data row was sent in an earlier
				// iteration.
				var row = new SerializableServerTableRow(_enumerator.Current) { rowGuid = Guid.NewGuid().ToString(), ParentTableGuid = TableGuid };
				_sentRows[row.rowGuid] = _enumerator.Current;
				response.Rows.Add(row);
			}
			// A full page can only say that more rows might follow. A count of 0 returns no rows
			// yet reports true and keeps the enumerator.
			response.MightHaveMoreRows = response.Rows.Count == count;
			// A short page means the enumeration is exhausted, so its enumerator is released at
			// once.
			if (!response.MightHaveMoreRows) DisposeEnumerator();
			return response;
		}

		/// <summary>
		/// Returns null for a null or unknown guid.
		/// </summary>
		public ITableRow GetRowById(string id) => id != null && _sentRows.TryGetValue(id, out var row) ? row : null;
	}

	/// <summary>
	/// Server side of a row sent to the designer; parent and child lookups go to the wrapped row.
	/// </summary>
	public class SerializableServerTableRow : SerializableBaseRow
	{
		private readonly ITableRow _row;
		public SerializableServerTableRow(ITableRow tableRow) : base(tableRow) { _row = tableRow; }
		public override ITable GetChildTable(ITableRelation relation) => _row.GetChildTable(relation);
		public override ITableRow GetParentRow(ITableRelation relation) => _row.GetParentRow(relation);
	}

	/// <summary>Rows of one GetNextRowsForTable call, as the client reads them.</summary>
	public class GetRowsResponse
	{
		public List<SerializableServerTableRow> Rows { get; set; }
		public bool MightHaveMoreRows { get; set; }
	}

	/// <summary>Answer of GetSchemaRowAndSortDescription, as the client reads it.</summary>
	public class GetSchemaRowAndSortDescriptionResult
	{
		public SerializableServerTableRow SchemaRow { get; set; }
		public List<string> SortDescription { get; set; }
	}
}

namespace evrilix.ListLabel23.Web.DataProviders
{
	/// <summary>Arguments of SetTableOption and QueryTableOption.</summary>
	public class SetTableOptionParameters
	{
		public TableOption Option { get; set; }
		public object Value { get; set; }
	}

	/// <summary>Answer of QueryTableOption.</summary>
	public class GetTableOptionResult
	{
		public bool ReturnValue { get; set; }
		public object ResultObject { get; set; }
	}

	/// <summary>Result of a native aggregate function with its type, so the client gets the value back as it was.</summary>
	public class NativeAggregateFunctionResult
	{
		public NativeAggregateFunctionResult() { }
		/// <summary>
		/// Records the runtime type's full name so GetValue can restore it after a JSON round trip.
		/// </summary>
		public NativeAggregateFunctionResult(object value) { Value = value; TypeName = value?.GetType().FullName; }
		public object Value { get; set; }
		public string TypeName { get; set; }
		/// <summary>
		/// Converts a deserialized value back to the recorded type with the invariant culture. For
		/// example, an Int32 5 that Json.NET reads back as Int64 becomes Int32 again.
		/// </summary>
		public object GetValue() => Value == null || TypeName == null ? Value : Convert.ChangeType(Value, Type.GetType(TypeName), System.Globalization.CultureInfo.InvariantCulture);
	}
}
