/*
 * Simplified column types numbered from one, so zero matches no member.
 */
using System.ComponentModel;

namespace evrilix.ListLabel23.AdhocDesign.ObjectModel
{
	[EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
	public enum DbColumnTypes
	{
		String = 1,
		Number = 2,
		DateTime = 3,
		Boolean = 4
	}
}
