/*
 * Holds the element id a field list control is rendered for; only the constructor sets ID.
 */
using System.ComponentModel;

namespace evrilix.ListLabel23.AdhocDesign.Web.ViewModels
{
    [EditorBrowsable(EditorBrowsableState.Never)]
    [Browsable(false)]
    internal sealed class FieldListControlModel
    {
        public string ID { get; private set; }

        public FieldListControlModel(string elementID)
        {
            ID = elementID;
        }
    }
}
