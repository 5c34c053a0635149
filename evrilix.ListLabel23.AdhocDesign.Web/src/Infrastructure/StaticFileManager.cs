using System;
using System.Collections.Concurrent;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Web.Optimization;
using System.Web.Routing;

namespace evrilix.ListLabel23.AdhocDesign.Web.Infrastructure
{
    /// <summary>
    /// Serves the designer's static files (images, style bundle) from this assembly's embedded resources. A content
    /// identifier is the file's path below Content/ with dots for slashes, e.g. "Images.exclamation.png".
    /// </summary>
    public static class StaticFileManager
    {
        private static readonly Assembly _assembly = typeof(StaticFileManager).Assembly;
        private static readonly ConcurrentDictionary<string, string> _mimeTypes = new ConcurrentDictionary<string, string>(StringComparer.OrdinalIgnoreCase);

        /// <summary>
        /// The bundles registered by <see cref="AdhocWebDesignerBundleConfig"/>; a bundle is served as its files joined.
        /// </summary>
        internal static BundleCollection Bundles { get; set; }

        /// <summary>
        /// Changes with every build of this assembly, so clients fetch the files again after an update.
        /// </summary>
        public static string GetCurrentCacheBuster()
        {
            return _assembly.ManifestModule.ModuleVersionId.ToString("N").Substring(0, 8);
        }

        internal static string GetContentIdentifier(string path)
        {
            return path.TrimStart('~', '/').Replace('/', '.');
        }

        internal static void AddFile(string contentIdentifier, string mimeType)
        {
            _mimeTypes[contentIdentifier] = mimeType;
        }

        /// <summary>
        /// Returns MIME type and content of a registered file, or two nulls for an unknown identifier.
        /// </summary>
        public static Tuple<string, byte[]> GetFileForContentIdentifier(string contentIdentifier, RequestContext requestContext)
        {
            if (contentIdentifier == null || !_mimeTypes.TryGetValue(contentIdentifier, out string mimeType))
            {
                return Tuple.Create<string, byte[]>(null, null);
            }

            var bundle = Bundles?.GetBundleFor("~/" + contentIdentifier);
            var files = bundle?.IncludedVirtualPaths.Select(GetContentIdentifier) ?? new[] { contentIdentifier };
            using (var content = new MemoryStream())
            {
                foreach (var file in files)
                {
                    using (var stream = _assembly.GetManifestResourceStream(file))
                    {
                        stream.CopyTo(content);
                    }
                }
                return Tuple.Create(mimeType, content.ToArray());
            }
        }
    }
}
