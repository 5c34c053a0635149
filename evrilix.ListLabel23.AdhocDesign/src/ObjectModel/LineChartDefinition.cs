/*
 * Maps a line chart's subtype to its chart type constant; the area chart definition derives from
 * this class and replaces this mapping with its own.
 */
using System;
using System.ComponentModel;

namespace evrilix.ListLabel23.AdhocDesign.ObjectModel
{
	/// <summary>
	/// Includes specialized definitions for Line Charts (chart type code "LC").
	/// </summary>
	[EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
	public class LineChartDefinition : StandardThreeAxisChartDefinition
	{
		public override LlChartType GetLlChartType()
		{
			switch (this.SubType)
			{
				case LineBarAreaChartSubTypes.Simple: return LlChartType.LL_CHARTTYPE_LINE;
				case LineBarAreaChartSubTypes.MultiRow: return LlChartType.LL_CHARTTYPE_LINE_MULTIROW;
				case LineBarAreaChartSubTypes.Stacked: return LlChartType.LL_CHARTTYPE_LINE_STACKED;
				case LineBarAreaChartSubTypes.Relative: return LlChartType.LL_CHARTTYPE_LINE_RELATIVE;
				// Clustered has no line chart constant, so it ends here along with any value
				// outside the enum.
				default: throw new NotImplementedException("Cannot get LlChartType of LineChartDefinition for unknown chart subtype: " + this.SubType);
			}
		}
	}
}
