/*
 * Style categories that designs apply fonts to, from the title and table lines to the page footer.
 */
using System.ComponentModel;

namespace evrilix.ListLabel23.AdhocDesign.Designs
{
	[EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
	public enum StyleTypes
	{
		Title = 0,
		TableHeader = 1,
		TableFooter = 2,
		TableDataLine = 3,
		TableGroupHeader = 4,
		TableGroupFooter = 5,
		PageFooter = 6
	}
}
