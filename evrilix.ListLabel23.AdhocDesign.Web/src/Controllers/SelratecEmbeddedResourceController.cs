using System;
using System.ComponentModel;
using System.Web;
using System.Web.Mvc;
using System.Web.UI;
using evrilix.ListLabel23.AdhocDesign.Web.Infrastructure;

// The AdhocDesigner.Web namespace is not part of the public documented API surface;
// It shall only be used via NuGet, to register the Ad-hoc Designer in an ASP.NET MVC project.

namespace evrilix.ListLabel23.AdhocDesign.Web.Controllers
{
    [EditorBrowsable(EditorBrowsableState.Never)]
    [Browsable(false)]
    public class SelratecEmbeddedResourceController : Controller
    {
        /// <summary>
        /// StaticFileManager returns the MIME type and content together as a tuple.
        /// </summary>
        public ActionResult GetFileFromResource(string contentIdentifier)
        {
            var data = StaticFileManager.GetFileForContentIdentifier(contentIdentifier, this.Request.RequestContext);
            byte[] content = data.Item2;
            string mimeType = data.Item1;

            // A null content value means the identifier is unknown.
            if (content == null)
                return this.HttpNotFound();

            // Resources are cached publicly for 31 days; the cache-busting URL segment is what
            // makes clients fetch new content.
            Response.Cache.SetExpires(DateTime.Now.AddDays(31));
            Response.Cache.SetCacheability(HttpCacheability.Public);
            return new FileContentResult(content, mimeType);
        }
    }
}
