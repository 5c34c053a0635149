using System.ComponentModel;
using System.ComponentModel.DataAnnotations;

namespace evrilix.ListLabel23.AdhocDesign.ObjectModel
{
	/// <summary>
	/// Value axis. The enum named in the attribute differs from the property's enum type.
	/// </summary>
	[EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
	public class AxisDefinitionY : AxisDefinition
	{
		[EnumDataType(typeof(AggregateFunctions))]
		public ChartAggregateFunctions AggregateFunction { get; set; }
	}
}
