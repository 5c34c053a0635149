using System.ComponentModel;

namespace evrilix.ListLabel23.AdhocDesign.ObjectModel
{
	/// <summary>
	/// Plain record of one parent-to-child column link between two tables. The constructor stores
	/// all five names as given, with no validation or null check.
	/// </summary>
	[EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
	public sealed class DbTableRelation
	{

		/// <summary>
		/// Relation name (user defined).
		/// </summary>
		public string RelationName { get; set; }

		/// <summary>
		/// Name of parent table.
		/// </summary>
		public string ParentTable { get; set; }

		/// <summary>
		/// Name of parent column.
		/// </summary>
		public string ParentColumn { get; set; }

		/// <summary>
		/// Name of child table.
		/// </summary>
		public string ChildTable { get; set; }

		/// <summary>
		/// Name of child column.
		/// </summary>
		public string ChildColumn { get; set; }

		/// <summary>
		/// Argument order is parent table, parent column, child table, child column, so swapping a
		/// pair silently reverses the relation.
		/// </summary>
		public DbTableRelation(string relationName, string parentTable, string parentColumn, string childTable, string childColumn)
		{
			RelationName = relationName;
			ParentTable = parentTable;
			ParentColumn = parentColumn;
			ChildTable = childTable;
			ChildColumn = childColumn;
		}
	}
}
