using System;
using System.Collections.Generic;

namespace evrilix.ListLabel23.Web
{
    /// <summary>
    /// Provides data for an event that requests export links.
    /// </summary>
    public class RequestExportLinksEventArgs : EventArgs
    {
        /// <summary>
        /// Gets the links that shall be rendered.
        /// </summary>
        public IList<ViewerExportLink> ExportLinks { get; private set; }

        /// <summary>
        /// Initializes a new instance of the RequestExportLinksEventArgs class.
        /// </summary>
        public RequestExportLinksEventArgs()
        {
            // The list starts empty, so handlers can add links with AddExportLink without creating
            // it.
            ExportLinks = new List<ViewerExportLink>();
        }

        /// <summary>
        /// Adds an export link that shall be rendered.
        /// </summary>
        /// <param name="text">The link's content.</param>
        /// <param name="href">The href property of the generated a element.</param>
        /// <param name="onclick">The onclick property of the generated a element.</param>
        /// <param name="target">The target property of the generated a element.</param>
        /// <returns>the new export link object</returns>
        public ViewerExportLink AddExportLink(string text, string href = null, string onclick = null, string target = null)
        {
            // Only the text is required; href, onclick and target stay null when omitted.
            var l = new ViewerExportLink() { Text = text, Href = href, OnClick = onclick, Target = target };
            ExportLinks.Add(l);
            return l;
        }
    }

    /// <summary>
    /// Represents a custom export link.
    /// </summary>
    public class ViewerExportLink
    {
        public string Text { get; set; }
        public string Href { get; set; }
        public string OnClick { get; set; }
        public string Target { get; set; }

        /// <summary>
        /// Only library code can set Format; links added through AddExportLink leave it null.
        /// </summary>
        public string Format { get; internal set; }
    }
}
