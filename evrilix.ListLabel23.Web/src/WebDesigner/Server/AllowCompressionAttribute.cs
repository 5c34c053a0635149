using evrilix.ListLabel23.Web.WebDesigner.Client;
using Microsoft.Web.Infrastructure.DynamicModuleHelper;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Net.Http;
using System.Runtime.Caching;
using System.Web;
using System.Web.Http;
using System.Web.Http.Controllers;
using System.Web.Http.Filters;
using System.Web.WebPages;
using evrilix.ListLabel23.Repository;
using evrilix.ListLabel23.Web.WebDesigner.Server;

namespace evrilix.ListLabel23.Web.WebDesigner.Server
{
    /// <summary>
    /// Compresses the response content with GZip if the client accepts it and compression is not disabled.
    /// </summary>
    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class AllowCompressionAttribute : ActionFilterAttribute
    {
        public override void OnActionExecuted(HttpActionExecutedContext actContext)
        {
            // Compression can be switched off globally through WebDesignerConfig, and the response
            // then passes through unchanged.
            if (!WebDesignerConfig.DisableResponseCompression)
            {
                try
                {
                    // Gets the accept encoding header value in a "null safe" way.
                    // First checks if the headers contains an Accept-Encoding header,
                    // and if it exists reads it's value.  If no values were found for
                    // the given header name, returns null.
                    IEnumerable<string> headerValues;
                    // TryGetValues leaves headerValues null when the header is absent, which the
                    // next check handles.
                    actContext.Request.Headers.TryGetValues("Accept-Encoding", out headerValues);

                    // Values are compared whole, so a header sent as one combined string such as
                    // "gzip, deflate" may not match and the response then stays uncompressed.
                    if (headerValues != null && headerValues.Contains("gzip", StringComparer.InvariantCultureIgnoreCase))
                    {
                        // Extracts the response.
                        var content = actContext.Response.Content;
                        // Blocks on .Result to buffer the whole body. A pushed stream such as
                        // LoadItemContent is fully read here before it is compressed.
                        byte[] bytes = content == null ? null : content.ReadAsByteArrayAsync().Result;

                        // Compresses the response bytes.
                        byte[] zlibbedContent = bytes == null ? new byte[0] : CompressGzip(bytes);

                        // Sets the compressed content to the new response.
                        actContext.Response.Content = new ByteArrayContent(zlibbedContent);

                        // Carries over the original content headers (except the length, which now differs).
                        if (content != null)
                        {
                            foreach (var header in content.Headers)
                            {
                                if (!string.Equals(header.Key, "Content-Length", StringComparison.OrdinalIgnoreCase))
                                    actContext.Response.Content.Headers.TryAddWithoutValidation(header.Key, header.Value);
                            }
                        }

                        // Adds the "Content-encoding: gzip" header to the response.
                        actContext.Response.Content.Headers.Add("Content-Encoding", "gzip");
                    }
                }
                catch (Exception)
                {
                    // Empty catch block, we're swallowing exceptions here quite deliberately.
                    // If gzip fails, this shouldn't stop the whole app.
                }
            }

            // Runs whether or not compression happened; any failure above leaves the original
            // response in place.
            base.OnActionExecuted(actContext);
        }

        /// <summary>
        /// Compresses the given stream content using GZip.
        /// </summary>
        static byte[] CompressGzip(byte[] raw)
        {
            using (MemoryStream memory = new MemoryStream())
            {
                // leaveOpen is true so the gzip stream can be disposed, writing out its final
                // block, while memory stays readable for ToArray.
                using (GZipStream gzip = new GZipStream(memory, CompressionMode.Compress, true))
                {
                    gzip.Write(raw, 0, raw.Length);
                }
                return memory.ToArray();
            }
        }
    }
}
