using evrilix.ListLabel23.Dom;
using System.ComponentModel;
using System.ComponentModel.DataAnnotations;

namespace evrilix.ListLabel23.AdhocDesign.ObjectModel
{
	/// <summary>
	/// Column in a table line. Subclasses add formatting through ApplyOutputFormatter.
	/// </summary>
	[EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
	public abstract class DataColumnDefinition : IContainsUsedIdentifiers
	{
		#region Public Properties

		/// <summary>
		/// "NUM", "TXT", "DT", "BOOL"
		/// </summary>
		public string ColumnType { get; set; }

		/// <summary>
		/// Name of DB table
		/// </summary>
		public string TableName { get; set; }

		/// <summary>
		/// Name of data column
		/// </summary>
		public string ColumnName { get; set; }

		/// <summary>
		/// Caption text for column
		/// </summary>
		public string HeaderColumnName { get; set; }

		/// <summary>
		/// Width of data column
		/// </summary>
		public double Width { get; set; }

		/// <summary>
		/// Horizontal alignment of cell content.
		/// </summary>
		public ParagraphAlignment Alignment { get; set; }

		public bool GroupFooterEnabled { get; set; }
		public FooterColumnDefinition GroupFooter { get; set; }

		public bool TableFooterEnabled { get; set; }
		public FooterColumnDefinition TableFooter { get; set; }

	#endregion

	#region Public Methods

	/// <summary>
	/// The base does nothing. Overrides configure the formatter of the target property.
	/// </summary>
	public virtual void ApplyOutputFormatter(PropertyOutputFormatterBase target, AggregateFunctions? aggregateType)
		{
			// Currency, Percentage, double, etc.
		}
		#endregion

		/// <summary>
		/// Registers the column as "TableName.ColumnName".
		/// </summary>
		public void ExtractUsedIdentifiers(IUsedIdentifierList result)
		{
			result.DefineUsedIdentifier(this.TableName, this.ColumnName);
		}
	}
}
