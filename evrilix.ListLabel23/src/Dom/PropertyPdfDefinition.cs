
namespace evrilix.ListLabel23.Dom
{
    /// <summary>Class for defining the PDF file to be embedded (similar to the <see href="005_preview/en/elem_pdf.htm%_ctrl=MOU-2%_attr=L-drawing">drawing format PDF</see>).</summary>
    /// <remarks>For a brief introduction of embedding PDF content, see <see cref="PropertyDrawing"/>.</remarks>
    public class PropertyPdfDefinition: DomItem
    {
        /// <summary>Should not be called manually.</summary>
        internal PropertyPdfDefinition(DomItem item)
            : base(item.Parent, item.Handle)
        {
        }

        /// <summary>Definition of a data source for embedding PDF documents.</summary>
        public PropertyPdfSource Source
        {
            get
            {
                // A new wrapper is returned on each access, over the "Source" child.
                return new PropertyPdfSource(GetObject("Source", true));
            }
        }
    }
}
