using System.ComponentModel;
using System.ComponentModel.DataAnnotations;

namespace evrilix.ListLabel23.AdhocDesign.ObjectModel
{
	/// <summary>
	/// One data series of a row-based chart.
	/// </summary>
	[EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
	public class RowDefinition : IContainsUsedIdentifiers
	{

		/// <summary>
		/// User defined label for row
		/// </summary>
		public string Caption { get; set; }

		/// <summary>
		/// Data content of row
		/// </summary>
		public string Content { get; set; }

		/// <summary>
		/// Aggregat function to summarize the data content in this row the depicted data point level.
		/// </summary>
		[EnumDataType(typeof(ChartAggregateFunctions))]
		public ChartAggregateFunctions Aggregate { get; set; }

		/// <summary>
		/// Content is treated as an already qualified identifier and passed through as is.
		/// </summary>
		public void ExtractUsedIdentifiers(IUsedIdentifierList result)
		{
			result.DefineUsedIdentifier(Content);
		}
	}
}
