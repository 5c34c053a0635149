/*
 * Footer cell setting that holds one aggregate; because that enum starts at one, a new instance
 * holds no named aggregate.
 */
using System.ComponentModel;
using System.ComponentModel.DataAnnotations;

namespace evrilix.ListLabel23.AdhocDesign.ObjectModel
{
	[EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
	public class FooterColumnDefinition
	{
		[EnumDataType(typeof(AggregateFunctions))]
		public AggregateFunctions Aggregate { get; set; }
	}
}
