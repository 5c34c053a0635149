using System;
using System.Web;
using System.Web.Http;
using System.Web.Routing;

namespace evrilix.ListLabel23.Web
{
    /// <summary>
    /// Static setup for the HTML5 viewer: route registration and the engine-request event shared by
    /// all viewer requests.
    /// </summary>
    public static class Html5ViewerConfig
    {
        internal static string RoutePrefix { get; set; }

        private static bool _hasRoutesRegistered;

        /// <summary>
        /// An event to participate in a List &amp; Label object's lifecycle.
        /// Use this event to create a new List &amp; Label object, handle export files, ...
        /// </summary>
        public static event EventHandler<ListLabelRequestEventArgs> OnListLabelRequest;

        static Html5ViewerConfig()
        {
            // The static constructor wires the controller event to this class once, so every
            // viewer request is routed to OnListLabelRequest.
            Html5ViewerController.OnListLabelRequest += Html5ViewerController_OnListLabelRequest;
        }

        internal static void Html5ViewerController_OnListLabelRequest(object sender, ListLabelRequestEventArgs e)
        {
            if (OnListLabelRequest != null)
            { 
                OnListLabelRequest(sender, e);
            }
            else
            {
                // The viewer cannot create a report engine by itself, so a missing handler is an
                // error rather than a silent no-op.
                throw new InvalidOperationException("OnListLabelRequest handler not set!");
            }
        }

        public static void RegisterRoutes(RouteCollection routes, string routePrefix = "cmbtapi", string routeName = "ActionApi")
        {
            RoutePrefix = routePrefix;

            // The route template is prefix/controller/action/id with id optional; with the default
            // prefix a request looks like cmbtapi/controller/action.
            routes.MapHttpRoute(
                name: routeName,
                routeTemplate: routePrefix + "/{controller}/{action}/{id}",
                defaults: new { id = RouteParameter.Optional });

            // Set only after MapHttpRoute returns, so a failed mapping leaves the viewer
            // unconfigured.
            _hasRoutesRegistered = true;
        }

        internal static void EnsureIsConfigured()
        {
            if (!_hasRoutesRegistered)
                throw new InvalidOperationException("Html5ViewerConfig.RegisterRoutes() needs to be called (usually on application startup) before the Html5Viewer can be used!");
        }

        private static ILlLogger _logger;

        /// <summary>
        /// Gets or sets the ILlLogger that is assigned to List &amp; Label objects that are created within the HTML5 control. The default value is LoggingHelper.LlCoreDebugOutputLogger (debug output at runtime).
        /// </summary>
        internal static ILlLogger Logger
        {
            // When no logger is set, or it is set to null, the debug output logger is returned.
            get => _logger ?? LoggingHelper.LlCoreDebugOutputLogger;
            set => _logger = value;
        }
    }
}
