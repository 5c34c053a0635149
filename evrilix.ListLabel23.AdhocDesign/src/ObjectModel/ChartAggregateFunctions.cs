/*
 * Aggregates for chart value axes and rows; unlike AggregateFunctions they start at zero, so an
 * unset aggregate means Count.
 */
using System.ComponentModel;

namespace evrilix.ListLabel23.AdhocDesign.ObjectModel
{
	[EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
	public enum ChartAggregateFunctions
	{
		Count = 0,
		DistinctCount = 1,
		Sum = 2,
		First = 3,
		ArithmeticAverage = 4,
		GeometricAverage = 5,
		Median = 6,
		Mode = 7,
		Maximum = 8,
		Minimum = 9,
		Variance = 10,
		StdDeviation = 11
	}
}
