using System;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.IO;
using System.Web;
using System.Drawing;
using System.Collections.Generic;
using System.CodeDom.Compiler;
using System.ComponentModel;
using System.Reflection;
using System.Security.Permissions;
using System.Diagnostics.CodeAnalysis;
using Newtonsoft.Json;
using evrilix.ListLabel23.Web;
using evrilix.ListLabel23.Web.Design;


namespace evrilix.ListLabel23.Web
{
	/// <summary>
	/// AJAX-based viewer control
	/// </summary>
#pragma warning disable 618
	[Obsolete("The AjaxViewer control will be removed with List & Label 24. Please migrate your application to the new Html5Viewer component.")]
	[DefaultProperty("FileUrl")]
    [ToolboxData("<{0}:AjaxViewer ID='AjaxViewer' FileUrl=\"http://www.reports.example/Files/report.ll\" Height=400px Width=500px BackColor=#2E405E Reflection=True runat=server></{0}:AjaxViewer>")]
    [ToolboxBitmap(typeof(AjaxViewer), "evrilix.ListLabel23.Web.AjaxControl.bmp")]
    [Description("Ajax based viewer server control")]
    [Designer(typeof(AjaxViewerControlDesigner))]
    [DesignerCategory("Component")]
    public class AjaxViewer : ScriptControl
	{
        private Color MyDefaultBackgroundColor = Color.FromArgb(46, 64, 94);
#pragma warning restore 618

        /// <summary>
        /// Values start at 1, so default(DisplayMode) is not a named member.
        /// </summary>
        public enum DisplayMode
        {
            /// <summary>
            /// Display the control as carousel    
            /// </summary>
            Caroussel = 1,
            /// <summary>
            /// Displayt the control as normal viewer
            /// </summary>
            Normal = 2
        }

		/// <summary>
		/// Set by Dispose(bool) so that cleanup runs only once.
		/// </summary>
		private bool disposed;

		/// <summary>
        /// Default constructor
		/// </summary>
        public AjaxViewer()
		{
            // Default settings
            // Cloucd Carousel Values
            base.BackColor = Color.FromArgb(46, 64, 94);

			// Only one carroussel is allowed do to static js var...
            if (HttpContext.Current != null)
            {
                // check if an instance already exists
                if (HttpContext.Current.Items.Contains("AjaxViewerInstance"))
                    throw new InvalidOperationException("Only one AjaxViewer is allowed per page.");
                // store a marker for the instance
                HttpContext.Current.Items["AjaxViewerInstance"] = true;
            }

            
		}
        /// <summary>
        /// Release all resources
        /// </summary>
        public sealed override void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Release all Resources
        /// </summary>
        /// <param name="disposing">True if called by Dispose, false if by the GC</param>
        [SuppressMessage("Microsoft.Usage", "CA2213:DisposableFieldsShouldBeDisposed", MessageId = "_tempFiles")]
        protected virtual void Dispose(bool disposing)
        {
            // The body runs once. Removing the request marker allows another AjaxViewer to be
            // constructed later in the same request.
            if (!disposed)
            {
                if (disposing)
                {
                    // remove marker for the instance
                    if (HttpContext.Current != null)
                        HttpContext.Current.Items.Remove("AjaxViewerInstance");
                    if (previewFile != null)
                    {
                        // Closed before disposal. Nulling the field makes later reads report no
                        // file.
                        previewFile.Close();
                        previewFile.Dispose();
                        previewFile = null;
                    }
                }
                disposed = true;
            }
        }


		/// <summary>
		/// Return the client script descriptors
		/// </summary>
        protected override IEnumerable<ScriptDescriptor> GetScriptDescriptors()
        {
            ScriptControlDescriptor scriptDescriptor = new ScriptControlDescriptor("evrilix.ListLabel23.Web.ClientControl1", this.ClientID);
            scriptDescriptor.AddProperty("FileUrl", this.FileUrl);
            // The page count read while rendering; 0 when no preview file was read.
            scriptDescriptor.AddProperty("CountPages", countPages);

            yield return scriptDescriptor;
        }

        private void RenderCssReference()
        {            
            // Page.Header is null unless the page has a server-side head, and the Add call below
            // then fails.
            string cssresource = this.Page.ClientScript.GetWebResourceUrl(
                    this.GetType(),
                    "evrilix.ListLabel23.Web.Styles.Client.css");

            HtmlLink link = new HtmlLink();
            link.Href = cssresource;
            link.Attributes.Add("type", "text/css");
            link.Attributes.Add("rel", "stylesheet");
            this.Page.Header.Controls.Add(link);
        }
        /// <summary>
        /// Dateiname oder -pfad des Listen-Vorschaudokuments
        /// </summary>
        /// <value>Default: http://www.reports.example/Files/report.ll</value>
        [Bindable(true)]
        [Description("List && Label preview file URL (e.g. http://www.reports.example/Files/report.ll)")]
        [DefaultValue("http://www.reports.example/Files/report.ll")]
        [UrlProperty("*.ll")]
        public string FileUrl
        {
            get
            {
                // Returns null until a value is set. The setter rejects null and empty strings.
                return (string)ViewState["FileUrl"];
            }
            set
            {
                ViewState["FileUrl"] = value;
                if (String.IsNullOrEmpty(value))
                {
                    throw new ArgumentException("Please specify property 'FileUrl'.");
                }
            }
        }
        /// <summary>
        /// Aussehen des Viewers für Seitenvorschau
        /// </summary>
        /// <value>Default: Carroussel</value>
        [Bindable(true)]
        [Description("Display mode of the control")]
        [DefaultValue(DisplayMode.Caroussel)]
        public DisplayMode Mode
        {
            get
            {
                // With no stored value, Caroussel is returned, matching DefaultValue.
                var mode = ViewState["Mode"];
                if (mode != null)
                    return (DisplayMode)mode;
                return DisplayMode.Caroussel;
            }
            set
            {
                ViewState["Mode"] = value;
            }
        }
        /// <summary>
        /// Hintergrundfarbe des Viewers.
        /// </summary>
        [DefaultValue(typeof(Color), "0x2E405E")]
		public override Color BackColor
		{
			get
			{
				object obj = base.BackColor;
				if (obj != null) return (Color)obj;
                return Color.FromArgb(46, 64, 94);
			}
			set
			{
                base.BackColor = value;
			}
		}

        /// <summary>
        /// Flag, ob Spiegeleffekt verwendet werden soll (nur Modus 'Carousel')
        /// </summary>
        /// <value>
        /// Default: true (eingeschaltet)
        /// </value>
        [Bindable(true)]
        [Description("Allow reflection effect for the pages.")]
        [DefaultValue(true)]
        public bool Reflection
        {
            get
            {
                object obj = ViewState["Reflection"];
                // A missing value counts as true, matching DefaultValue(true).
                return obj == null || (bool)obj;
            }
            set
            {
                ViewState["Reflection"] = value;
            }
        }

        /// <summary>
        /// <para>Temporary Directory used for downloads.</para>
        /// <para>Enter any path or "temp" for the Windows user Temp directory.</para>
        /// <para>Defaults to <see cref="Path.GetTempPath"/>.</para>
        /// </summary>
        /// <value></value>
        [Description("Temporary Directory used for downloads.")]
        public string TempDirectory
        {
            get
            {
                // A missing or empty value is replaced by the system temp path and stored, so this
                // getter never returns an empty string.
                if (String.IsNullOrEmpty((string)ViewState["TempDirectory"]))
                {
                    ViewState["TempDirectory"] = Path.GetTempPath();
                }

                return (string)ViewState["TempDirectory"];
            }
            set
            {
                ViewState["TempDirectory"] = value;
                // Both checks run on the server when the value is set. A missing directory throws
                // DirectoryNotFoundException.
                if (String.IsNullOrEmpty(value))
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
        /// Return all the JavaScript libraries
        /// </summary>
        protected override IEnumerable<ScriptReference> GetScriptReferences()
        {
            // Script for both, Normal and Carousel Preview
            var refJquery = new ScriptReference("//ajax.googleapis.com/ajax/libs/jquery/1.7.1/jquery.min.js");
            // Resource names must match the manifest resource names embedded in this assembly.
            var refClient = new ScriptReference("evrilix.ListLabel23.Web.Scripts.ClientControl1.js", this.GetType().Assembly.FullName);
            var refCloudCarousel = new ScriptReference("evrilix.ListLabel23.Web.Minified.cloud-carousel.1.0.5.min.js", this.GetType().Assembly.FullName);
            // returns an enumerable with the additional references (scripts, since ScriptControl has its own resource)
            return new ScriptReference[] { refClient, refJquery, refCloudCarousel };
        }

        /// <summary>
        /// OnPreRender override
        /// </summary>
        /// <param name="e"></param>
        protected override void OnPreRender(EventArgs e)
		{
            base.OnPreRender(e);
            RenderCssReference();

            string startupScriptSource;
            // Only Normal selects the normal script. Every other value, including Caroussel, uses
            // the carousel script.
            if(Mode == DisplayMode.Normal)
            {
                // load JavaScript for the control as embedded resource - the script file is embedded into the DLL resources at compile time
                startupScriptSource = "<script language=JavaScript>" + this.EmbeddedResourceAsString("evrilix.ListLabel23.Web.Scripts.StartupScriptNormal.txt", true) + "</script>";
            }
            else
            {
                startupScriptSource = "<script language=JavaScript>" + this.EmbeddedResourceAsString("evrilix.ListLabel23.Web.Scripts.StartupScriptCarousel.txt", true) + "</script>";
            }
            // With the same type and key, a second registration is ignored. The three-argument
            // overload adds no script tags, which is why the string already contains them.
            Page.ClientScript.RegisterStartupScript(typeof(Page), "startup", startupScriptSource);

		}

        /// <summary>
        /// Embedded resource as string
        /// </summary>
        /// <param name="name">name of ressource</param>
        /// <returns>resource</returns>
        protected string EmbeddedResourceAsString(string name, bool compressJS)
        {
            // GetManifestResourceStream returns null for an unknown name, and the StreamReader
            // constructor then throws ArgumentNullException. Names are looked up in the executing
            // assembly.
            var reader = new System.IO.StreamReader(Assembly.GetExecutingAssembly().GetManifestResourceStream(name));
            if (reader != null)
            {
                if(compressJS)
                {
                    JSCompressor compressor = new JSCompressor(true);
                    return compressor.Compress(reader.ReadToEnd());
                }
                return reader.ReadToEnd();
            }
            return "";
        }

        /// <summary>
        /// Renders the modified control thumbnails container.
        /// </summary>
        /// <param name="output">Writer used to write client markup.</param>
        protected override void RenderContents(HtmlTextWriter output)
		{
			// add only if not in design mode
			if (DesignMode)
				return;
            
            Guid currentllFileId;

            bool useTempFile = false;

            // The ASP.NET Cache is application-wide, so all requests and users share these keys.
            // If a different URL is cached, the URL is stored with a two-minute sliding
            // expiration, a new id is made and the file is downloaded. If CurrentLLFile is absent,
            // the else branch runs.
            if (Context.Cache["CurrentLLFile"] != null
                && Context.Cache["CurrentLLFile"].ToString() != FileUrl)
            {
                Context.Cache.Insert("CurrentLLFile", FileUrl, null,
                    System.Web.Caching.Cache.NoAbsoluteExpiration, TimeSpan.FromMinutes(2));
                // create new guid for file
                currentllFileId = Guid.NewGuid();
                // Inserted without expiration, so the id outlives the two-minute URL entry.
                Context.Cache.Insert("CurrentLLFileID", currentllFileId);
                useTempFile = true;
            }
            else
            {
                if (Context.Cache["CurrentLLFileID"] != null)
                {
                    // An existing id is reused and nothing is downloaded. previewFile is assigned
                    // only in DownloadLlFile, so it stays null and the page count below is 0.
                    currentllFileId = (Guid)Context.Cache["CurrentLLFileID"];
                }
                else
                {
                    currentllFileId = Guid.NewGuid();
                    useTempFile = true;
                }
            }
            // C:\Temp\ and C:\Temp both give the file C:\Temp\<guid>.ll.
            tempFile = System.IO.Path.Combine(TempDirectory,
                                      currentllFileId.ToString() + ".ll");

            // cache current id
            Context.Cache.Insert(currentllFileId.ToString(), tempFile);
            if (useTempFile)
            {
                DownloadLlFile(/*async*/false);
            }

            bool showToolBar = true;
            bool showBigPreview = true;


            // These settings go into the shared application cache under plain keys, so a later
            // render overwrites them.
            Context.Cache.Insert("Width", Width);
            Context.Cache.Insert("Height", Height);
            Context.Cache.Insert("Mode", Mode);
            Context.Cache.Insert("BgColor", BackColor);
            Context.Cache.Insert("Reflection", Reflection);

            
            // The container id is fixed, which relies on the one-instance-per-request rule
            // enforced in the constructor.
            output.AddAttribute(HtmlTextWriterAttribute.Id, "carousel1");
            var htmlcolor = ColorTranslator.ToHtml(BackColor);
            output.AddAttribute(HtmlTextWriterAttribute.Style, "background-color:" + htmlcolor + "; padding:10px; width:" + Width.ToString() + "; height:" + Height.ToString());
            output.RenderBeginTag("div");


            // Read before the preview file is closed below.
            var pageCount = countPages = previewFile != null? previewFile.Count: 0;

            // Start the little hand icon
            output.AddAttribute(HtmlTextWriterAttribute.Style, "cursor: pointer; ");
            // dispose existing preview file
            if (previewFile != null)
            {
                previewFile.Close();
                previewFile.Dispose();
            }
             
            // create carousel
            var firstImg = "llpage_" + currentllFileId.ToString() + "_" + 0 + ".pic";
            // Page 0 is rendered first, then the remaining pages in descending order: with 4 pages
            // the order is 0, 3, 2, 1. Titles are one-based, so page 0 reads "1 / 4". With 0 pages
            // this image is still written, titled "1 / 0".
            output.AddAttribute(HtmlTextWriterAttribute.Src, firstImg);
            output.AddAttribute(HtmlTextWriterAttribute.Alt, (0).ToString());
            output.AddAttribute(HtmlTextWriterAttribute.Title, (1).ToString() + " / " + pageCount.ToString());
            output.AddAttribute(HtmlTextWriterAttribute.Class, "cloudcarousel");
            output.AddAttribute(HtmlTextWriterAttribute.Style, "display:none;");
            output.RenderBeginTag(HtmlTextWriterTag.Img);
            output.RenderEndTag();

            // Stops above 0 because page 0 was already written.
            for (var j = pageCount-1; j > 0; j--)
            {
                var imgsrc = "llpage_" + currentllFileId.ToString() + "_" + j + ".pic";
                output.AddAttribute(HtmlTextWriterAttribute.Src, imgsrc);
                output.AddAttribute(HtmlTextWriterAttribute.Alt, (j).ToString());
                output.AddAttribute(HtmlTextWriterAttribute.Title, (j + 1).ToString() + " / " + pageCount.ToString());
                output.AddAttribute(HtmlTextWriterAttribute.Class, "cloudcarousel");
                output.AddAttribute(HtmlTextWriterAttribute.Style, "display:none;");
                output.RenderBeginTag(HtmlTextWriterTag.Img);
                output.RenderEndTag();
            }

            // Add Buttons for the Carousel if more than one page
            if (showToolBar && pageCount > 1)
            {
                // Button ids are fixed. The buttons are written only when there is more than one
                // page.
                output.WriteLine("<input id='left-but' class='cmbtbtn cmbtbtnleft' type='button' value='Left' style='position:absolute; top:50%; left:0px; z-index: 1000;'/>");
                output.WriteLine("<input id='right-but' class='cmbtbtn cmbtbtnright' type='button' value='Right' style='position:absolute;  right: 10px; top:50%; z-index: 1000;'/>");
            }
            // Big preview for all pages
            if (showBigPreview)
            {
                // The overlay image starts with an empty src.
                output.Write("<div class='cmbtoverlay' id='large_img'>");
                output.Write("<a href='#close' title=''>");
                output.Write("<img src='' id='thelargeimg' />");
                output.Write("</a></div>");
            }
            output.RenderEndTag(); // div
          
            // Child controls render after the container div has been closed.
            base.RenderContents(output);
		}

        /// <summary>
        /// Download LL File Async
        /// </summary>
        /// <param name="async">Async</param>
        [SuppressMessage("Microsoft.Security", "CA2122:DoNotIndirectlyExposeMethodsWithLinkDemands")]
        private void DownloadLlFile(bool async)
        {
            try
            {
                var myClient = new System.Net.WebClient();
                // new Uri throws on a null, relative or malformed FileUrl. DownloadFile overwrites
                // an existing file. Any failure propagates out of RenderContents through the
                // rethrow below.
                myClient.DownloadFile(new Uri(FileUrl), tempFile);

                if (this._tempFiles == null)
                {
                    this._tempFiles = new TempFileCollection();
                }
                // keepFile false marks the file for deletion when the collection deletes its
                // files.
                this._tempFiles.AddFile(tempFile, false);
                this.previewFile = new PreviewFile(tempFile, /*evaluationMessage*/true);
                return;

            }
            #region Exception handling
            catch (Exception)
            {
                throw;
            }
            #endregion
        }

        /// <summary>
        /// Null unless a download happened during this request.
        /// </summary>
        protected PreviewFile previewFile;
        private TempFileCollection _tempFiles;
        private String tempFile;
        private int countPages;
	}
#pragma warning restore 618
	#region ViewerOptions class
    /// <summary>
    /// Plain option holder. String getters turn null into an empty string, except Border.
    /// ToolbarEnabled, AsyncDownload and ShowThumbnails default to true, while ShowExitButton and
    /// Enabled default to false.
    /// </summary>
    [Obsolete("The WebViewer control has been replaced with the new Html5Viewer control that supports all browsers and operating systems.")]
    public class ViewerOptions
    {
        /// <summary>
        /// Unterstützt die Steuerung nach enthaltenen externen Komponenten.
        /// </summary>
        public string CodeBase
        {
            get { return codeBase ?? string.Empty; }
            set { codeBase = value; }
        }

        /// <summary>
        /// Dateiname oder -pfad des Listen-Vorschaudokuments.
        /// </summary>
        public string FileUrl
        {
            get { return fileUrl ?? string.Empty; }
            set { fileUrl = value; }
        }

        /// <summary>Zeigt den Exit Button
        /// </summary>
        public bool ShowExitButton { get; set; }

        /// <summary>
        /// Zeigen bzw. verbergen die Symbollleiste des Viewers.
        /// </summary>
        public bool ToolbarEnabled
        {
            get { return toolbarEnabled; }
            set { toolbarEnabled = value; }
        }

        /// <summary>Asynchroner Download des Vorschaudokuments
        /// </summary>
        public bool AsyncDownload
        {
            get { return asyncDownload; }
            set { asyncDownload = value; }
        }

        /// <summary>Zeigen der Thumbnails
        /// </summary>
        public bool ShowThumbnails
        {
            get { return showThumbnails; }
            set { showThumbnails = value; }
        }

        /// <summary>
        /// Deaktiviert den Viewer.
        /// </summary>
        public bool Enabled { get; set; }

        /// <summary>
        /// CssClass.
        /// </summary>
        public string CssClass
        {
            get { return cssClass ?? string.Empty; }
            set { cssClass = value; }
        }

        /// <summary>
        /// Rand.
        /// </summary>
        public string Border { get; set; }

        /// <summary>
        /// Breite.
        /// </summary>
        public string Width
        {
            get { return width ?? string.Empty; }
            set { width = value; }
        }

        /// <summary>
        /// Höhe.
        /// </summary>
        public string Height
        {
            get { return height ?? string.Empty; }
            set { height = value; }
        }

        private string codeBase, fileUrl, cssClass, width, height;
        private bool toolbarEnabled = true;
        private bool asyncDownload = true;
        private bool showThumbnails = true;
    }

#endregion
}
