using System;
using System.IO;
using System.Reflection;
using System.Web;
using System.Web.Mvc;
using System.Web.Optimization;
using System.Web.Routing;
using System.Web.WebPages;
using System.Web.SessionState;
using evrilix.ListLabel23.AdhocDesign.Properties;
using evrilix.ListLabel23.AdhocDesign.SessionHandling;
using evrilix.ListLabel23.AdhocDesign.Utils;
using System.ComponentModel;
using evrilix.ListLabel23.AdhocDesign.Web.Controllers;
using evrilix.ListLabel23.AdhocDesign.Web.Infrastructure;
using evrilix.ListLabel23.AdhocDesign.Web.ViewModels;
using evrilix.ListLabel23;

// The AdhocDesigner.Web namespace is not part of the public documented API surface;
// It shall only be used via NuGet, to register the Ad-hoc Designer in an ASP.NET MVC project.

namespace evrilix.ListLabel23.AdhocDesign.Web
{
    /// <summary>
    /// Helper class for enabling list &amp; label's Ad-hoc Designer for your ASP.NET MVC project.
    /// </summary>
    public static class AdhocWebDesigner
    {
        /// <summary>
        /// Route name shared with the designer action, which builds the embedded resource URL
        /// template from this exact route.
        /// </summary>
        internal const string EMBEDDED_RESOURCE_ROUTE_NAME = "AdhocEmbeddedResourceRoute";

        /// <summary>
        /// Guard flags checked by EnsureValidConfiguration; they are plain statics, so Setup and
        /// RegisterRoutes are expected to run once during application start.
        /// </summary>
        private static bool _hasCalledSetup = false;
        private static bool _hasCalledRegisterRoutes = false;

        private static IAdhocDesignerSessionManager _sessionManager;

        /// <summary>
        /// Has to be called once (usually in the Global.Application_Start() callback) before the Ad-hoc Designer can be used.
        /// </summary>
        /// <remarks>
        /// If you call RegisterRoutes() in our Global.Application_Start() method, then we recommend that you call the 
        /// Setup() method either before that call or as the first statement of your Application_Start() method (to make
        /// sure that all necessary routes are registered before the first call to RegisterRoutes() is performed).
        /// </remarks>
        public static void Setup(AdhocWebDesignerSettings settings)
        {
            // A second Setup would insert another view engine and register the bundles again, so
            // it is rejected.
            if (_hasCalledSetup)
            {
                throw new InvalidOperationException("The Ad-hoc Designer has already been set up.");
            }
            // Registering the precompiled engine first lets the designer views, which live in this
            // assembly rather than on disk, resolve before any file-based engine.
            RegisterPrecompiledMvcViewsEngine();
            // A null Bundles setting falls back to the global bundle table.
            AdhocWebDesignerBundleConfig.RegisterBundles(settings.Bundles ?? BundleTable.Bundles);
            AdhocWebDesignerBundleConfig.RegisterImages();

            // Only these types are handed to the shared serializer, so every request and response
            // type the controller encodes or decodes has to be listed here.
            AdhocObjectJsonSerializer.Instance.AddSerializableTypes(new Type[] { 
                typeof(JsonResponseBase),
                typeof(GetProjectResponse),
                typeof(GetDataStructureResponse),
                typeof(UploadProjectRequest),
                typeof(CreatePreviewImageResponse),
                typeof(GetServerParametersResponse),
                typeof(GetTableDetailsResponse)
                });
            // A null SessionManager falls back to the MemoryCache-based manager.
            _sessionManager = settings.SessionManager ?? new MemoryCacheBasedDesignerSessionManager();

            // Without a logger the existing default logger stays in place.
            if(settings.Logger != null)
            {
                AdhocDesignLog.DefaultLogger = settings.Logger;
            }

            // With no TempDirectory, a fixed subfolder of the system temp path is used, so all
            // applications on the machine that use the default share it.
            AdhocDesignerBaseConfiguration.BaseTempDirectory = settings.TempDirectory ?? Path.Combine(Path.GetTempPath(), "SelratecAdhocDesigner");

            // Set last, so an exception earlier in Setup leaves the designer reported as not set
            // up.
            _hasCalledSetup = true;
        }

        /// <summary>
        /// Has to be called once (usually in the Global.Application_Start() callback) to register the Ad-hoc Designer controller routes.
        /// </summary>
        public static void RegisterRoutes()
        {
            RegisterRoutes(System.Web.Routing.RouteTable.Routes);
        }

        /// <summary>
        /// Has to be called once (usually in the Global.Application_Start() callback) to register the Ad-hoc Designer controller routes.
        /// </summary>
        public static void RegisterRoutes(RouteCollection routes)
        {
            // The cacheBuster segment is never read by the action; it only changes the URL so that
            // long-lived browser caches are bypassed when its value changes.
            RouteCollectionExtensions.MapRoute(
                routes: routes,
                name: EMBEDDED_RESOURCE_ROUTE_NAME,
                url: "AdhocEmbeddedResource/{cacheBuster}/{contentIdentifier}",
                defaults: new { controller = "SelratecEmbeddedResource", action = "GetFileFromResource" },
                namespaces: new string[] { typeof(SelratecAdhocDesignerController).Namespace });

            // Calling this more than once maps the same route name again, which RouteCollection
            // rejects.
            _hasCalledRegisterRoutes = true;
        }

        /// <summary>
        /// Registers the view engine for the pre-compiled mvc views. Called from Setup().
        /// </summary>
        private static void RegisterPrecompiledMvcViewsEngine()
        {
            var precompiledViewEngine = new RazorGenerator.Mvc.PrecompiledMvcEngine(typeof(AdhocWebDesigner).Assembly);
            // Index 0 gives this engine priority over every engine already registered.
            ViewEngines.Engines.Insert(0, precompiledViewEngine);
            // Lets Razor helpers and layouts resolve the precompiled virtual paths as well.
            VirtualPathFactoryManager.RegisterVirtualPathFactory(precompiledViewEngine);
        }

        /// <summary>
        /// Returns the current instance of the Ad-hoc Designer session manager..
        /// </summary>
        public static IAdhocDesignerSessionManager SessionManager
        {
            get { return _sessionManager; }
        }

        /// <summary>
        /// Use this value to override the ASPX base url. Usually only needed
        /// when your ASPX app is situated groundwards from the remaining MVC project.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        public static string CustomAdhocControllerBaseUrl
        {
            get; set;
        }

        /// <summary>
        /// For debug porpuses only. Will render http pages that will contain all the general JS libs instead
        /// of the minified res.
        /// </summary>
        public static void StartDebugMode()
        {
            // Turning off bundle optimizations makes the bundles render their individual,
            // unminified files.
            AdhocDesignerBaseConfiguration.DebugMode = true;
            BundleTable.EnableOptimizations = false;
        }

        /// <summary>
        /// Called before any designer URL or page is produced, so a missing Setup or RegisterRoutes
        /// call fails with a clear message instead of a routing or null-reference error.
        /// </summary>
        internal static void EnsureValidConfiguration()
        {
            if (!_hasCalledSetup)
            {
                throw new InvalidOperationException("Please call the AdhocDesignerWeb.Setup() before using the Ad-hoc Designer (recommended to be called in your Application_Start() method).");
            }
            if (!_hasCalledRegisterRoutes)
            {
                throw new InvalidOperationException("Please call the AdhocDesignerWeb.RegisterRoutes() before using the Ad-hoc Designer (must be called before registering your own routes).");
            }
        }

        /// <summary>
        /// Gets a URL to the Ad-hoc Designer that will display the project specified by the session.
        /// </summary>
        public static string GetDesignerUrlForSession(IAdhocDesignerSession session)
        {
            EnsureValidConfiguration();

            // The session is registered only if the manager does not already hold its id, so
            // calling this repeatedly for one session is allowed.
            if (SessionManager.GetSession(session.SessionId, null) == null)
            {
                SessionManager.RegisterSession(session);
            }

            // This check comes after registration, so a session can be registered even when no URL
            // can be built.
            if (HttpContext.Current?.Request?.RequestContext == null)
            {
                throw new InvalidOperationException("This method can only be called within a HTTP request context.");
            }

            // Resolved against the global route table, not a collection passed to RegisterRoutes,
            // so this needs a route that matches controller, action and id.
            return new UrlHelper(HttpContext.Current.Request.RequestContext, RouteTable.Routes).RouteUrl(
                new { controller = "SelratecAdhocDesigner", action = "Designer", id = session.SessionId });
        }
    }

    /// <summary>
    /// Settings for the Ad-hoc Designer when Setup is called
    /// </summary>
    public class AdhocWebDesignerSettings
    {
        /// <summary>
        /// The bundle collection to use for registering the Designer's style and script bundles. When you pass <see langword="null"/>
        /// (the default value) the BundleTable.Bundles collection will be used as target collection.
        /// </summary>
        /// <value>
        /// The bundles.
        /// </value>
        public System.Web.Optimization.BundleCollection Bundles { internal get; set;  }

        /// <summary>
        /// The session manager to use. When <see langword="null"/> (the default value), Ad-hoc Designer sessions are stored
        /// in the ASP.NET MemoryCache using a sliding expiration time of 30 minutes.
        /// </summary>
        public IAdhocDesignerSessionManager SessionManager { internal get; set; }

        /// <summary>
        /// Optionally customize the debug logger used by the Ad-hoc Designer. When 
        /// <see langword="null"/> logging is disabled.
        /// </summary>
        public ILlLogger Logger { internal get; set; }

        /// <summary>
        /// The file system directory in which the Ad-hoc Designer will store temporary files (e.g. while rendering a preview).
        /// Please ensure that these files are written to a location that the application can access.
        /// If no value is provided, a subdirectory of Path.GetTempPath() will be used.
        /// </summary>
        public string TempDirectory { get; set; }
    }

    /// <summary>
    /// Specialized session options for the Ad-hoc Designer Web Application.
    /// </summary>
    public class AdhocWebDesignerSessionOptions : AdhocDesignerSessionOptionsBase
    {
        /// <summary>
        /// Gets or sets the optional server side file path for the logo image displayed in the Fluent UI "designer frame".
        /// <br />
        /// If you are interested in placing the logo in the ASPX area, you can additionally use the <c>selratecAdHocDesignerLogoPath</c>
        /// CSS class to override the displayed logo in the frontend, i. e.
        /// <code lang="CSS">
        /// .selratecAdHocDesignerLogoPath {
        ///     background-image: url(path-to-you-logo);
        /// }
        /// </code>
        /// </summary>
        public string DesignerLogoVirtualPath { get; set; }

        /// <summary>
        /// Gets or sets the server side file path for a custom favicon to be displayed in the Designer.
        /// </summary>
        public string FaviconVirtualPath { get; set; }

        /// <inheritdoc/>
        protected override void ValidateCustomOptions()
        {
            // MapPath below needs the current request, so validation fails early outside one.
            if(System.Web.HttpContext.Current == null)
            {
                throw new InvalidOperationException("Rendering the Ad-Hoc Designer outside of a HTTP context is not supported (HtppContext.Current is null).");
            }

            base.ValidateCustomOptions();
            // Both paths are optional; a path that is set but points to no file is rejected here
            // rather than when the page renders.
            if(DesignerLogoVirtualPath != null)
            {
                string logoFilePath = HttpContext.Current.Server.MapPath(DesignerLogoVirtualPath);
                if (!File.Exists(logoFilePath))
                {
                    throw new FileNotFoundException("The specified designer logo file does not exist: " + logoFilePath);
                }
            }

            if (FaviconVirtualPath != null)
            {
                string logoFilePath = HttpContext.Current.Server.MapPath(FaviconVirtualPath);
                if (!File.Exists(logoFilePath))
                {
                    throw new FileNotFoundException("The specified favicon image file does not exist: " + logoFilePath);
                }
            }
        }

        /// <summary>
        /// Specifies whether or not server-side rendering of preview images should be allowed to create SVG (vector based)
        /// preview images where possible (as SVGs have some limitations in e. g. supporting right-to-left and complex script languages,
        /// vertical text or image watermarks, allowed values are <c>true</c> (default) and <c>false</c>).
        /// </summary>
        public bool AllowSvgRendering { get; set; } = true;
    }

    /// <summary>
    /// An internal helper class. Not to be used in user code.
    /// </summary>
    internal class MvcApplication
    {
    }

    /// <summary>
    /// <see cref="System.Web.Mvc.Controller"/> extensions.
    /// </summary>
    public static class ControllerExtensions
    {
        /// <summary>
        /// Redirects to the ad-hoc designer.
        /// </summary>
        /// <param name="controller">The controller returning the result.</param>
        /// <param name="session">The session to display in the designer.</param>
        /// <returns>A <see cref="RedirectResult"/>.</returns>
        public static RedirectResult RedirectToAdhocDesigner(this Controller controller, IAdhocDesignerSession session)
        {
            return new RedirectResult(AdhocWebDesigner.GetDesignerUrlForSession(session));
        }
    }
}
