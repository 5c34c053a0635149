/*
 * Renders a launcher for the browser-based List & Label designer and hands it a project and data
 * source from a ListLabel component. Simple settings are kept in ViewState, and the ListLabel
 * object comes from ParentComponent. At render time the code checks the configuration, project
 * file or repository, licensing and data provider. It then builds a WebdesignerInstance, saves the
 * component's job state to a temp file, and attaches the client configuration XML. The instance is
 * registered with the client manager and the launcher HTML is written out. The parent component is
 * disposed after every non-design-time render.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Web;
using System.Web.UI;
using evrilix.ListLabel23.Web.Design;
using evrilix.ListLabel23.Web.WebDesigner.Server;
using evrilix.ListLabel23.Repository;
using System.Collections.Generic;
using System.Web.UI.WebControls;
using System.ComponentModel.Design;
using evrilix.ListLabel23.DataProviders;

namespace evrilix.ListLabel23.Web
{
    /// <summary>
    /// The List &amp; Label web designer control
    /// </summary>
    [ToolboxData("<{0}:DesignerControl runat=server></{0}:DesignerControl>")]
    [Designer(typeof(DesignerControlControlDesigner))]
    [DesignerCategory("Component")]
    [ToolboxBitmap(typeof(DesignerControl), "evrilix.ListLabel23.Web.DesignerControl.bmp")]
    [Description("ASP.NET Designer control")]
    [DefaultProperty("ProjectFile")]
    public class DesignerControl : WebControl
    {
        public delegate void CloseHandler(object sender, EventArgs e);

        /// <summary>
        /// The referenced <see cref="ListLabel"/> component.
        /// </summary>
        private ListLabel _parentComponent;

        /// <summary>
        /// This event is raised when a client uploads a new project file.
        /// </summary>
        [Description("Fires after upload of project file.")]
        public event UploadCompleteHandler UploadComplete;

        /// <summary>
        /// Gets or sets the filename of the saved project file.
        /// </summary>
        [DefaultValue("")]
        [Description("Filename of the project file.")]
        public string ProjectFile
        {
            // Never returns null: an unset value comes back as an empty string, so the
            // IsNullOrEmpty checks elsewhere cover both cases.
            get
            {
                var f = (string)ViewState["ProjectFile"];
                return f != null ? f : string.Empty;
            }
            set
            {
                ViewState["ProjectFile"] = value;
            }
        }

        /// <summary>
        /// The project type. This is only needed when the project file extension (ProjectFile) is not an actual
        /// List &amp; Label project file.
        /// </summary>
        [DefaultValue(LlProject.List)]
        [Description("List & Label project type of the ProjectFile.")]
        public LlProject ProjectType
        {
            get
            {
                // ViewState holds the boxed enum; when nothing was stored, List is the default.
                var t = ViewState["ProjectType"];
                return t != null ? (LlProject)t : LlProject.List;
            }
            set
            {
                ViewState["ProjectType"] = value;
            }
        }

        /// <summary>
        /// Gets or sets the directory where temporary files will be saved.
        /// </summary>
        [DefaultValue("")]
        [Description("Temporary Directory.")]
        public string TempDirectory
        {
            get
            {
                // A null or empty value is replaced by the system temp path on read, and that path
                // is stored so later reads return the same value.
                if (string.IsNullOrEmpty((string)ViewState["TempDirectory"]))
                {
                    ViewState["TempDirectory"] = Path.GetTempPath();
                }
                return (string)ViewState["TempDirectory"];
            }
            set
            {
                ViewState["TempDirectory"] = value;
                // Null, empty and nonexistent paths are rejected with an exception. The value is
                // stored in ViewState before these checks run.
                if (string.IsNullOrEmpty(value))
                {
                    throw new ArgumentException("Please specify property 'TempDirectory'.");
                }
                if (!Directory.Exists(value))
                {
                    throw new DirectoryNotFoundException("Directory " + value + " does not exist");
                }
            }
        }

        /// <summary>
        /// Gets or sets the <see cref="ListLabel"/> component being used by the control.
        /// </summary>
        [Browsable(false)]
        [Localizable(false)]
        [Bindable(false)]
        [Description("Parent component for the Designer.")]
        public ListLabel ParentComponent
        {
            get { return _parentComponent; }
            set
            {
                // A null component is accepted here without checks; RenderContents checks for null
                // itself.
                _parentComponent = value;
                if (_parentComponent != null)
                {
                    // A negative core handle is treated as an uninitialized ListLabel object.
                    if (_parentComponent.Core.Handle < 0)
                    {
                        throw new NotSupportedException("The 'ParentComponent' ListLabel object is not initialized");
                    }
                    // If the component has no AutoProjectFile, ProjectFile must be assigned before
                    // ParentComponent, or this setter throws.
                    if (string.IsNullOrEmpty(ProjectFile) && string.IsNullOrEmpty(_parentComponent.AutoProjectFile))
                    {
                        throw new LL_CfgNotFound_Exception("Make sure to set the AutoProjectFile property to the project of your choice!");
                    }
                }
            }
        }

        /// <summary>
        /// Contains logic for rendering the Designer Control.
        /// </summary>
        /// <param name="output"></param>
        protected override void RenderContents(HtmlTextWriter output)
        {
            // At design time only a placeholder text is written, so no ListLabel object is needed.
            if (DesignMode)
            {
                output.Write("evrilix List & Label Designer Control");
                return;
            }

            WebDesignerConfig.CheckForValidConfig();
            // Checked again because the ParentComponent setter accepts null, and an earlier render
            // clears the field.
            if (_parentComponent == null ||
                _parentComponent.Core.Handle < 0)
            {
                throw new NotSupportedException("The 'ParentComponent' ListLabel object is not initialized");
            }

            // ProjectFile takes precedence. For example, if ProjectFile is empty and
            // AutoProjectFile is "a.lst", then "a.lst" is used.
            var projectFilename = !string.IsNullOrEmpty(ProjectFile)
                ? ProjectFile
                : _parentComponent.AutoProjectFile;
            if (string.IsNullOrEmpty(projectFilename))
            {
                throw new LL_CfgNotFound_Exception("Make sure to set the ProjectFile or AutoProjectFile property to the project of your choice!");
            }

            // Without a repository the name must be an existing file on disk. With a repository it
            // is treated as an item checked by RepositoryValidator.
            if (ParentComponent.FileRepository == null && !File.Exists(projectFilename))
            {
                throw new FileNotFoundException("Project file was not found", projectFilename);
            }

            if (ParentComponent.FileRepository != null)
            {
                var validator = new RepositoryValidator(ParentComponent.FileRepository)
                {
                    ItemToOpenInDesigner = projectFilename
                };
                validator.ValidateRepository();
            }

            // The global licensing info is copied only when the component has none of its own.
            if (string.IsNullOrEmpty(_parentComponent.LicensingInfo) &&
                string.IsNullOrEmpty(WebDesignerConfig.LicensingInfo) == false)
            {
                _parentComponent.LicensingInfo = WebDesignerConfig.LicensingInfo;
            }

            var dp = ParentComponent.GetDataProvider();
            if (dp == null)
            {
                throw new ArgumentNullException("The 'DataSource' property of the ParentComponent must be set to a valid List & Label data provider (IDataProvider).");
            }

            var context = new HttpContextWrapper(HttpContext.Current);
            WebHelper.GetServerAdress(context, true);

            try
            {
                var instance = new WebdesignerInstance()
                {
                    ProjectFile = projectFilename,
                    FileRepository = ParentComponent.FileRepository,
                    Datasource = dp
                };
                if (instance.FileRepository == null)
                {
                    // Only file-based projects get an upload action. It overwrites the project
                    // file with the received bytes, then raises this control's UploadComplete and
                    // the global upload event, the latter with a null sender.
                    instance.UploadCompleteAction = projectData =>
                    {
                        File.WriteAllBytes(instance.ProjectFile, projectData);
                        if (UploadComplete != null)
                        {
                            UploadComplete(this, new UploadCompleteEventArgs(instance.ProjectFile));
                        }
                        WebDesignerConfig.TriggerOnUploadComplete(null, new UploadCompleteEventArgs(instance.ProjectFile));
                    };
                }

                // The state file is named after the instance ID inside TempDirectory, for example
                // "<ID>.lljobstate". FileMode.Create overwrites an existing file, and the saved
                // state covers the font collection and project setup.
                instance.SavedJobStateFile = Path.Combine(TempDirectory, instance.ID + ".lljobstate");
                using (var stream = new FileStream(instance.SavedJobStateFile, FileMode.Create, FileAccess.ReadWrite, FileShare.None))
                {
                    _parentComponent.Core.LlJobStateSave(stream, true, JobStateFlags.FontCollection | JobStateFlags.ProjectSetup);
                    stream.Flush();
                }
                
                // The client configuration is built from the finished instance. The instance is
                // then registered before the launch URL for its ID is built and rendered.
                instance.ClientConfigData = CreateCfgXML_DesignerControl(instance, ParentComponent);
                WebDesignerConfig.ClientManager.AddClientInstance(instance);
                // The Language property goes into the launch URL; its default is described as
                // taking the browser language.
                var url = WebDesignerHandlerController.BuildLaunchDesignerUrl(context, instance.ID, Language);
                var translationHandler = new TranslationHandler(_parentComponent);

                output.Write(new SimpleWebDesignerRenderer().RenderLauncherControl(url, instance.ID, translationHandler, new HttpContextWrapper(Context)));
            }
            catch (ListLabelException lle)
            {
                // Only ListLabelException is turned into an HTML error in the page output; any
                // other exception propagates to the caller.
                var errorMessage = FormatErrorMessage(lle.Message, lle.StackTrace);
                output.WriteLine(errorMessage);
            }
            finally
            {
                // Runs on success and on failure, so each render uses up the component. A later
                // render throws NotSupportedException unless ParentComponent is set again.
                _parentComponent.Dispose();
                _parentComponent = null;
            }
        }

        /// <summary>
        /// Formats the given error message and stack trace as HTML.
        /// </summary>
        public static string FormatErrorMessage(string message, string stackTrace)
        {
            // Message and stack trace are HTML-encoded before they are inserted into the HTML.
            return "<table><tr><td class='ui-icon-alert ui-alt-icon ui-btn-icon-left ui-nodisc-icon'></td><td><div>" + HttpUtility.HtmlEncode(message) + "</div>" +
                   "<br /><div class='stacktrace'>" + HttpUtility.HtmlEncode(stackTrace) + "</div>" +
                   "</td></tr></table>";
        }

        /// <summary>
        /// Creates the XML configuration object that gets sent to the client (Browser).
        /// </summary>
        string CreateCfgXML_DesignerControl(WebdesignerInstance designerInstance, ListLabel parentComponent)
        {
            LlProject projectType;
            // The project type follows the component whenever it has an AutoProjectFile, even if
            // ProjectFile is also set. Otherwise this control's ProjectType is used.
            if (!string.IsNullOrEmpty(_parentComponent.AutoProjectFile))
            {
                projectType = _parentComponent.AutoProjectType;
            }
            else
            {
                projectType = ProjectType;
            }

            // These options carry the temp directory and the component's master mode, data member
            // and variable settings to the client configuration.
            var options = new WebDesignerOptions
            {
                TempDirectory = TempDirectory,
                AutoMasterMode = ParentComponent.AutoMasterMode,
                DataMember = ParentComponent.DataMember,
                AddVarsToFields = _parentComponent.AddVarsToFields
            };

            // The component's general properties are serialized and embedded in the client
            // configuration XML with the licensing info.
            string componentProperties = WebDesignerServer.SerializeGenericLlProperties(parentComponent);
            
            return WebDesignerServer.CreateClientConfigXML(designerInstance, projectType, parentComponent.LicensingInfo,
                                              options, new HttpContextWrapper(HttpContext.Current), componentProperties);
        }

        #region Servercontrol initialization

        private void InitializeComponent()
        {
            Disposed += DesignerControl_Disposed;
        }

        private void DesignerControl_Disposed(object sender, EventArgs e)
        {
            // Releases the component only if rendering has not already disposed and cleared it.
            if (_parentComponent != null)
            {
                _parentComponent.Dispose();
                _parentComponent = null;
            }
        }

        /// <summary>
        /// Gets or sets the CDN script the control will render
        /// </summary>
        [Obsolete("Beginning with List & Label 23, the Web Designer does not require external scripts to launch. This property has no effect anymore and will be removed in a future version.")]
        [Browsable(false)]
        [DefaultValue(CDNType.JQuery)]
        public CDNType CDNType { get; set; } = CDNType.JQuery;

        /// <summary>
        /// Gets or sets the UI language of the Designer control. When this property is set to its default value, the browser language is automatically applied.
        /// </summary>
        [Browsable(true)]
        [DefaultValue(LlLanguage.Default)]
        public LlLanguage Language { get; set; } = LlLanguage.Default;

        #endregion
    }
}
