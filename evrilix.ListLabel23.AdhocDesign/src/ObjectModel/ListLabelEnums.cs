/*
 * Enumerations for page numbering, page object placement, paragraph alignment, numeric column
 * formats, chart subtypes and tree map layout, each marked EditorBrowsable Never and Browsable
 * false, which hides it from IntelliSense and property grids.
 */
using System.ComponentModel;

namespace evrilix.ListLabel23.AdhocDesign.ObjectModel
{
    [EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
    public enum PageNumberFormatTypes
    {
        Default = 0,
        Format_X_Slash_N = 1,
        Format_Page_X_Of_N = 2,
        Format_X = 3,
        Format_Page_X = 4
    }

    [EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
    public enum PageObjectPosition
    {
        None = 0,
        Default = 1,
        TopLeft = 2,
        TopCenter = 3,
        TopRight = 4,
        BottomLeft = 5,
        BottomCenter = 6,
        BottomRight = 7
    }

    [EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
    public enum ParagraphAlignment
    {
        Left = 0,
        Center = 1,
        Right = 2,
        Full = 3
    }

    [EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
    public enum NumericColumnFormats
    {
        Numeric = 0,
        Currency = 1,
        Percentage = 2
    }

    [EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
    public enum LineBarAreaChartSubTypes
    {
        /// <summary>
        /// Numbering starts at 1, so MultiRow is 2, Stacked 3, Relative 4 and Clustered 5, and
        /// default(LineBarAreaChartSubTypes), which is 0, names no member.
        /// </summary>
        Simple = 1,
        MultiRow,
        Stacked,
        Relative,
        Clustered,
    }

    [EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
    public enum TreeMapAlgorithms
    {
        Slices = 0,
        /// <summary>
        /// The value 1 is skipped, so casting 1 gives an unnamed value.
        /// </summary>
        Squares = 2
    }
}
