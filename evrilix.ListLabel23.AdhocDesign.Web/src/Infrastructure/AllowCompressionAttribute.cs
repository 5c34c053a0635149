/*
 * Replaces a file answer with its GZip-compressed bytes when the request's Accept-Encoding
 * mentions gzip, in any letter case; other results pass through unchanged.
 */
using System;
using System.IO;
using System.IO.Compression;
using System.Web.Mvc;

namespace evrilix.ListLabel23.AdhocDesign.Web.Infrastructure
{
    /// <summary>
    /// Compresses the action's file answer with GZip if the client accepts it.
    /// </summary>
    public class AllowCompressionAttribute : ActionFilterAttribute
    {
        public override void OnActionExecuted(ActionExecutedContext filterContext)
        {
            string acceptEncoding = filterContext.HttpContext.Request.Headers["Accept-Encoding"];
            if (filterContext.Result is FilePathResult file && acceptEncoding != null && acceptEncoding.IndexOf("gzip", StringComparison.OrdinalIgnoreCase) >= 0)
            {
                using (var compressed = new MemoryStream())
                {
                    // leaveOpen keeps the memory stream usable, and disposing the GZip stream
                    // first writes its last block, which ToArray below needs.
                    using (var gzip = new GZipStream(compressed, CompressionMode.Compress, true))
                    using (var content = File.OpenRead(file.FileName))
                    {
                        content.CopyTo(gzip);
                    }
                    filterContext.Result = new FileContentResult(compressed.ToArray(), file.ContentType);
                }
                // The header is added only when the body was actually replaced.
                filterContext.HttpContext.Response.AppendHeader("Content-Encoding", "gzip");
            }
        }
    }
}
