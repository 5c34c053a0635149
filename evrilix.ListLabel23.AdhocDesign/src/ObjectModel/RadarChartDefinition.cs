/*
 * Maps a radar chart's subtype to its chart type constant; every named subtype has a mapping.
 */
using System;
using System.ComponentModel;

namespace evrilix.ListLabel23.AdhocDesign.ObjectModel
{
	/// <summary>
	/// Includes specialized definitions for Radar Charts (chart type code "RC").
	/// </summary>
	[EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
	public class RadarChartDefinition : StandardThreeAxisChartDefinition
	{
		public override LlChartType GetLlChartType()
		{
			switch (this.SubType)
			{
				case LineBarAreaChartSubTypes.Simple: return LlChartType.LL_CHARTTYPE_RADAR_SIMPLE;
				case LineBarAreaChartSubTypes.Stacked: return LlChartType.LL_CHARTTYPE_RADAR_STACKED;
				case LineBarAreaChartSubTypes.Relative: return LlChartType.LL_CHARTTYPE_RADAR_RELATIVE;
				case LineBarAreaChartSubTypes.Clustered: return LlChartType.LL_CHARTTYPE_RADAR_CLUSTERED;
				// MultiRow reuses the clustered constant, so these two subtypes produce the same
				// radar chart type.
				case LineBarAreaChartSubTypes.MultiRow: return LlChartType.LL_CHARTTYPE_RADAR_CLUSTERED;
				// Only values outside the five named subtypes reach this case.
				default:
					throw new NotImplementedException("Cannot get LlChartType of RadarChartDefinition for unknown chart subtype: " + this.SubType);
			}
		}
	}
}
