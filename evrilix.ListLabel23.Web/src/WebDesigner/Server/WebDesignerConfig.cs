namespace evrilix.ListLabel23.Web.WebDesigner.Server
{
    using System;
    using System.ComponentModel;
    using System.IO;
    using System.Web;
    using System.Web.Http;
    using System.Web.Mvc;
    using System.Web.Routing;

    /// <summary>
    /// A static configuration class for the evrilix Web Designer.
    /// </summary>
    public static class WebDesignerConfig
    {
        /// <summary>
        /// The webdesigner23:// URL protocol is blocked by most browsers.
        /// This is a replacement to link directly to running WebDesigner instances:
        /// webdesigner23://localhost:49557/WebDesigner/Index/10e4b71d-3401-41ef-8234-38fff95cf085/10e4b71d-3401-41ef-8234-38fff95cf085
        /// is available as webdesigner23:.localhost:49557.10e4b71d-3401-41ef-8234-38fff95cf085
        /// </summary>
        public const string WEBDESIGNER_CUSTOM_PROTOCOL = "webdesigner23://";

        /// <summary>
        /// Set once per AppDomain in the static constructor, so it stays the same for the life of
        /// the process and differs after every restart or recycle.
        /// </summary>
        internal static readonly string ApplicationInstanceGuid;

        /// <summary>
        /// Occurs when the report is uploaded via the designer's 'Save As' and sent to the server.
        /// </summary>
        public static event EventHandler<UploadCompleteEventArgs> OnUploadComplete;
        /// <summary>
        /// Occurs when a client closes the session, the argument holds the affected report.
        /// Data Providers can decide if they want to release resources based on RequestID.
        /// </summary>
        public static event EventHandler<CloseClientSessionEventArgs> OnCloseDesignerSession;

#pragma warning disable CA1707 // Identifiers should not contain underscores
#pragma warning disable CA1720 // Identifiers should not contain type names
        internal static string RealDataPreviewRoutePrefix { get; private set; }
        internal static string RealDataPreviewRouteName { get; private set; }
        internal static string RealDataPreviewControllerName { get; private set; }

        internal static string WebDesignerHandlerRoutePrefix { get; private set; }
        internal static string WebDesignerHandlerRouteName { get; private set; }
#pragma warning restore CA1707 // Identifiers should not contain underscores
#pragma warning restore CA1720 // Identifiers should not contain type names

        /// <summary>
        /// Runs once, before the first access to any static member, so the close-session
        /// forwarding, the default authentication mode and the client manager are all in place
        /// before RegisterRoutes or any other member is reached.
        /// </summary>
        static WebDesignerConfig()
        {
            // The controller's event is static, so this subscription holds for the life of the
            // AppDomain and is never removed.
            WebDesignerController.OnCloseWebdesignerDataProvider += WebDesignerController_OnCloseClientSession;
            AuthenticationMode = WebDesignerAuthenticationModes.None;
            ClientManager = new WebdesignerClientManager();

            // The "D" format gives 32 hex digits in hyphenated groups, for example
            // 10e4b71d-3401-41ef-8234-38fff95cf085.
            ApplicationInstanceGuid = Guid.NewGuid().ToString("D");
        }

        /// <summary>
        /// Forwards the controller's event under the public event name, so handlers attach to
        /// WebDesignerConfig rather than to the controller.
        /// </summary>
        private static void WebDesignerController_OnCloseClientSession(object sender, CloseClientSessionEventArgs e)
        {
            // The null-conditional call makes this a no-op when no handler is attached; a handler
            // that throws passes the exception back to the controller that raised the event.
            OnCloseDesignerSession?.Invoke(sender, e);
        }

        /// <summary>
        /// Raised from inside the library; with no handler attached nothing happens.
        /// </summary>
        internal static void TriggerOnUploadComplete(object sender, UploadCompleteEventArgs e)
        {
            OnUploadComplete?.Invoke(sender, e);
        }

        /// <summary>
        /// Gets or sets the path to the designsetup.xml file.
        /// </summary>
        public static string WebDesignerSetupFile { get; set; }

        /// <summary>
        /// Gets or sets the licensing information for the evrilix Web Designer.
        /// </summary>
        public static string LicensingInfo { get; set; }

#pragma warning disable SA1600 // Elements must be documented
        [Browsable(true)]
        [DefaultValue(false)]
        [NotifyParentProperty(true)]
#pragma warning restore SA1600 // Elements must be documented
        private static bool RouteRegistered { get; set; }

        /// <summary>
        /// Register the routes required by the evrilix Web Designer.
        /// </summary>
        /// <param name="routes">The <see cref="RouteCollection"/> of the ASP.NET application.</param>
        /// <param name="realDataPreviewRoutePrefix">The URL prefix to use for the Web Designer's preview control.</param>
        /// <param name="realDataPreviewRouteName">The name of the route to use for the Web Designer's preview control.</param>
        /// <param name="realDataPreviewControllerName">The name of the controller to use for the Web Designer's preview control.</param>
        /// <param name="webDesignerHandlerRoutePrefix">The prefix for the WebDesignerHandler to use.</param>
        /// <param name="webDesignerHandlerRouteName">The name of the route to use for the Web Designer's ajax requests.</param>
        public static void RegisterRoutes(RouteCollection routes, string realDataPreviewRoutePrefix = "WebDesigner", string realDataPreviewRouteName = "WebDesigner", string realDataPreviewControllerName = "WebDesigner", string WebDesignerHandlerRoutePrefix = "WebDesignerHandler", string WebDesignerHandlerRouteName = "WebDesignerHandler")
        {
            // The names are stored before any route is mapped, so other code that reads these
            // properties sees the same values that were used to build the routes.
            WebDesignerConfig.RealDataPreviewRoutePrefix = realDataPreviewRoutePrefix;
            WebDesignerConfig.RealDataPreviewRouteName = realDataPreviewRouteName;
            WebDesignerConfig.WebDesignerHandlerRoutePrefix = WebDesignerHandlerRoutePrefix;
            WebDesignerConfig.WebDesignerHandlerRouteName = WebDesignerHandlerRouteName;
            WebDesignerConfig.RealDataPreviewControllerName = realDataPreviewControllerName;

            // Keeps every URL containing ".ll" out of the routing table, so requests such as the
            // designer's own resource paths reach their handler instead of a controller. This must
            // stay before the MapHttpRoute calls, because routes are matched in the order they are
            // added.
            routes.IgnoreRoute("{*LL}", new { LL = @".*\.ll.*" }); // for web designer
            
            // The template uses the RealDataPreviewRoutePrefix property set above, which equals
            // the realDataPreviewRoutePrefix argument. The requestId segment has no default, so a
            // URL without it does not match. Calling this method twice with the same route names
            // throws, because RouteCollection rejects duplicate names.
            routes.MapHttpRoute(
                name: realDataPreviewRouteName,
                routeTemplate: RealDataPreviewRoutePrefix + "/{controller}/{action}/{requestId}/{id}/{secondIdentifier}/{thirdIdentifier}",
                defaults: new { action = "Index", id = UrlParameter.Optional, secondIdentifier = UrlParameter.Optional, thirdIdentifier = UrlParameter.Optional });

            // Example with the default arguments:
            // "WebDesignerHandler/WebDesigner/GetNextRowsForTable/x" maps to controller
            // WebDesigner, action GetNextRowsForTable, id x.
            routes.MapHttpRoute(
                name: WebDesignerConfig.WebDesignerHandlerRouteName,
                routeTemplate: WebDesignerConfig.WebDesignerHandlerRoutePrefix + "/{controller}/{action}/{id}",
                defaults: new { action = "Index", id = RouteParameter.Optional },
                constraints: null);

            // Set last, so if either mapping throws the flag stays false and CheckForValidConfig
            // keeps failing.
            RouteRegistered = true;
        }

        /// <summary>
        /// Throws on the first problem found: missing routes are reported before a missing setup
        /// file.
        /// </summary>
        internal static void CheckForValidConfig()
        {
            if (!WebDesignerConfig.RouteRegistered)
            {
                throw new ListLabelException("The required routes for List & Label Webdesigner are not registered. Please call WebDesignerConfig.RegisterRoutes().");
            }

            // File.Exists returns false for a null or empty path and for a path the process cannot
            // access, so an unset WebDesignerSetupFile is rejected here as well.
            if (!File.Exists(WebDesignerConfig.WebDesignerSetupFile))
            {
                throw new ListLabelException("WebDesignerConfig.WebDesignerSetupFile must be set to an absolute file path which is accessible for the web application process.");
            }
        }

        /// <summary>
        /// Gets or sets the authentication mode to use for the evrilix Web Designer.
        /// </summary>
        public static WebDesignerAuthenticationModes AuthenticationMode { get; set; }

        /// <summary>
        /// Gets o sets the name of the authentication cookie to check if <see cref="AuthenticationMode"/> is <see cref="WebDesignerAuthenticationModes.CustomCookieSetByCurrentProcess"/>.
        /// </summary>
        public static string AuthenticationCustomCookieName { get; set; }

        /// <summary>
        /// Disables response compression for the evrilix Web Designer HTTP handler.
        /// </summary>
        public static bool DisableResponseCompression { get; set; }

        /// <summary>
        /// Enable access to session state from WebDesigner HTTP handler.
        /// This needs to be activated when AuthenticationMode CustomCookieSetByCurrentProcess is used.
        /// </summary>
        public static bool EnableSessionState { get; set; }

        /// <summary>
        /// Falls back to the core debug-output logger until SetLogger has been given a non-null
        /// logger.
        /// </summary>
        internal static ILlLogger Logger
        { get { return WebDesignerConfig._defaultLogger ?? LoggingHelper.LlCoreDebugOutputLogger; } }

        private static ILlLogger _defaultLogger;

        /// <summary>
        /// Sets the Logger object to be used by WebDesigner.
        /// Should be called BEFORE calls to List &amp; Label.
        /// </summary>
        public static void SetLogger(ILlLogger logger, bool overrideExisting)
        {
            // Without overrideExisting, the first non-null logger wins and later calls are
            // ignored. With overrideExisting, the given logger is always used, and passing null
            // restores the fallback logger.
            WebDesignerConfig._defaultLogger = WebDesignerConfig._defaultLogger == null || overrideExisting ? logger : WebDesignerConfig._defaultLogger;
        }

        /// <summary>
        /// Gets or sets the client manager which handles requests in the server.
        /// Can be used to replace any function of the built-in client manager or to reduce it to basic functions.
        /// </summary>
        [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
        public static IWebDesignerClientManager ClientManager { get; set; }
    }

    /// <summary>
    /// EventArgs for the UploadComplete event. Allows modifying the reports which are used, when 'Save As' is called by the user.
    /// </summary>
    public class UploadCompleteEventArgs : EventArgs
    {
        /// <summary>
        /// Set only by the constructor, so the path cannot change after the event is raised.
        /// </summary>
        private string _ReportPath;

        /// <summary>
        /// Initializes a new instance of the <see cref="UploadCompleteEventArgs"/> class.
        /// </summary>
        /// <param name="reportPath">contains a path to the uploaded report.</param>
        public UploadCompleteEventArgs(string reportPath)
        {
            this._ReportPath = reportPath;
        }

        /// <summary>
        /// Gets the path to the client report which has been uploaded via the browser and into the server.
        /// </summary>
        public string ReportPath
        {
            get { return this._ReportPath; }
        }
    }

    /// <summary>
    /// Class to wrap arguments for OnCloseClientSession.
    /// </summary>
    public sealed class CloseClientSessionEventArgs : EventArgs
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="CloseClientSessionEventArgs"/> class.
        /// </summary>
        /// <param name="requestID">RequestID of the client, forwarded to the data provider.</param>
        public CloseClientSessionEventArgs(string requestID)
        {
            this.RequestID = requestID;
        }

        /// <summary>
        /// Gets the request ID the closed client used to use the evrilix Webdesigner.
        /// </summary>
        public string RequestID { get; private set; }
    }
}
