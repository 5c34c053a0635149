/*
 * Tree map chart with a top-N limit and a layout algorithm; only the Simple and MultiRow subtypes
 * map to chart type constants.
 */
using System;
using System.ComponentModel;

namespace evrilix.ListLabel23.AdhocDesign.ObjectModel
{
	/// <summary>
	/// Includes specialized definitions for Tree Map Charts (chart type code "TM").
	/// </summary>
	[EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
	public class TreeMapChartDefinition : StandardThreeAxisChartDefinition
	{

		public int TopNLimit { get; set; }

		public TreeMapAlgorithms Algorithm { get; set; }

		public override LlChartType GetLlChartType()
		{
			switch (this.SubType)
			{
				case LineBarAreaChartSubTypes.Simple:
					return LlChartType.LL_CHARTTYPE_TREEMAP_SIMPLE;
				case LineBarAreaChartSubTypes.MultiRow:
					return LlChartType.LL_CHARTTYPE_TREEMAP_MULTIROW;
				// Stacked, Relative and Clustered have no tree map constant and throw here.
				default:
					throw new NotImplementedException("Cannot get LlChartType of TreeMapChartDefinition for unknown chart subtype: " + this.SubType);
			}
		}
	}
}
