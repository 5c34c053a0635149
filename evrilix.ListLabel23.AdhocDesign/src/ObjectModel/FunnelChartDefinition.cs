/*
 * Funnel chart with explosion, label and lighting options; only the direction flag decides which
 * chart type constant is returned.
 */
using System.ComponentModel;

namespace evrilix.ListLabel23.AdhocDesign.ObjectModel
{
	/// <summary>
	/// Includes specialized definitions for Funnel Charts (chart type code "FU").
	/// </summary>
	[EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
	public class FunnelChartDefinition : ChartDefinition
	{
		#region Public Properties

		public int ExplosionDistance { get; set; }

		public bool SegmentLabelPercent { get; set; }

		public bool HorizontalDirection { get; set; }

		public bool UseLightEffect { get; set; }

	#endregion

	#region Base Class Implementation

	public override LlChartType GetLlChartType()
	{
		// A new instance maps to the vertical funnel, since HorizontalDirection starts false.
		if (this.HorizontalDirection)
			return LlChartType.LL_CHARTTYPE_FUNNEL_HORIZONTAL;
		else
			return LlChartType.LL_CHARTTYPE_FUNNEL_VERTICAL;
	#endregion
	}
	}
}
