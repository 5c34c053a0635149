/*
 * Runs one session of the desktop report designer against a server. Design builds the HTTP client
 * from the launch info, downloads and parses the configuration, registers the instance id and
 * checks client/server versions. It then applies translation dictionaries, downloads the project
 * or sets up a remote repository, loads the job state, configures the designer and opens it. Each
 * failing step raises OnLoadFailed and returns, and progress is reported through OnUpdateStatus.
 * While the designer runs, a timer may renew the server-side instance, and saves upload the
 * project unless a repository handles them. CleanUp, called from Design's finally block and from
 * Dispose, releases the timer, the cached job state and the data provider.
 */
#define TRACE

using evrilix.ListLabel23.Web.DataProviders;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Threading;
using System.Web;

namespace evrilix.ListLabel23.Web.WebDesigner.Client
{
    using evrilix.ListLabel23.DataProviders;
    using evrilix.ListLabel23.Repository;
    using Newtonsoft.Json;

    [Browsable(false)]
	[EditorBrowsable(EditorBrowsableState.Never)]
	public class WebDesignerClient : IDisposable
	{
		#region Public Enums
		/// <summary>
		/// Result of CompareWebDesignerServerVersion; any value other than Compatible aborts Design
		/// with Error_WrongWebDesignerServerVersion.
		/// </summary>
		public enum UpdateResult
		{
			Compatible = 0,
			UpdateRequiredAndAvailable,
			UpdateRequiredNotAvailable
		}
		#endregion Public Enums

		/// <summary>
		/// Written only by LoadConfigurationFile, LoadProjectFileFromServer and LoadDatasource when
		/// their download fails, then handed to OnLoadFailed. It can be null if a later step fails
		/// without any failed download.
		/// </summary>
		private SelratecHttpResponse _lastErrorResponse;
		private WebDesignerLaunchInfo _launchInfo;
		private ListLabel _ListLabel;
		private TranslationHandler _translation;
		/// <summary>
		/// Exists only when the configuration names a renew URL.
		/// </summary>
		private Timer _renewInstanceLifetimeTimer;
		/// <summary>
		/// Holds the downloaded job-state bytes from LoadDatasource until
		/// ListLabel_DefineDatastructure restores them; CleanUp disposes it.
		/// </summary>
		private MemoryStream _cachedLlJobState;
		/// <summary>
		/// Created by LoadDatasource and disposed in CleanUp only if it implements IDisposable.
		/// </summary>
		private IDataProvider _dataProvider;

		/// <summary>
		/// Occurs if the designer status changes
		/// </summary>
		public event EventHandler<UpdateStatusEventArgs> OnUpdateStatus;

		/// <summary>
		/// Occurs if the load of the list&amp;label designer fails
		/// </summary>
		public event EventHandler<OnLoadFailedEventArgs> OnLoadFailed;

		/// <summary>
		/// Occurs if the designer was loaded successfully
		/// </summary>
		public event EventHandler<OnDesignerLoadedEventArgs> OnDesignerLoaded;

        /// <summary>
        /// Occurs if an error happens while the designer is running,
        /// e.g. if the server no longer knows this designer instance or a project upload failed.
        /// </summary>
        public event EventHandler<OnLoadFailedEventArgs> OnDesignerError;

        /// <summary>
        /// In file mode this is the temp file holding the downloaded project; in repository mode it
        /// is the initial project id. Design passes it to the designer, and the save handler reads
        /// the file back from it.
        /// </summary>
        private string ProjectFilePath { get; set; }

        private SelratecHttpClient HttpClient { get; set; }

        private ConfigFileParser ConfigFile { get; set; }

        /// <summary>
        /// Only stores the launch info; all network and designer work happens in Design.
        /// </summary>
        public WebDesignerClient (WebDesignerLaunchInfo launchInfo)
        {
            _launchInfo = launchInfo;
        }

        /// <summary>
        /// Each launch cookie is scoped to the host of GetConfigFileUrl, so requests to that host
        /// send them. When cookies are given, GetConfigFileUrl must be absolute, or the Uri
        /// constructor throws.
        /// </summary>
        public static SelratecHttpClient InitializeHttpClient (WebDesignerLaunchInfo launchInfo)
        {
            var httpClient = new SelratecHttpClient();
            httpClient.AuthenticationMode = launchInfo.AuthMode;
            if (launchInfo.CookiesToSet != null)
            {
                var uriToCheck = new Uri(launchInfo.GetConfigFileUrl);
                foreach (var cookie in launchInfo.CookiesToSet)
                {
                    httpClient.AddCookie(new Cookie(cookie.CookieName, cookie.CookieValue, cookie.CookiePath, uriToCheck.Host));
                }
            }

            return httpClient;
        }

        /// <summary>
        /// OnUpdateStatus and OnLoadFailed are invoked without null checks, so handlers must be
        /// attached before calling. Every early return still runs CleanUp through finally, and
        /// exceptions are logged and rethrown.
        /// </summary>
        public void Design(IntPtr windowHandle)
        {
            try
            {
                HttpClient = InitializeHttpClient(_launchInfo);

                // The using block disposes this instance when Design leaves, but the field keeps
                // pointing at it afterwards.
                _ListLabel = new ListLabel((LlLanguage)_launchInfo.Language);
                using (_ListLabel)
                {
                    _translation = new TranslationHandler(_ListLabel);
                    OnUpdateStatus(this, new UpdateStatusEventArgs(_translation.GetRaw (LlWebResources.IDS_WEBDESIGNER_WEB_LOAD_CONFIGURATION_FILE), _translation.GetRaw(LlWebResources.IDS_WEBDESIGNER_WEB_LOAD_CONFIGURATION_FILE)));

                    if (!this.LoadConfigurationFile())
                    {
                        // A 410 Gone on the configuration download is reported as a designer
                        // already started for this session; any other failure is reported as a
                        // configuration load error.
                        if (_lastErrorResponse.StatusCode == HttpStatusCode.Gone)
                        { 
                            this.OnLoadFailed(this, new OnLoadFailedEventArgs(ErrorCode.Error_DesignerForSessionAlreadyStarted, _lastErrorResponse));
                        }
                        else
                        {
                            this.OnLoadFailed(this, new OnLoadFailedEventArgs(ErrorCode.Error_LoadConfigurationFileFromServer, _lastErrorResponse));
                        }
                        return;
                    }

                    // LoadConfigurationFile returns true even when parsing failed, so validity is
                    // checked separately here.
                    if (!ConfigFile.IsValid)
                    {
                        this.OnLoadFailed(this, new OnLoadFailedEventArgs(ErrorCode.Error_ParsingConfigurationFile, _lastErrorResponse));
                        return;
                    }
                     
                    // The instance id must be set before the requests below.
                    // DisableHttpCompression is set through the type name, so it applies to every
                    // SelratecHttpClient.
                    HttpClient.DesignerInstanceID = ConfigFile.DesignerInstanceID.ToString();
                    SelratecHttpClient.DisableHttpCompression = ConfigFile.DisableHttpCompression;
                    if (!string.IsNullOrEmpty(ConfigFile.RenewInstanceLifetimeUrl))
                    {
                        // The timer fires first after one interval and then every interval, for
                        // example every 60 seconds for a configured 60.
                        var interval = TimeSpan.FromSeconds(ConfigFile.RenewInstanceLifetimeIntervalSecs);
                        this._renewInstanceLifetimeTimer = new Timer(this.RenewClientLifetime, null, interval, interval);
                    }

                    // String concatenation with a null SetDesignerGUIDUrl gives just ServerAdress,
                    // so the request goes to the bare server address.
                    var declareKnownDesignerManually = HttpClient.Get(ConfigFile.ServerAdress + ConfigFile.SetDesignerGUIDUrl);
                    if (!declareKnownDesignerManually.Success)
                    {
                        this.OnLoadFailed(this, new OnLoadFailedEventArgs(ErrorCode.Error_SetDesignerGuid, _lastErrorResponse));
                        return;
                    }

                    var updateResult = CompareWebDesignerServerVersion ();
                    if (updateResult != UpdateResult.Compatible)
                    {
                        this.OnLoadFailed(this, new OnLoadFailedEventArgs(ErrorCode.Error_WrongWebDesignerServerVersion, null, new Tuple<string, UpdateResult>(UriCombine.Combine (ConfigFile.ServerAdress, ConfigFile.HandlerUrl), updateResult)));
                        return;
                    }

                    // When the JSON yields null, for example the literal null, the dictionaries
                    // are skipped.
                    var properties = JsonConvert.DeserializeObject<ListLabelProperties>(ConfigFile.OtherLlProperties);
                    if (properties != null)
                    {
                        this.ApplyTranslationDictionary(properties.Dictionaries.Identifiers, _ListLabel.Dictionary.Identifiers);
                        this.ApplyTranslationDictionary(properties.Dictionaries.Relations, _ListLabel.Dictionary.Relations);
                        this.ApplyTranslationDictionary(properties.Dictionaries.SortOrders, _ListLabel.Dictionary.SortOrders);
                        this.ApplyTranslationDictionary(properties.Dictionaries.StaticTexts, _ListLabel.Dictionary.StaticTexts);
                        this.ApplyTranslationDictionary(properties.Dictionaries.Tables, _ListLabel.Dictionary.Tables);
                    }

                    IRepository repository = null;
                    if (ConfigFile.UseFileRepository)
                    {
                        // Activate repository instead of project file
                        this.ProjectFilePath = ConfigFile.FileRepositoryInitialProject;
                        // No project is downloaded in this mode, and ProjectFilePath carries an id
                        // rather than a disk path.
                        repository = new WebDesignerRemoteRepository(this.HttpClient, this.ConfigFile.FileRepositoryOptions);
                    }
                    else
                    {
                        // Download project file from server
                        this.OnUpdateStatus(this, new UpdateStatusEventArgs(_translation.GetRaw(LlWebResources.IDS_WEBDESIGNER_WEB_LOADING_PROJECT_FILE), _translation.GetRaw(LlWebResources.IDS_WEBDESIGNER_WEB_LOADING_PROJECT_FILE)));
                        if (!this.LoadProjectFileFromServer())
                        {
                            this.OnLoadFailed(this, new OnLoadFailedEventArgs(ErrorCode.Error_LoadProjectFile, _lastErrorResponse));
                            return;
                        }
                    }
                    _ListLabel.FileRepository = repository; // null if no repository; default behavior

                    this.OnUpdateStatus(this, new UpdateStatusEventArgs(_translation.GetRaw(LlWebResources.IDS_WEBDESIGNER_WEB_LOADING_DATASOURCES), _translation.GetRaw(LlWebResources.IDS_WEBDESIGNER_WEB_LOADING_DATASOURCES)));
                    // Must succeed before ConfigureListLabel, because it sets the data source and
                    // attaches the DefineDatastructure handler.
                    if (!this.LoadDatasource(_ListLabel))
                    {
                        this.OnLoadFailed(this, new OnLoadFailedEventArgs(ErrorCode.Error_LoadDataSources, _lastErrorResponse));
                        return;
                    }

                    // File references are allowed only in repository mode. Without a repository,
                    // ConfigureListLabel blocks file actions and saves go through the upload in
                    // ListLabel_OnSaveFilename.
                    bool allowFileReferences = repository != null;
                    this.ConfigureListLabel(allowFileReferences);
                    // Attached just before opening the designer, so DesignerIsOpened flips only
                    // for this session's frame.
                    _ListLabel.NotifyFrameHandle += _ListLabel_NotifyFrameHandle;
                    _ListLabel.Design(null, windowHandle, _translation.GetRaw (LlWebResources.IDS_WEBDESIGNER_WEB_DESIGNER_TITLE), 
                        ConfigFile.ProjectType | LlProject.LL_PROJECT_INITIAL_AUTOMODE_SELECTION, // Enforce selection dialog
                        this.ProjectFilePath, 
                        false);
                }
            }
            catch(Exception ex)
            {
                // Logged to both the core debug logger and Trace before rethrowing unchanged.
                LoggingHelper.LlCoreDebugOutputLogger.Error(LogCategory.LlCore, "Exception thrown in WebDesigner.Design(): " + ex.ToString());
                Trace.TraceError("Exception thrown in WebDesigner.Design(): " + ex.ToString());
                throw;
            }
            finally
            {
                // Runs on success, on early returns and on exceptions.
                this.CleanUp();
            }
        }

        /// <summary>
        /// Adds each translation under its LCID into the designer dictionary.
        /// </summary>
        private void ApplyTranslationDictionary(Dictionary<int, Dictionary<string, string>> translations, IQueryableTranslationList dictionary)
        {
            // Outer keys are LCIDs and inner pairs map keys to texts, so {1033: {"Qty":
            // "Quantity"}} calls Add("Qty", "Quantity", 1033). The target is cast to
            // ITranslationList and must implement it.
            if (translations == null || translations.Count == 0)
            {
                return;
            }

            foreach (var kvp in translations)
            {
                int lcid = kvp.Key;
                foreach (var translation in kvp.Value)
                {
                    string key = translation.Key;
                    string translatedValue = translation.Value;
                    ((ITranslationList)dictionary).Add(key, translatedValue, lcid);
                }
            }
        }

        /// <summary>
        /// Safe to call twice, because each resource is nulled after disposal; Design's finally and
        /// Dispose may both call it. _ListLabel is not handled here, since Design's using disposes
        /// it.
        /// </summary>
        private void CleanUp()
        {
            if (_renewInstanceLifetimeTimer != null)
            {
                this._renewInstanceLifetimeTimer.Dispose();
                this._renewInstanceLifetimeTimer = null;
            }

            if (_cachedLlJobState != null)
            {
                this._cachedLlJobState.Dispose();
                this._cachedLlJobState = null;
            }

            if (this._dataProvider is IDisposable)
            {
                (this._dataProvider as IDisposable).Dispose();
                this._dataProvider = null;
            }
        }

        /// <summary>
        /// Set by the first NotifyFrameHandle from the designer and never reset.
        /// </summary>
        public bool DesignerIsOpened { get; private set; } = false;

        private void _ListLabel_NotifyFrameHandle(object sender, NotifyFrameHandleEventArgs e)
        {
            DesignerIsOpened = true;
        }

        /// <summary>
        /// Forwards the title before the text, matching LlDesignerShowMessage, and passes flags
        /// unchanged. It needs _ListLabel, which Design creates.
        /// </summary>
        public void ShowDesignerModalMessage (string text, string title, int flags)
        {
			_ListLabel.Core.LlDesignerShowMessage(title, text, flags);
		}

        #region private Methods

        /// <summary>
        /// Runs as a Timer callback on a thread-pool thread. Only a 410 Gone is reported, through
        /// OnDesignerError, which is invoked without a null check; other failures are ignored until
        /// the next tick.
        /// </summary>
        private void RenewClientLifetime(object dummy)
        {
            var result = this.HttpClient.Get(this.ConfigFile.ServerAdress + this.ConfigFile.RenewInstanceLifetimeUrl);
            if (!result.Success && result.StatusCode == HttpStatusCode.Gone)
            {
                this.OnDesignerError(this, new OnLoadFailedEventArgs(new Exception(_translation.GetRaw(LlWebResources.IDS_WEBDESIGNER_WEB_SESSION_INVALID)), result));
            }
        }

        /// <summary>
        /// Returns false only when the download fails, and then records the response in
        /// _lastErrorResponse. A parse failure still returns true and shows up in
        /// ConfigFile.IsValid.
        /// </summary>
        private bool LoadConfigurationFile()
        {
            this.ConfigFile = new ConfigFileParser();

            // Download designer configuration file (llDesc)
            SelratecHttpResponse lldescResponse = this.HttpClient.Get(_launchInfo.GetConfigFileUrl);
            if (!lldescResponse.Success)
            {
                _lastErrorResponse = lldescResponse;

                return false;
            }

            var configFileString = lldescResponse.Result.ToString();
            // Parse configuration
            this.ConfigFile.ParseLLDescFile(configFileString);
            return true;
        }

        private UpdateResult CompareWebDesignerServerVersion ()
        {
            // The client version is this assembly's version. The client setup version defaults to
            // its Major.Minor, and the InstalledVersion string from an HKLM\SOFTWARE subkey named
            // with the client major version replaces it when present.
            Version clientVersion = this.GetType().Assembly.GetName().Version;
            Version serverVersion = this.ConfigFile.ServerLlWebVersion;
            Version serverSetupVersion = this.ConfigFile.ServerSetupFileVersion;

			Version clientSetupFileVersion = new Version(clientVersion.Major, clientVersion.Minor); // version from local registry, determines if there is a newer setup file on the server
			using (var key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(@"SOFTWARE\evrilix\Web Designer " + clientVersion.Major))
			{
				if (key != null)
				{
                    var value = (key.GetValue("InstalledVersion", null)) as string;
                    if (value != null)
                    {
                        clientSetupFileVersion = Version.Parse(value);
                    }
                }
            }

            Trace.TraceInformation("Checking Client/Server version compatibility", clientVersion);
            Trace.TraceInformation("Server Assembly Version: {0}", serverVersion);
            Trace.TraceInformation("Client Assembly Version: {0}", clientVersion);

            Trace.TraceInformation("Server Setup Version: {0}", serverSetupVersion);
            Trace.TraceInformation("Client Setup Version: {0}", clientSetupFileVersion);

            // False whenever the server sent no ServerSetupFileVersion.
            bool serverHasNewerSetup = serverSetupVersion != null && serverSetupVersion > clientSetupFileVersion;

            if (clientVersion.Major == serverVersion.Major
                    && clientVersion.Minor == serverVersion.Minor)
            {
                if (clientVersion.Revision == serverVersion.Revision 
                        && clientVersion.Build == serverVersion.Build)
                {
                    // versions are identical -> no action required
                    return UpdateResult.Compatible;
                }
                else if (serverHasNewerSetup)
                {
                    // Server has newer setup, but minor version is identical -> force update anyway to the newest setup file
                    Trace.TraceWarning("Server has newer setup, forcing to update");
                    return UpdateResult.UpdateRequiredAndAvailable;
                }
                else
                {
                    // Server has probably an older version -> nothing to do
                    return UpdateResult.Compatible;
                }
            }
            else if (serverHasNewerSetup)
            {
                // Server has probably a different minor version
                Trace.TraceWarning("Server has newer setup, forcing to update");
                return UpdateResult.UpdateRequiredAndAvailable;
            }
            else
            {
                // Server version has a different major/minor version. 
                Trace.TraceWarning("Server has no newer setup, and server has other major/minor version -> update required, but not available");
                return UpdateResult.UpdateRequiredNotAvailable;
            }
        }

        /// <summary>
        /// Path.GetTempFileName creates an empty file and returns its full path, and Path.Combine
        /// returns a rooted second argument unchanged. The response body is cast to byte[], so the
        /// download must give binary content. The file is not deleted here, because the designer
        /// and the save handler keep using it.
        /// </summary>
        private bool LoadProjectFileFromServer()
        {
            this.ProjectFilePath = Path.Combine(Path.GetTempPath(), Path.GetTempFileName());
            SelratecHttpResponse llprjResponse = this.HttpClient.Get(this.ConfigFile.ServerAdress + this.ConfigFile.GetProjectFileURL);
            if (llprjResponse.Success)
            {
                File.WriteAllBytes(this.ProjectFilePath, (byte[])llprjResponse.Result);
                return true;
            }

            _lastErrorResponse = llprjResponse;
            return false;
        }

        /// <summary>
        /// Attaches the DefineDatastructure handler to ll but sets the data source on _ListLabel;
        /// Design passes the same instance for both. The data provider gets the HTTP client, the
        /// server address, the preview controller name and an empty string.
        /// </summary>
        private bool LoadDatasource(ListLabel ll)
        {
            SelratecHttpResponse cjResponse = this.HttpClient.Get(ConfigFile.ServerAdress + this.ConfigFile.GetJobStateUrl);
            if (cjResponse.Success)
            {
                this.OnUpdateStatus(this, new UpdateStatusEventArgs(this._translation.GetRaw(LlWebResources.IDS_WEBDESIGNER_WEB_LOADING_DATASOURCES), string.Format(this._translation.GetRaw(LlWebResources.IDS_WEBDESIGNER_WEB_LOADING_DATASOURCE_DETAIL), "[Default]")));

                _dataProvider = new Web.DataProviders.WebDesignerDataProvider(this.HttpClient, ConfigFile.ServerAdress, ConfigFile.RealDataPreviewControllerName, "");
                _ListLabel.DataSource = _dataProvider;

                // The body must be a byte[] for this cast.
                this._cachedLlJobState = new MemoryStream((byte[])cjResponse.Result);
                ll.DefineDatastructure += ListLabel_DefineDatastructure;

                return true;
            }
            _lastErrorResponse = cjResponse;
            return false;
        }

        private void ListLabel_DefineDatastructure (object sender, DefineDatastructureEventArgs e)
        {
            // Restores both the data source and the structure from the cached job state each time
            // the designer raises DefineDatastructure.
            e.LlCore.LlJobStateRestore(this._cachedLlJobState, JobStateFlags.Datasource | JobStateFlags.Structure);
        }

        /// <summary>
        /// Must run after LoadDatasource and before the designer opens, since it hooks the save and
        /// load handlers and copies licensing, project type, data member and master mode from the
        /// configuration.
        /// </summary>
        private void ConfigureListLabel(bool allowFileReferences)
		{
			// Setting different Origin for Scrollwindow for X/Y begins there
			_ListLabel.Core.LlSetOption (242, 1);

            // Without a repository, three further core options are set and drilldown is turned
            // off.
            if (!allowFileReferences)
            {
				_ListLabel.Core.LlSetOption(195, 1);
                this._ListLabel.Core.LlSetOption(249, 1);
                this._ListLabel.Core.LlSetOption(255, 1);
                this._ListLabel.DrilldownAvailable = false;
            }

            _ListLabel.Core.LlSetOption(246, 1);
            _ListLabel.Core.LlSetOption(LlOption.LL_OPTION_DESIGNER_NEW_PROJECT_ON_OPEN_ERROR, 1);
            _ListLabel.Core.LlSetOptionString(70, " ");
            _ListLabel.Core.LlSetOption(LlConst.LL_OPTION_NOFAXVARS, 1);
            _ListLabel.Core.LlSetOption(LlConst.LL_OPTION_NOMAILVARS, 1);
            _ListLabel.Core.LlSetOption(113, 0);

            _ListLabel.Core.LlSetOption(LlOption.NoPrinterPathCheck, 1);

            this._ListLabel.Core.LlSetOptionString(LlOptionString.LL_OPTIONSTR_PROTECTED_FUNCTIONS, "^cmll23oc.llx");
            
            this._ListLabel.Core.LlRTFEditorProhibitAction(new IntPtr(-1), 268);
            this._ListLabel.Core.LlSetOption(LlOption.LL_OPTION_PROTECTROOTFUNCTIONS, 2);

            this.DisableDesignerFunctions(allowFileReferences);

            _ListLabel.SaveFilename += ListLabel_OnSaveFilename;
			_ListLabel.ProjectLoaded += ListLabel_OnProjectLoaded;
			// Empty when the configuration had no LlLicKey.
			_ListLabel.LicensingInfo = ConfigFile.LlLicenseKey;
            _ListLabel.AutoShowSelectFile = false;
            _ListLabel.WebDesignerMode = true;
            _ListLabel.AutoProjectType = ConfigFile.ProjectType;
            _ListLabel.DataMember = ConfigFile.DataMember;
            _ListLabel.AutoMasterMode = ConfigFile.AutoMasterMode;
            
            _ListLabel.AddVarsToFields = ConfigFile.AddVarsToFields;
        }

        /// <summary>
        /// Without a repository, six file actions from new to save are blocked, so the downloaded
        /// project is the only one edited. The exit and text-editor actions and five formula
        /// functions are blocked in both modes.
        /// </summary>
        private void DisableDesignerFunctions(bool allowFileReferences)
        {
            if (!allowFileReferences)
            {
                _ListLabel.DesignerWorkspace.ProhibitedActions.Add(LlDesignerAction.LLD_ACTION_COMPOSEREXTERNALFILE);
                _ListLabel.DesignerWorkspace.ProhibitedActions.Add(LlDesignerAction.LLD_ACTION_REPORTGALLERY);
                _ListLabel.DesignerWorkspace.ProhibitedActions.Add(LlDesignerAction.LLD_ACTION_NEW);
                _ListLabel.DesignerWorkspace.ProhibitedActions.Add(LlDesignerAction.LLD_ACTION_OPEN);
                _ListLabel.DesignerWorkspace.ProhibitedActions.Add(LlDesignerAction.LLD_ACTION_SAVEAS);
                _ListLabel.DesignerWorkspace.ProhibitedActions.Add(LlDesignerAction.LLD_ACTION_SAVE);
            }
 
			_ListLabel.DesignerWorkspace.ProhibitedActions.Add(LlDesignerAction.LLD_ACTION_EXIT);
	        _ListLabel.DesignerWorkspace.ProhibitedActions.Add(LlDesignerAction.LLD_ACTION_TEXTEDITOR);

            _ListLabel.DesignerWorkspace.ProhibitedFunctions.Add("AskString$");
            _ListLabel.DesignerWorkspace.ProhibitedFunctions.Add("AskStringChoice$");
            _ListLabel.DesignerWorkspace.ProhibitedFunctions.Add("LibraryPath$");
            _ListLabel.DesignerWorkspace.ProhibitedFunctions.Add("ProjectPath$");
            _ListLabel.DesignerWorkspace.ProhibitedFunctions.Add("ApplicationPath$");
        }

        /// <summary>
        /// This event is fired when SaveProject or SaveProjectAs is called in the ListLabelDesigner.
        /// The current project is then uploaded to the server.
        /// </summary>
        private void ListLabel_OnSaveFilename(object sender, SaveFilenameEventArgs e)
        {
            if (this._ListLabel.FileRepository != null)
            {
                // If the project will be saved with a repository, the repository will be used instead (no need for futher handling here)
                return;
            }

            // Steps to save a file ourself to the Server
            string tempFile = Path.GetTempFileName();

            // The project is copied to a second temp file, and that copy is read and sent as
            // Base64. The Base64 is URL-encoded into a form body that starts with "=". The copy is
            // deleted after the POST whatever the result.
            File.Copy(ProjectFilePath, tempFile, true);

            // Read in file and convert to base64Content
            string base64File = Convert.ToBase64String(File.ReadAllBytes(tempFile));

            // upload the base64 content to the server
            SelratecHttpResponse httpResponse = HttpClient.Post("=" + HttpUtility.UrlEncode(base64File), ConfigFile.ServerAdress + ConfigFile.UploadProjectFileURL, false);

            // delete temp files
            File.Delete(tempFile);

            // Upload failures go to OnDesignerError, which is invoked without a null check.
            if (!httpResponse.Success)
            {
                this.OnDesignerError(this, new OnLoadFailedEventArgs(ErrorCode.Error_ProjectUploadFailed, httpResponse));
            }
        }

        /// <summary>
        /// This event is fired after the project has been loaded by the ListLabelDesigner.
        /// WebDesignerClient raises the OnDesignerLoaded event here.
        /// </summary>
        private void ListLabel_OnProjectLoaded(object sender, EventArgs e)
        {
            // Invoked without a null check, so a handler must be attached.
            this.OnDesignerLoaded(this, new OnDesignerLoadedEventArgs());
        }

        #endregion private Methods

        #region IDisposable
        /// <summary>
        /// Clean up resources
        /// </summary>
        public void Dispose()
        {
            // Dispose(true) runs CleanUp, and SuppressFinalize then stops the finalizer from
            // running for this object.
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Implementation of Dispose pattern
        /// </summary>
        ~WebDesignerClient()
        {
            // Passes false, so a finalizer run never calls CleanUp or touches managed objects.
            Dispose(false);
        }

        /// <summary>
        /// Implementation of Dispose pattern
        /// </summary>
        /// <param name="disposing">true if called by Dispose()</param>
        protected virtual void Dispose(bool disposing)
        {
            // Only explicit disposal releases the timer, stream and data provider.
            if (disposing)
            {
                CleanUp();
            }
        }
        #endregion
    }
}
