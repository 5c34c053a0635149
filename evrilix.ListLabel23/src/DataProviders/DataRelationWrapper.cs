/*
 * Wraps a DataRelation as an ITableRelation, copying its name, both table names taken from the
 * first column on each side, and the key column names.
 */
using System.Data;
using System.Text;

namespace evrilix.ListLabel23.DataProviders
{
	internal class DataRelationWrapper : ITableRelation 
	{
		public string RelationName { get; private set; }

		public string ParentColumnName { get; private set; }

		public string ChildColumnName { get; private set; }

		public string ParentTableName { get; private set; }

		public string ChildTableName { get; private set; }

		public DataRelationWrapper(DataRelation dataRelation)
		{
			this.ParentTableName = dataRelation.ParentColumns[0].Table.TableName;
			this.ChildTableName = dataRelation.ChildColumns[0].Table.TableName;
			this.RelationName = dataRelation.RelationName;
			this.ParentColumnName = JoinColumnNames(dataRelation.ParentColumns);
			this.ChildColumnName = JoinColumnNames(dataRelation.ChildColumns);
		}

		/// <summary>
		/// Joins names with a tab and puts none before the first, so columns Id and Year give
		/// "Id\tYear"; GetParentRow splits on tab and pairs parent and child columns by position.
		/// </summary>
		private string JoinColumnNames(DataColumn[] columns)
		{
			StringBuilder columnNames = new StringBuilder();
			foreach (DataColumn column in columns)
			{
				if (columnNames.Length > 0)
				{
					columnNames.Append('\t');
				}
				columnNames.Append(column.ColumnName);
			}
			return columnNames.ToString();
		}
	}
}
