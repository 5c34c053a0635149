/*
 * Footer aggregates, numbered from one; Count stops numeric columns from applying their number
 * formatting.
 */
using System.ComponentModel;

namespace evrilix.ListLabel23.AdhocDesign.ObjectModel
{
	[EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
	public enum AggregateFunctions
	{
		Avg = 1,
		Count = 2,
		Maximum = 3,
		Median = 4,
		Minimum = 5,
		StdDeviation = 6,
		Sum = 7,
		Variance = 8
	}
}
