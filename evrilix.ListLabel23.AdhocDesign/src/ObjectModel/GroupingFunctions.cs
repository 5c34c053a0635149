/*
 * Grouping modes for X axis values; the date groupings start at 100, and zero means no grouping.
 */
using System.ComponentModel;

namespace evrilix.ListLabel23.AdhocDesign.ObjectModel
{
	[EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
	public enum GroupingFunctions
	{
		None = 0,
		Date_ByYear = 100,
		Date_ByQuarter = 101,
		Date_ByDayOfWeek = 102
	}
}
