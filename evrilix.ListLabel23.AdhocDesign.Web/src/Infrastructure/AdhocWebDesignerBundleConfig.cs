using System.Linq;
using System.Web;
using System.Web.Optimization;

namespace evrilix.ListLabel23.AdhocDesign.Web.Infrastructure
{
    /// <summary>
    /// Registers the designer's style bundle and images with the <see cref="StaticFileManager"/>.
    /// </summary>
    internal static class AdhocWebDesignerBundleConfig
    {
        /// <summary>
        /// Content identifier of the designer's style bundle.
        /// </summary>
        public const string StyleBundle = "AdhocDesigner.bundle.css";

        public static void RegisterBundles(BundleCollection bundles)
        {
            bundles.Add(new StyleBundle("~/" + StyleBundle).Include("~/Styles/AdhocDesigner.css"));
            StaticFileManager.Bundles = bundles;
            StaticFileManager.AddFile(StyleBundle, "text/css");
        }

        public static void RegisterImages()
        {
            foreach (var name in typeof(AdhocWebDesignerBundleConfig).Assembly.GetManifestResourceNames().Where(n => n.StartsWith("Images.")))
            {
                StaticFileManager.AddFile(name, MimeMapping.GetMimeMapping(name));
            }
        }
    }
}
