/*
 * X axis that adds a grouping function, such as grouping dates by year, quarter or weekday.
 */
using System.ComponentModel;
using System.ComponentModel.DataAnnotations;

namespace evrilix.ListLabel23.AdhocDesign.ObjectModel
{
	[EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
	public class AxisDefinitionX : AxisDefinition
	{
		[EnumDataType(typeof(GroupingFunctions))]
		public GroupingFunctions GroupingFunction { get; set; }
	}
}
