/*
 * Shows a web address in a Windows Forms window, either inside the embedded WebBrowser control or
 * by handing it to the system browser. Callers must set the address, form-data and proxy
 * properties before the form is shown, because the Load event calls Open_Browser. Open_Browser
 * picks Call_WebUrl when no DataTable is set and Call_WebForm otherwise. Call_WebUrl joins a base
 * address with a second part, loads them in turn and ends with an optional final address.
 * Call_WebForm either appends the table rows to the address as name=value pairs or writes them
 * into page fields after loading. In external mode both methods close the form once the browser is
 * started.
 */
using System;
using System.Data;
using System.Windows.Forms;
using Microsoft.VisualBasic.CompilerServices;
namespace WebBrowserIntern
{
    [Microsoft.VisualBasic.CompilerServices.DesignerGenerated()]
    public class frmWebBrowser : Form
    {

        // Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
        [System.Diagnostics.DebuggerNonUserCode()]
        protected override void Dispose(bool disposing)
        {
            // The finally block makes sure the base form is disposed even if disposing the
            // component container throws.
            try
            {
                // The InitializeComponent shown never assigns components, so it stays null and
                // this check skips its disposal.
                if (disposing && components is object)
                {
                    components.Dispose();
                }
            }
            finally
            {
                base.Dispose(disposing);
            }
        }

        // Wird vom Windows Form-Designer benötigt.
        private System.ComponentModel.IContainer components;

        // Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
        // Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
        // Das Bearbeiten mit dem Code-Editor ist nicht möglich.
        [System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent()
        {
            var resources = new System.ComponentModel.ComponentResourceManager(typeof(frmWebBrowser));
            ToolStrip1 = new ToolStrip();
            Close_Button = new ToolStripButton();
            Left_Button = new ToolStripButton();
            Right_Button = new ToolStripButton();
            WebBrowser1 = new WebBrowser();
            ToolStrip1.SuspendLayout();
            SuspendLayout();
            // 
            // ToolStrip1
            // 
            ToolStrip1.ImageScalingSize = new System.Drawing.Size(20, 20);
            ToolStrip1.Items.AddRange(new ToolStripItem[] { Close_Button, Left_Button, Right_Button });
            ToolStrip1.Location = new System.Drawing.Point(0, 0);
            ToolStrip1.Name = "ToolStrip1";
            ToolStrip1.Size = new System.Drawing.Size(776, 27);
            ToolStrip1.TabIndex = 0;
            ToolStrip1.Text = "ToolStrip1";
            // 
            // Close_Button
            // 
            Close_Button.DisplayStyle = ToolStripItemDisplayStyle.Image;
            Close_Button.Image = (System.Drawing.Image)resources.GetObject("Close_Button.Image");
            Close_Button.ImageTransparentColor = System.Drawing.Color.Magenta;
            Close_Button.Name = "Close_Button";
            Close_Button.Size = new System.Drawing.Size(24, 24);
            Close_Button.Text = "ToolStripButton3";
            // 
            // Left_Button
            // 
            Left_Button.DisplayStyle = ToolStripItemDisplayStyle.Image;
            Left_Button.Image = (System.Drawing.Image)resources.GetObject("Left_Button.Image");
            Left_Button.ImageTransparentColor = System.Drawing.Color.Magenta;
            Left_Button.Name = "Left_Button";
            Left_Button.Size = new System.Drawing.Size(24, 24);
            Left_Button.Text = "Back";
            // 
            // Right_Button
            // 
            Right_Button.DisplayStyle = ToolStripItemDisplayStyle.Image;
            Right_Button.Image = (System.Drawing.Image)resources.GetObject("Right_Button.Image");
            Right_Button.ImageTransparentColor = System.Drawing.Color.Magenta;
            Right_Button.Name = "Right_Button";
            Right_Button.Size = new System.Drawing.Size(24, 24);
            Right_Button.Text = "ToolStripButton2";
            // 
            // WebBrowser1
            // 
            WebBrowser1.Dock = DockStyle.Fill;
            WebBrowser1.Location = new System.Drawing.Point(0, 27);
            WebBrowser1.MinimumSize = new System.Drawing.Size(20, 20);
            WebBrowser1.Name = "WebBrowser1";
            WebBrowser1.ScriptErrorsSuppressed = true;
            WebBrowser1.Size = new System.Drawing.Size(776, 549);
            WebBrowser1.TabIndex = 10;
            // 
            // frmWebBrowser
            // 
            AutoScaleDimensions = new System.Drawing.SizeF(6.0f, 13.0f);
            AutoScaleMode = AutoScaleMode.Font;
            ClientSize = new System.Drawing.Size(776, 576);
            Controls.Add(WebBrowser1);
            Controls.Add(ToolStrip1);
            Icon = (System.Drawing.Icon)resources.GetObject("$this.Icon");
            MinimizeBox = false;
            Name = "frmWebBrowser";
            StartPosition = FormStartPosition.CenterScreen;
            Text = "Browser";
            WindowState = FormWindowState.Maximized;
            ToolStrip1.ResumeLayout(false);
            ToolStrip1.PerformLayout();
            ResumeLayout(false);
            PerformLayout();
        }

        /// <summary>
        /// The setter is Synchronized, so it locks on the form instance while it stores the
        /// toolbar.
        /// </summary>
        internal virtual ToolStrip ToolStrip1
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _ToolStrip1;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _ToolStrip1 = value;
            }
        }

        private ToolStrip _ToolStrip1;
        internal virtual ToolStripButton Close_Button
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _Close_Button;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                // The delegate is built first so the same handler is removed from the old button
                // and added to the new one. Assigning the property, as InitializeComponent does,
                // is what connects Click, and assigning null only detaches it.
                EventHandler withEventsField__Close_Button_Click = Close_Button_Click;
                if (_Close_Button != null)
                {
                    _Close_Button.Click -= withEventsField__Close_Button_Click;
                }

                _Close_Button = value;
                if (_Close_Button != null)
                {
                    _Close_Button.Click += withEventsField__Close_Button_Click;
                }
            }
        }

        private ToolStripButton _Close_Button;
        internal virtual ToolStripButton Left_Button
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _Left_Button;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                // Uses the same detach-then-attach pattern, wiring Click to Left_Button_Click for
                // back navigation.
                EventHandler withEventsField__Left_Button_Click = Left_Button_Click;
                if (_Left_Button != null)
                {
                    _Left_Button.Click -= withEventsField__Left_Button_Click;
                }

                _Left_Button = value;
                if (_Left_Button != null)
                {
                    _Left_Button.Click += withEventsField__Left_Button_Click;
                }
            }
        }

        private ToolStripButton _Left_Button;
        internal virtual ToolStripButton Right_Button
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _Right_Button;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                // Uses the same pattern, wiring Click to Right_Button_Click for forward
                // navigation.
                EventHandler withEventsField__Right_Button_Click = Right_Button_Click;
                if (_Right_Button != null)
                {
                    _Right_Button.Click -= withEventsField__Right_Button_Click;
                }

                _Right_Button = value;
                if (_Right_Button != null)
                {
                    _Right_Button.Click += withEventsField__Right_Button_Click;
                }
            }
        }

        private ToolStripButton _Right_Button;
        internal virtual WebBrowser WebBrowser1
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _WebBrowser1;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                // Navigating is wired the same way, so every navigation of the control runs
                // WebBrowser1_Navigating, including those started by Call_WebUrl and Call_WebForm.
                WebBrowserNavigatingEventHandler withEventsField__WebBrowser1_Navigating = WebBrowser1_Navigating;
                if (_WebBrowser1 != null)
                {
                    _WebBrowser1.Navigating -= withEventsField__WebBrowser1_Navigating;
                }

                _WebBrowser1 = value;
                if (_WebBrowser1 != null)
                {
                    _WebBrowser1.Navigating += withEventsField__WebBrowser1_Navigating;
                }
            }
        }

        private WebBrowser _WebBrowser1;

        /// <summary>
        /// Base address: Call_WebUrl uses it whole or as a prefix for _Url2, and Call_WebForm loads
        /// it or uses it as the query prefix.
        /// </summary>
        private string _Url;

        public string pUrl
        {
            get
            {
                return _Url;
            }

            set
            {
                _Url = value;
            }
        }

        /// <summary>
        /// Starts empty so the ToLower calls in Call_WebUrl have a string to work on. A value
        /// containing "http" counts as a full address; any other value is appended to _Url.
        /// </summary>
        private string _Url2 = "";

        public string pUrl2
        {
            get
            {
                return _Url2;
            }

            set
            {
                _Url2 = value;
            }
        }

        /// <summary>
        /// When true, both Call methods start the system browser and close the form instead of
        /// using the embedded control.
        /// </summary>
        private bool _UseExternBrowser;

        public bool pUseExternBrowser
        {
            get
            {
                return _UseExternBrowser;
            }

            set
            {
                _UseExternBrowser = value;
            }
        }

        /// <summary>
        /// Column 0 holds field names and column 1 holds values. A non-null table makes
        /// Open_Browser choose Call_WebForm.
        /// </summary>
        private DataTable _Datatable;

        public DataTable pDataTable
        {
            get
            {
                return _Datatable;
            }

            set
            {
                _Datatable = value;
            }
        }

        private string _UrlEnd = "";

        public string pUrlEnd
        {
            get
            {
                return _UrlEnd;
            }

            set
            {
                _UrlEnd = value;
                // Any casing of "false", for example "False" or "FALSE", becomes empty, so
                // Call_WebUrl skips the final navigation. The value must not be null because
                // ToLower is called on it.
                if (_UrlEnd.ToLower() == "false" == true)
                    _UrlEnd = string.Empty;
            }
        }

        /// <summary>
        /// The proxy settings are read only by WebBrowser1_Navigating.
        /// </summary>
        private bool _Proxy;

        public bool pProxy
        {
            get
            {
                return _Proxy;
            }

            set
            {
                _Proxy = value;
            }
        }

        private string _ProxyUrl;

        public string pProxyUrl
        {
            get
            {
                return _ProxyUrl;
            }

            set
            {
                _ProxyUrl = value;
            }
        }

        private bool _ProxyByPass;

        public bool pProxyByPass
        {
            get
            {
                return _ProxyByPass;
            }

            set
            {
                _ProxyByPass = value;
            }
        }

        private string _ProxyUser;

        public string pProxyUser
        {
            get
            {
                return _ProxyUser;
            }

            set
            {
                _ProxyUser = value;
            }
        }

        private string _ProxyPassword;

        public string pProxyPassword
        {
            get
            {
                return _ProxyPassword;
            }

            set
            {
                _ProxyPassword = value;
            }
        }

        private string _ProxyDomain;

        public string pProxyDomain
        {
            get
            {
                return _ProxyDomain;
            }

            set
            {
                _ProxyDomain = value;
            }
        }

        /// <summary>
        /// Holds the proxy built by the most recent navigation while _Proxy is true.
        /// </summary>
        private System.Net.IWebProxy proxy;

        private Logging.IWRLogManager logmanager;

        private Logging.ILogAbstract logger;

        public frmWebBrowser()
        {
            // Load is hooked before InitializeComponent, so Open_Browser runs only when the form
            // is first shown, after the caller has set the properties.
            Load += frmWebBrowser_Load;
            // The logger is requested for this form's runtime type, so a subclass gets a logger
            // under its own type.
            logmanager = Logging.IWRLogManager.getInstance();
            logger = logmanager.getLogger(GetType());
            InitializeComponent();
        }

        private void frmWebBrowser_Load(object sender, System.EventArgs e)
        {
            Open_Browser();
        }

        private void Close_Button_Click(object sender, System.EventArgs e)
        {
            Close();
        }

        private void Left_Button_Click(object sender, System.EventArgs e)
        {
            // GoBack and GoForward use the control's own history. When there is no entry in that
            // direction they return false and nothing changes.
            WebBrowser1.GoBack();
        }

        private void Right_Button_Click(object sender, System.EventArgs e)
        {
            WebBrowser1.GoForward();
        }

        private void WebBrowser1_Navigating(object sender, WebBrowserNavigatingEventArgs e)
        {
            if (_Proxy)
            {
                // Each navigation builds a new WebProxy from the address and bypass flag, gives it
                // credentials from user, password and domain, and keeps it in the proxy field.
                proxy = new System.Net.WebProxy(_ProxyUrl, _ProxyByPass);
                proxy.Credentials = new System.Net.NetworkCredential(_ProxyUser, _ProxyPassword, _ProxyDomain);
                if (proxy == null)
                    e.Cancel = true;
            }
            else
            {
            }
        }

        private void Open_Browser()
        {
            // The wait cursor covers the whole load, which is synchronous because both Call
            // methods pump messages until the page is done. Call_WebForm sets and clears it again
            // itself because it is also public.
            Application.UseWaitCursor = true;
            if (_Datatable is null)
                Call_WebUrl();
            else
            {
                Call_WebForm();
            }

            Application.UseWaitCursor = false;
        }

        /// <summary>
        /// Hands the address to the system browser. Mono's shell execute cannot open an address
        /// (it throws "Cannot find the specified file"), so there the desktop's xdg-open takes it.
        /// </summary>
        private static void StartBrowser(string url)
        {
            // Type.GetType("Mono.Runtime") finds a type only under Mono, so null selects the plain
            // shell-execute path.
            if (Type.GetType("Mono.Runtime") is null)
                System.Diagnostics.Process.Start(url);
            else
                System.Diagnostics.Process.Start("xdg-open", "\"" + url + "\"");
        }

        public void Call_WebUrl()
        {
            string Url2;
            string UrlALl = "";
            Url2 = _Url2;
            if (!string.IsNullOrEmpty(_Url))
            {
                if (_Url2.ToLower().Contains("http") == false)
                {
                    UrlALl = _Url + _Url2;
                    Url2 = UrlALl;
                }
                else
                {
                    UrlALl = _Url;
                }
            }

            // UrlALl is opened when non-empty. Url2 is opened as well whenever it contains "http",
            // and that includes the joined address from the relative case.
            if (_UseExternBrowser == true)
            {
                if (!string.IsNullOrEmpty(UrlALl))
                    StartBrowser(UrlALl);
                if (Url2.ToLower().Contains("http") == true)
                    StartBrowser(Url2);
                Close();
            }
            else
            {
                // The local alias is read once and used for every navigation and ReadyState check
                // below.
                WebBrowser webBrowser = WebBrowser1;
                if (!string.IsNullOrEmpty(_Url))
                {
                    webBrowser.Navigate(UrlALl);
                    // This loop pumps the message queue until the page reports Complete. It blocks
                    // this method but keeps the form responsive, and it never returns if the page
                    // does not finish. A control that stays Uninitialized (Mono without a browser
                    // engine loads nothing) ends the wait.
                    do
                        Application.DoEvents();
                    while (webBrowser.ReadyState != WebBrowserReadyState.Complete && webBrowser.ReadyState != WebBrowserReadyState.Uninitialized);
                    // The title is taken from the browser's current address after loading, so it
                    // shows where any redirect ended rather than the address that was requested
                    // (the requested one while the control has no Url).
                    Text = (webBrowser.Url ?? new Uri(UrlALl)).AbsoluteUri;
                }

                // Url2 is navigated only when it looks like a full address, but the wait loop runs
                // either way, on the state left by the previous load.
                if (!string.IsNullOrEmpty(Url2))
                {
                    if (Url2.ToLower().Contains("http") == true)
                        webBrowser.Navigate(Url2);
                    do
                        Application.DoEvents();
                    while (webBrowser.ReadyState != WebBrowserReadyState.Complete && webBrowser.ReadyState != WebBrowserReadyState.Uninitialized);
                }

                // The final address is started without a wait loop, so the method returns while
                // that page may still be loading.
                if (!string.IsNullOrEmpty(_UrlEnd))
                    webBrowser.Navigate(_UrlEnd);
                webBrowser = null;
            }
        }

        public void Call_WebForm()
        {
            Application.UseWaitCursor = true;
            if (_UseExternBrowser == true)
            {
                string sFrmOut = _Url;
                foreach (DataRow R in _Datatable.Rows)
                    sFrmOut = sFrmOut + R[0] + "=" + R[1] + "&";
                StartBrowser(sFrmOut);
                // The form closes right after the hand-off, so it never shows its embedded browser
                // in this mode.
                Close();
            }
            else
            {
                WebBrowser webBrowser = WebBrowser1;
                // With an empty _Url nothing is loaded, and the fields are filled in whatever
                // document the control already holds.
                if (!string.IsNullOrEmpty(_Url))
                {
                    Text = _Url;
                    webBrowser.Navigate(_Url);
                    do
                        Application.DoEvents();
                    while (webBrowser.ReadyState != WebBrowserReadyState.Complete && webBrowser.ReadyState != WebBrowserReadyState.Uninitialized);
                }

                // Document is null when nothing has been loaded, so the field filling is skipped.
                if (webBrowser.Document is object)
                {
                    foreach (DataRow R in _Datatable.Rows)
                    {
                        // Column 0 is matched against element ids, and rows whose id is not on the
                        // page are passed over without error. Column 1 becomes the element's value
                        // attribute, which is the text an input field shows.
                        HtmlElement elem = webBrowser.Document.GetElementById(Conversions.ToString(R[0]));
                        if (elem is object)
                            elem.SetAttribute("value", Conversions.ToString(R[1]));
                    }

                    // Pumping messages again lets the page process the new values. The do-while
                    // always runs at least one DoEvents pass, even when ReadyState is already
                    // Complete.
                    do
                        Application.DoEvents();
                    while (webBrowser.ReadyState != WebBrowserReadyState.Complete && webBrowser.ReadyState != WebBrowserReadyState.Uninitialized);
                }

                webBrowser = null;
            }

            // This clears the cursor set above. Under Open_Browser, the caller's own reset
            // follows.
            Application.UseWaitCursor = false;
        }
    }
}
