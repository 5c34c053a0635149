/*
 * Three-axis chart base that adds the subtype which the line, area, bar, radar and tree map
 * definitions switch on to pick a chart type.
 */
using System.ComponentModel;
using System.ComponentModel.DataAnnotations;

namespace evrilix.ListLabel23.AdhocDesign.ObjectModel
{
	[EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
	public abstract class StandardThreeAxisChartDefinition : ThreeAxisChartDefinitionBase
	{
		/// <summary>
		/// Param1: Line, Area, Bar Chart
		/// </summary>
		[EnumDataType(typeof(LineBarAreaChartSubTypes))]
		public LineBarAreaChartSubTypes SubType { get; set; }
	}
}
