
namespace evrilix.ListLabel23.Dom
{
    /// <summary>Class for defining the source of the PDF file to be embedded (similar to the <see href="005_preview/en/elem_pdf.htm%_ctrl=MOU-2%_attr=L-drawing">drawing format PDF</see>).</summary>
    /// <remarks>For a brief introduction of embedding PDF content, see <see cref="PropertyDrawing"/>.</remarks>
    public class PropertyPdfSource: DomItem
    {
        /// <summary>Should not be called manually.</summary>
        internal PropertyPdfSource(DomItem item)
            : base(item.Parent, item.Handle)
        {
        }

        /// <summary>Information about the file the PDF was loaded from.</summary>
        public PropertyDrawingFileInfo FileInfo
        {
            get
            {
                // A new wrapper is returned on each access.
                return new PropertyDrawingFileInfo(GetObject("FileInfo", true));
            }
        }

        /// <summary>Display settings of the PDF source.</summary>
        public PropertyDisplay Display
        {
            get
            {
                // A new wrapper is returned on each access.
                return new PropertyDisplay(GetObject("Display", true));
            }
        }

        /// <summary>Determines where the data should be taken from.</summary>
        public string Mode
        {
            get
            {
                // Raw mode string; it decides how Formula is interpreted.
                return GetProperty("Mode");
            }
            set
            {
                SetProperty("Mode", value);
            }
        }

        /// <summary>Formula defining the PDF content, depending on <see cref="Mode"/>.</summary>
        /// <remarks>For more information on the syntax, please see the chapter <a href="005_preview/en/metaschl.htm">Meta-commands, Meta-Variables and Formulas</a>.</remarks>
        public string Formula
        {
            get
            {
                // Formula text whose meaning depends on Mode.
                return GetProperty("Formula");
            }
            set
            {
                SetProperty("Formula", value);
            }
        }

        /// <summary>Specify which PDF pages get embedded.</summary>
        public string PageRange
        {
            get
            {
                // The page range is passed through as text and is not parsed here.
                return GetProperty("PageRange");
            }
            set
            {
                SetProperty("PageRange", value);
            }
        }

        /// <summary>Password for opening the PDF document.</summary>
        public string Password
        {
            get
            {
                // Stored and returned as plain text through the property.
                return GetProperty("Password");
            }
            set
            {
                SetProperty("Password", value);
            }
        }

        /// <summary>Determines whether the PDF is referenced or embedded.</summary>
        public string Embedded
        {
            get
            {
                // Kept as a string rather than a bool.
                return GetProperty("Embedded");
            }
            set
            {
                SetProperty("Embedded", value);
            }
        }

        /// <summary>Determines whether a page break is added.</summary>
        public string Pagebreak
        {
            get
            {
                // The underlying property is "Pagebreak" with a lowercase b.
                return GetProperty("Pagebreak");
            }
            set
            {
                SetProperty("Pagebreak", value);
            }
        }

        /// <summary>Font setting.</summary>
        public string FontMode
        {
            get
            {
                // Raw string pass-through.
                return GetProperty("FontMode");
            }
            set
            {
                SetProperty("FontMode", value);
            }
        }
    }
}
