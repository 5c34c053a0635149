/*
 * The actions the browser designer calls. Each takes an id first, and all answer with content
 * except PreviewImage, which returns a file.
 */
using System.Web.Mvc;

namespace evrilix.ListLabel23.AdhocDesign.Web.Infrastructure
{
    /// <summary>
    /// The HTTP actions the browser-side designer calls on its controller.
    /// </summary>
    public interface IAdhocDesignerController
    {
        ContentResult GetProject(string id);
        ContentResult GetDataStructure(string id);
        ContentResult GetTableDetails(string id, string tableIdentifier);
        ContentResult GetServerParameters(string id);
        /// <summary>
        /// SaveProject and CreatePreviewImage take the project as a JSON string rather than a bound
        /// object.
        /// </summary>
        ContentResult SaveProject(string id, string json);
        ContentResult CreatePreviewImage(string id, string json, bool allowSvg);
        FileResult PreviewImage(string id, string imageId, string format);
        ContentResult CancelCurrentJob(string id);
        ContentResult TouchSession(string id);
        ContentResult CloseSession(string id, int delaySecs);
    }
}
