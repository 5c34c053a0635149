/*
 * Turns an XML configuration string, whose settings are child elements of a DesignerConfig root,
 * into typed properties and reports through IsValid whether the result can be used. The caller
 * creates the parser, calls ParseLLDescFile once, and checks IsValid before reading anything else.
 * The constructor sets IsValid to true and AutoMasterMode to AsVariables, and these values hold
 * until parsing runs. Every lookup goes through GetTextFromXmlNode, which returns null for an
 * absent element. Some settings accept null and keep a default, while others throw, and any
 * exception makes the whole parse invalid.
 */
namespace evrilix.ListLabel23.Web.WebDesigner.Client
{
	using System;
	using System.Diagnostics;
	using System.Xml;

	using Newtonsoft.Json;

	using evrilix.ListLabel23.Repository;

    /// <summary>
    /// Properties that have public setters can still be changed by callers after parsing. The ones
    /// with private setters are written only by ParseLLDescFile.
    /// </summary>
    internal class ConfigFileParser
    {
        /// <summary>
        /// Starts as true in the constructor. It becomes false when ParseLLDescFile throws
        /// internally. Otherwise it ends true only when the job-state, project and upload URLs are
        /// all non-empty.
        /// </summary>
        private bool _isValid;
        private string _getJobStateUrl;
        private string _getProjectFileUrl;
        private string _uploadProjectFileURL;
        private LlProject _projectType;
        /// <summary>
        /// WebDesignerClient and the repository setup below join this base to relative URLs by
        /// plain string concatenation, so it must carry any separating slash itself.
        /// </summary>
        private string _serverAdress;
        private string _realDataPreviewControllerName;
        private string _handlerUrl;
        private string _setDesignerGUIDUrl;
        private string _dataMember;

        /// <summary>
        /// Replaced only when the AutoMasterMode element holds an integer; otherwise the
        /// constructor's AsVariables stays.
        /// </summary>
        private LlAutoMasterMode _autoMasterMode;

        public string GetJobStateUrl
        {
            get { return _getJobStateUrl; }
            set { _getJobStateUrl = value; }
        }

        public string GetProjectFileURL
        {
            get { return _getProjectFileUrl; }
            set { _getProjectFileUrl = value; }
        }

        public string UploadProjectFileURL
        {
            get { return _uploadProjectFileURL; }
            set { _uploadProjectFileURL = value; }
        }

        public LlProject ProjectType
        {
            get { return _projectType; }
            set { _projectType = value; }
        }

        public string ServerAdress
        {
            get { return _serverAdress; }
            set { _serverAdress = value; }
        }

        public string RealDataPreviewControllerName
        {
            get { return _realDataPreviewControllerName; }
            set { _realDataPreviewControllerName = value; }
        }

        public string HandlerUrl
        {
            get { return _handlerUrl; }
            private set { _handlerUrl = value; }
        }

        public string LlLicenseKey { get; private set; }

        /// <summary>
        /// Required: a missing element passes null to Version.Parse, which throws and invalidates
        /// the parse; malformed text does the same.
        /// </summary>
        public System.Version ServerLlWebVersion { get; private set; }

        /// <summary>
        /// Stays null when the ServerSetupFileVersion element is absent, but a present, malformed
        /// value throws and invalidates the parse.
        /// </summary>
        public System.Version ServerSetupFileVersion { get; private set; }

        public bool IsValid
        {
            get { return _isValid; }
        }

        public string DataMember
        {
            get { return _dataMember; }
            private set { _dataMember = value; }
        }

        public LlAutoMasterMode AutoMasterMode
        {
            get { return _autoMasterMode; }
            private set { _autoMasterMode = value; }
        }

        public bool AddVarsToFields { get; private set; }

        /// <summary>
        /// Gets a value that indicates if a remote repository should be used
        /// </summary>
        public bool UseFileRepository { get; private set; }

        /// <summary>
        /// Gets an object describing the Url of the file-repository-methods from the server
        /// </summary>
        public WebDesignerRemoteRepositoryOptions FileRepositoryOptions { get; private set; }

        /// <summary>
        /// Gets the id of the project file, that should be opened when the designer is started with a remote repository
        /// </summary>
        public string FileRepositoryInitialProject { get; private set; }

        public bool DisableHttpCompression { get; private set; }

        public string SetDesignerGUIDUrl
        {
            get { return _setDesignerGUIDUrl; }
            private set { _setDesignerGUIDUrl = value; }
        }

        /// <summary>
        /// Specifies the Url that can be called regularly to keep the server-side session of this instance alive
        /// </summary>
        public string RenewInstanceLifetimeUrl { get; private set; }

        /// <summary>
        /// Specifies how often the Url referenced in RenewInstanceLifetimeUrl should be called
        /// </summary>
        public int RenewInstanceLifetimeIntervalSecs { get; private set; }

        /// <summary>
        /// Taken from the DesignerInstanceID element, which must then be valid Guid text. If the
        /// element is absent, a fresh Guid.NewGuid() is used, so a successful parse always yields
        /// an id.
        /// </summary>
        public Guid DesignerInstanceID { get; private set; }

        /// <summary>
        /// Stores additional list&amp;label properties.
        /// Normally the contents are set on the server-side automatically.
        /// </summary>
        public string OtherLlProperties { get; private set; }

        public ConfigFileParser()
        {
            _isValid = true;
            _autoMasterMode = LlAutoMasterMode.AsVariables;
        }

        /// <summary>
        /// Settings are read in a fixed order inside one try block, so a throw part-way leaves the
        /// earlier properties set and the later ones at their defaults.
        /// </summary>
        public void ParseLLDescFile(string llDescFile)
        {
            try
            {
                XmlDocument doc = new XmlDocument();
                // A null XmlResolver stops LoadXml from fetching external DTDs or entities that
                // the document references.
                doc.XmlResolver = null;
                doc.LoadXml(llDescFile);

                // Calling ToString on the null returned for a missing element throws
                // NullReferenceException, which the catch turns into IsValid false. These six
                // elements, and OtherLlProperties, must therefore exist, although their text may
                // be empty.
                _getJobStateUrl = this.GetTextFromXmlNode(doc, "GetJobStateUrl").ToString();
                _getProjectFileUrl = this.GetTextFromXmlNode(doc, "GetProjectUrl").ToString();
                _uploadProjectFileURL = this.GetTextFromXmlNode(doc, "UploadProjectFileUrl").ToString();
                _serverAdress = this.GetTextFromXmlNode(doc, "ServerAdress").ToString();
                _realDataPreviewControllerName = this.GetTextFromXmlNode(doc, "RealDataPreviewControllerName").ToString();
                _handlerUrl = this.GetTextFromXmlNode(doc, "HandlerUrl").ToString();
                // The ?? string.Empty makes LlLicKey and DataMember optional: a missing element
                // gives an empty string instead of an exception.
                this.LlLicenseKey = (this.GetTextFromXmlNode(doc, "LlLicKey") ?? string.Empty).ToString();
                _dataMember = (this.GetTextFromXmlNode(doc, "DataMember") ?? string.Empty).ToString();
                // A missing element falls back to the text "False", so bool.Parse gives false.
                // Present text must be a case-insensitive true or false, or the whole parse fails.
                string tmpStr = this.GetTextFromXmlNode(doc, "LL.AddVarsToFields") ?? false.ToString();
                this.AddVarsToFields = bool.Parse(tmpStr.ToString());
                // WebDesignerClient deserializes this text as JSON.
                this.OtherLlProperties = this.GetTextFromXmlNode(doc, "OtherLlProperties").ToString();
                this.ServerLlWebVersion = System.Version.Parse(this.GetTextFromXmlNode(doc, "ServerLlWebVersion"));
                string designerInstanceId = this.GetTextFromXmlNode(doc, "DesignerInstanceID");
                this.DesignerInstanceID = designerInstanceId != null ? Guid.Parse(designerInstanceId) : Guid.NewGuid();
                string tmpVersionString = this.GetTextFromXmlNode(doc, "ServerSetupFileVersion");
                if (tmpVersionString != null)
                {
                    this.ServerSetupFileVersion = System.Version.Parse(tmpVersionString);
                }
                // Assigned only when the element exists, so _setDesignerGUIDUrl otherwise stays
                // null.
                string setDesignerGuidUrl = GetTextFromXmlNode(doc, "SetDesignerGUIDUrl");
                if (setDesignerGuidUrl != null)
                {
                    _setDesignerGUIDUrl = setDesignerGuidUrl;
                }
                // The interval element is read only when the renew URL exists, and then it must be
                // integer text such as "60" or the parse fails. With no URL the interval stays 0.
                this.RenewInstanceLifetimeUrl = this.GetTextFromXmlNode(doc, "RenewInstanceLifetimeUrl");
                if (this.RenewInstanceLifetimeUrl != null)
                {
                    this.RenewInstanceLifetimeIntervalSecs = int.Parse(this.GetTextFromXmlNode(doc, "RenewInstanceLifetimeInterval"));
                }
                int i;
                // TryParse leaves the field unchanged on missing or non-numeric text. Any integer
                // is cast without a range check, so "5" becomes (LlProject)5.
                if (int.TryParse(this.GetTextFromXmlNode(doc, "ProjectType"), out i))
                {
                    _projectType = (LlProject)i;
                }
                if (int.TryParse(this.GetTextFromXmlNode(doc, "AutoMasterMode"), out i))
                {
                    _autoMasterMode = (LlAutoMasterMode)i;
                }
 
                string repoFeatureUsed = this.GetTextFromXmlNode(doc, "UseFileRepository");
                // Missing or empty text means false; any other text must parse as a bool or the
                // parse fails.
                this.UseFileRepository = !string.IsNullOrEmpty(repoFeatureUsed) ? bool.Parse(repoFeatureUsed) : false;
                if (this.UseFileRepository)
                {
                    // Null when Repository_InitialProjectID is absent.
                    FileRepositoryInitialProject = this.GetTextFromXmlNode(doc, "Repository_InitialProjectID");

                    this.FileRepositoryOptions = new WebDesignerRemoteRepositoryOptions();
                    // Each URL is ServerAdress followed by the element text, for example "s/" +
                    // "items" gives "s/items". A missing element concatenates as empty and leaves
                    // just ServerAdress.
                    this.FileRepositoryOptions.GetItemListUrl = this._serverAdress + this.GetTextFromXmlNode(doc, "Repository_GetItemsUrl");
                    this.FileRepositoryOptions.DeleteItemUrl = this._serverAdress + this.GetTextFromXmlNode(doc, "Repository_DeleteItemUrl");
                    this.FileRepositoryOptions.LoadItemContentUrl = this._serverAdress + this.GetTextFromXmlNode(doc, "Repository_LoadItemContentUrl");
                    this.FileRepositoryOptions.StoreItemContentUrl = this._serverAdress + this.GetTextFromXmlNode(doc, "Repository_StoreItemContentUrl");
                    this.FileRepositoryOptions.GetItemMetadataUrl = this._serverAdress + this.GetTextFromXmlNode(doc, "Repository_GetItemMetadataUrl");
                    this.FileRepositoryOptions.SetLockStateUrl = this._serverAdress + this.GetTextFromXmlNode(doc, "Repository_SetLockStateUrl");
                }
                bool disableCompression;
                // TryParse leaves disableCompression false for missing or unparseable text, so
                // compression stays on by default.
                bool.TryParse(this.GetTextFromXmlNode(doc, "DisableHttpCompression"), out disableCompression);
                this.DisableHttpCompression = disableCompression;
            }
            catch (Exception e)
            {
                // The exception is only traced. The early return skips the URL check below, so
                // IsValid stays false.
                Trace.TraceError("Error while config parsing: " + e.ToString());

                _isValid = false;
                return;
            }

            // Reached only after every read succeeded. Elements can exist with empty text, so the
            // three URLs the client needs are checked again here.
            _isValid = !string.IsNullOrEmpty(_getJobStateUrl)
                         && !string.IsNullOrEmpty(_getProjectFileUrl)
                         && !string.IsNullOrEmpty(_uploadProjectFileURL);
        }

        /// <summary>
        /// Selects the first direct child of the DesignerConfig root whose name matches, using an
        /// XPath built from the name as given. It returns null when there is no match, and
        /// otherwise InnerText, the joined text of the element and all its descendants.
        /// </summary>
        private string GetTextFromXmlNode(XmlDocument doc, string xmlNodeName)
        {
            var node = doc.SelectSingleNode(string.Format("DesignerConfig/{0}", xmlNodeName));
            if (node == null)
            {
                return null;
            }

            return node.InnerText;
        }
    }
}
