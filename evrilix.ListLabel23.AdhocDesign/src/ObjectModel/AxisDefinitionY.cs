using System.ComponentModel;
using System.ComponentModel.DataAnnotations;

namespace evrilix.ListLabel23.AdhocDesign.ObjectModel
{
	/// <summary>
	/// Value axis. The enum named in the attribute matches the property's enum type.
	/// </summary>
	[EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
	public class AxisDefinitionY : AxisDefinition
	{
		[EnumDataType(typeof(ChartAggregateFunctions))]
		public ChartAggregateFunctions AggregateFunction { get; set; }
	}
}
