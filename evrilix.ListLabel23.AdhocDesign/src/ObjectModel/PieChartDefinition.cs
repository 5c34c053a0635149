/*
 * Pie chart whose 3D and donut flags choose one of four chart type constants, while the other
 * options leave the type unchanged.
 */
using System.ComponentModel;

namespace evrilix.ListLabel23.AdhocDesign.ObjectModel
{
	/// <summary>
	/// Includes specialized definitions for Pie Charts (chart type code "PC").
	/// </summary>
	[EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
	public class PieChartDefinition : ChartDefinition
	{
		#region Public Properties

		public int MinimumShare { get; set; }

		public int ExplosionDistance { get; set; }

		public bool SegmentLabelPercent { get; set; }

		public bool Enable3D { get; set; }

		public bool EnableDonut { get; set; }
		
		#endregion

		public override LlChartType GetLlChartType()
		{
			// The flags map as follows: 3D with donut gives PIE_ROUND3D, 3D alone gives PIE_ROUND,
			// donut alone gives RING_ROUND, and neither flag gives PIE.
			if (this.Enable3D)
			{
				if (this.EnableDonut)
					return LlChartType.LL_CHARTTYPE_PIE_ROUND3D;
				else
					return LlChartType.LL_CHARTTYPE_PIE_ROUND;
			}
			else if (this.EnableDonut)
				return LlChartType.LL_CHARTTYPE_RING_ROUND;
			else
				return LlChartType.LL_CHARTTYPE_PIE;
		}

	}
}
