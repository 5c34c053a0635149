/*
 * Maps an area chart's subtype to its chart type constant, overriding the line chart mapping it
 * inherits along with the axes, rows and identifier collection.
 */
using System;
using System.ComponentModel;

namespace evrilix.ListLabel23.AdhocDesign.ObjectModel
{
	/// <summary>
	/// Includes specialized definitions for Area Charts (chart type code "AC").
	/// </summary>
	[EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
	public class AreaChartDefinition : LineChartDefinition
	{
		#region Base Class Implementation

		public override LlChartType GetLlChartType()
		{
			switch (this.SubType)
			{
				case LineBarAreaChartSubTypes.Simple: return LlChartType.LL_CHARTTYPE_AREA_SIMPLE;
				case LineBarAreaChartSubTypes.Stacked: return LlChartType.LL_CHARTTYPE_AREA_STACKED;
				case LineBarAreaChartSubTypes.Relative: return LlChartType.LL_CHARTTYPE_AREA_RELATIVE;
				// Any other subtype throws, including MultiRow and Clustered, which the line chart
				// base would map differently.
				default: throw new NotImplementedException("Cannot get LlChartType of AreaChartDefinition for unknown chart subtype: " + this.SubType);
			}
		}
		#endregion
	}
}
