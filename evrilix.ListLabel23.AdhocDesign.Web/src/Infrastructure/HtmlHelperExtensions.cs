/*
 * Builds URLs and markup for the designer's views: static file links that go through the
 * embedded-resource route, and jQuery Mobile anchor buttons.
 */
using System.Web.Mvc;

namespace evrilix.ListLabel23.AdhocDesign.Web
{
    /// <summary>
    /// Helpers the designer views call.
    /// </summary>
    public static class HtmlHelperExtensions
    {
        /// <summary>
        /// URL of a static designer file (path below Content/, e.g. "Images/exclamation.png").
        /// </summary>
        public static string StaticContentUrl(this HtmlHelper html, string path)
        {
            // The path becomes a content identifier, e.g. "~/Images/exclamation.png" gives
            // "Images.exclamation.png". The cache buster changes with each build, so URLs change
            // after an update.
            return new UrlHelper(html.ViewContext.RequestContext).RouteUrl(AdhocWebDesigner.EMBEDDED_RESOURCE_ROUTE_NAME,
                new { cacheBuster = Infrastructure.StaticFileManager.GetCurrentCacheBuster(), contentIdentifier = Infrastructure.StaticFileManager.GetContentIdentifier(path) });
        }

        /// <summary>
        /// A jQuery Mobile link button.
        /// </summary>
        public static MvcHtmlString JqmLinkButton(this HtmlHelper html, string text, string href, string icon, bool inline, bool mini,
            string theme, string id, bool corners, bool shadow, string cssClass)
        {
            var a = new TagBuilder("a");
            a.MergeAttribute("href", string.IsNullOrEmpty(href) ? "#" : href);
            a.MergeAttribute("data-role", "button");
            // An empty or null href becomes "#". The id is left out when null or empty, whereas
            // icon, theme and class are left out only when null, so an empty string for them is
            // still written.
            if (!string.IsNullOrEmpty(id)) a.MergeAttribute("id", id);
            if (icon != null) a.MergeAttribute("data-icon", icon);
            if (theme != null) a.MergeAttribute("data-theme", theme);
            if (cssClass != null) a.AddCssClass(cssClass);
            // Lowercased because bool.ToString gives "True" and "False".
            a.MergeAttribute("data-inline", inline.ToString().ToLowerInvariant());
            a.MergeAttribute("data-mini", mini.ToString().ToLowerInvariant());
            a.MergeAttribute("data-corners", corners.ToString().ToLowerInvariant());
            a.MergeAttribute("data-shadow", shadow.ToString().ToLowerInvariant());
            // SetInnerText HTML-encodes the text, so markup in it is shown as characters.
            a.SetInnerText(text);
            return MvcHtmlString.Create(a.ToString());
        }
    }
}
