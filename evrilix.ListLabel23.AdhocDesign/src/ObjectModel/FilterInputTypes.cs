/*
 * Filter input modes; the numbers do not follow declaration order, since MultiValue is 4 and
 * Manual is 2.
 */
using System.ComponentModel;

namespace evrilix.ListLabel23.AdhocDesign.ObjectModel
{
	[EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
	public enum FilterInputTypes
	{
		Datasource_SingleValue = 1,
		Datasource_MultiValue = 4,
		Manual = 2,
		Range = 3
	}
}
