using System.ComponentModel;

// The AdhocDesigner.Web namespace is not part of the public documented API surface;
// It shall only be used via NuGet, to register the Ad-hoc Designer in an ASP.NET MVC project.

namespace evrilix.ListLabel23.AdhocDesign.Web.ViewModels
{
    /// <summary>
    /// View model exposing the id of the element the view works on.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    [Browsable(false)]
    public class EditColumnLayoutModel
    {
        public string ElementID { get; set; }
    }
}
