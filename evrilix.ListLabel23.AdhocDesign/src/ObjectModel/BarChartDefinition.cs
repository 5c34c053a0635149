/*
 * Maps a bar chart's subtype and its 3D flag to a chart type constant; each subtype has both a 2D
 * and a 3D form, except MultiRow, which has only a 3D form.
 */
using System;
using System.ComponentModel;

namespace evrilix.ListLabel23.AdhocDesign.ObjectModel
{
	/// <summary>
	/// Includes specialized definitions for Bar Charts (chart type code "BC").
	/// </summary>
	[EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
	public class BarChartDefinition : StandardThreeAxisChartDefinition
	{
		#region Public Properties

		/// <summary>
		/// Selects the 3D variant for every subtype and is required when the subtype is MultiRow.
		/// </summary>
		public bool Enable3D { get; set; }

		#endregion

		#region Base Class Implementation


		public override LlChartType GetLlChartType()
		{
			switch (this.SubType)
			{
				case LineBarAreaChartSubTypes.Simple:
					if (this.Enable3D)
						return LlChartType.LL_CHARTTYPE_BAR_SIMPLE3D;
					else
						return LlChartType.LL_CHARTTYPE_BAR_SIMPLE;
				// With no 2D MultiRow constant, this case throws ArgumentException, not the
				// NotImplementedException used for unknown subtypes, so callers must catch both.
				case LineBarAreaChartSubTypes.MultiRow:
					if (this.Enable3D)
						return LlChartType.LL_CHARTTYPE_BAR_MULTIROW3D;
					else
						throw new ArgumentException("MultiRow subtype is not available for 2D bar chart!");
				case LineBarAreaChartSubTypes.Stacked:
					if (this.Enable3D)
						return LlChartType.LL_CHARTTYPE_BAR_STACKED3D;
					else
						return LlChartType.LL_CHARTTYPE_BAR_STACKED;
				case LineBarAreaChartSubTypes.Relative:
					if (this.Enable3D)
						return LlChartType.LL_CHARTTYPE_BAR_RELATIVE3D;
					else
						return LlChartType.LL_CHARTTYPE_BAR_RELATIVE;
				case LineBarAreaChartSubTypes.Clustered:
					if (this.Enable3D)
						return LlChartType.LL_CHARTTYPE_BAR_CLUSTERED3D;
					else
						return LlChartType.LL_CHARTTYPE_BAR_CLUSTERED;
				// Reached by values outside the five handled subtypes, for example an int cast to
				// the enum.
				default: throw new NotImplementedException("Cannot get LlChartType of BarChartDefinition for unknown chart subtype: " + this.SubType);
			}
		}
		#endregion
	}
}
