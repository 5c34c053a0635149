using System.Collections.Generic;
using System.ComponentModel;

namespace evrilix.ListLabel23.AdhocDesign.ObjectModel
{
	/// <summary>
	/// Wrapper for a simple table with rows, sorting, grouping and single table filter.
	/// </summary>
	[EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
	public class SimpleTable : IContainsUsedIdentifiers
	{
		/// <summary>
		/// Creates empty lines and sorts. GroupColumnTransforms and AutoFilterDefinitions stay
		/// null.
		/// </summary>
		public SimpleTable()
		{
			this.DataLines = new List<TableLine>(0);
			this.SortDescriptors = new List<DbSortDescriptor>();
		}

		#region Public Properties

		/// <summary>
		/// Lines of table with column definitions.
		/// </summary>
		public List<TableLine> DataLines { get; set; }

		/// <summary>
		/// Name of database column to use for grouping (optional).
		/// </summary>
		public string GroupColumn { get; set; }

		/// <summary>
		/// Value transformations for group column (optional).
		/// </summary>
		public List<ValueTransformingFormula> GroupColumnTransforms { get; set; }

		/// <summary>
		/// Source DB tables to inner join for getting the data.
		/// </summary>
		public string SourceTablePath { get; set; }

		/// <summary>
		/// Sorting descriptors to sort resulting data row.
		/// </summary>
		public List<DbSortDescriptor> SortDescriptors { get; set; }

		public List<AutoFilterDefinition> AutoFilterDefinitions { get; set; }

		#endregion

		/// <summary>
		/// Applies the transforms in list order, each one to the previous result. With no
		/// transforms, the raw group column is returned.
		/// </summary>
		public string GetTransformedGroupColumn()
		{
			if (this.GroupColumnTransforms == null)
				return this.GroupColumn;

			var result = this.GroupColumn;
			foreach (var f in this.GroupColumnTransforms)
			{
				result = f.TransformValue(result);
			}
			return result;
		}


		/// <summary>
		/// GroupColumn is registered even when null. DataLines, each line's ColumnDefinitions, and
		/// SortDescriptors must be non-null or this throws. AutoFilterDefinitions may be null.
		/// </summary>
		public void ExtractUsedIdentifiers(IUsedIdentifierList result)
		{
			TablePathElement.CreateFromSourceTablePath(this.SourceTablePath).ExtractUsedIdentifiers(result);

			result.DefineUsedIdentifier(this.GroupColumn);

			foreach (var l in this.DataLines)
			{
				foreach (var c in l.ColumnDefinitions)
				{
					c.ExtractUsedIdentifiers(result);
				}
			}

			foreach (var s in this.SortDescriptors)
			{
				s.ExtractUsedIdentifiers(result);
			}

			if (this.AutoFilterDefinitions != null)
			{
				foreach (var f in this.AutoFilterDefinitions)
				{
					f.ExtractUsedIdentifiers(result);
				}
			}
		}
	}
}
