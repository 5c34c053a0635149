/*
 * Declares as abstract actions the JSON and image endpoints a designer controller must serve, each
 * keyed by a session id; a subclass supplies the bodies. HttpGet and HttpPost decide which verb
 * each action accepts.
 */
using System.ComponentModel;
using System.Web.Mvc;
using evrilix.ListLabel23.AdhocDesign.SessionHandling;
using evrilix.ListLabel23.AdhocDesign.Web.Infrastructure;
using evrilix.ListLabel23.AdhocDesign.Web.ViewModels;

// The AdhocDesigner.Web namespace is not part of the public documented API surface;
// It shall only be used via NuGet, to register the Ad-hoc Designer in an ASP.NET MVC project.

namespace evrilix.ListLabel23.AdhocDesign.Web.Controllers
{
    /// <summary>
    /// Public, yet hidden from IntelliSense and property grids by these attributes.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    [Browsable(false)]
    public abstract class AdhocDesignerControllerBase : Controller, IAdhocDesignerController
    {
        #region User Session Management Functions
        [HttpGet]
        public abstract ContentResult GetProject(string id);

        [HttpGet]
        public abstract ContentResult GetDataStructure(string id);

        [HttpGet]
        public abstract ContentResult GetTableDetails(string id, string tableIdentifier);

        [HttpGet]
        public abstract ContentResult GetServerParameters(string id);

        [HttpPost]
        public abstract ContentResult SaveProject(string id, string json);

        [HttpPost]
        public abstract ContentResult CreatePreviewImage(string id, string json, bool allowSvg);

        /// <summary>
        /// Returns a FileResult, not a ContentResult, because it sends image bytes rather than
        /// JSON.
        /// </summary>
        [HttpGet]
        public abstract FileResult PreviewImage(string id, string imageId, string format);

        [HttpPost]
        public abstract ContentResult CancelCurrentJob(string id);

        [HttpGet]
        public abstract ContentResult TouchSession(string id);

        /// <summary>
        /// Accepts only POST, so a plain GET request cannot trigger it.
        /// </summary>
        [HttpPost]
        public abstract ContentResult CloseSession(string id, int delaySecs);
        #endregion
    }
}
