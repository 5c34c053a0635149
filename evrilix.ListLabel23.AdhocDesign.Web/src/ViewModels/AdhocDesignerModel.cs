using System.ComponentModel;
using evrilix.ListLabel23.AdhocDesign.SessionHandling;

// The AdhocDesigner.Web namespace is not part of the public documented API surface;
// It shall only be used via NuGet, to register the Ad-hoc Designer in an ASP.NET MVC project.

namespace evrilix.ListLabel23.AdhocDesign.Web.ViewModels
{
    /// <summary>
    /// View model handed to the precompiled designer view by the Designer action.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    [Browsable(false)]
    public class AdhocDesignerModel
    {
        public IAdhocDesignerSession DesignerSession { get; set; }

        public string ControllerBaseUrl { get; set; }

        /// <summary>
        /// Contains a "{0}" placeholder for the content identifier, for use with string formatting.
        /// </summary>
        public string EmbeddedResourceUrlTemplate { get; set; }
    }
}
