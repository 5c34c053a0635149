using System.Collections.Generic;
using System.ComponentModel;

namespace evrilix.ListLabel23.AdhocDesign.ObjectModel
{
	/// <summary>
	/// One table row layout. It starts with an empty column list.
	/// </summary>
	[EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
	public class TableLine
	{

		/// <summary>
		/// Contains all columns with source data or fixed value for the line.
		/// </summary>
		public List<DataColumnDefinition> ColumnDefinitions { get; set; }

	public TableLine()
		{
			this.ColumnDefinitions = new List<DataColumnDefinition>();
}
	}
}
