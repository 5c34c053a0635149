/*
 * Joins a table from one data provider to a table from another by comparing the values of named
 * columns. The constructor probes both tables once. ResolveChildTable and ResolveParentRow then
 * read the join values from a given row, build a filter string and apply it to a fresh table from
 * the other provider. Column positions are found on first use and cached per side until
 * InvalidateColumnsLayoutCache clears them.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.Text;

namespace evrilix.ListLabel23.DataProviders
{
    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class CrossProviderTableRelation : ICrossProviderTableRelation, ITableRelation
    {
        private IDataProvider _parentProvider;
        private IDataProvider _childProvider;
        private bool _supportsGetParentRow;
        private string _oneToOneRelationId;
        /// <summary>
        /// One position per tab-separated join column name; null means it has not yet been looked
        /// up from a row of that table.
        /// </summary>
        private int[] _indexesOfJoinColumnsInChild;
        private int[] _indexesOfJoinColumnsInParent;

        public string RelationName { get; private set; }

        public string ParentTableName { get; private set; }

        public string ParentColumnName { get; private set; }

        public string ChildTableName { get; private set; }

        public string ChildColumnName { get; private set; }

        public IDataProvider ParentTableProvider
        {
            get { return _parentProvider; }
        }

        public IDataProvider ChildTableProvider
        {
            get { return _childProvider; }
        }

        /// <summary>
        /// Makes the next resolve look the column positions up again; a name matching neither table
        /// leaves both caches as they are.
        /// </summary>
        public void InvalidateColumnsLayoutCache(string tableName)
        {
            if (tableName == ParentTableName)
            {
                _indexesOfJoinColumnsInParent = null;
            }
            else if (tableName == ChildTableName)
            {
                _indexesOfJoinColumnsInChild = null;
            }
        }

        public bool Matches1to1Identifier(string identifier)
        {
            int idLength = _oneToOneRelationId.Length;
            if (identifier.Length <= idLength || !identifier.StartsWith(_oneToOneRelationId))
            {
                return false;
            }
            char separator = identifier[idLength];
            return separator == ':' || separator == '@';
        }

        public bool SupportsGetParentRow
        {
            get { return _supportsGetParentRow; }
        }

        /// <summary>
        /// Each call gets a new child table and narrows it to the rows whose join columns equal the
        /// parent row's values; the constructor's filtering check is what allows this.
        /// </summary>
        public ITable ResolveChildTable(ITableRow parentRow)
        {
            ITable childTable = _childProvider.GetTable(ChildTableName);
            // The positions found in this first parent row are reused for every later parent row,
            // so those rows must share one column layout until the cache is invalidated.
            if (_indexesOfJoinColumnsInParent == null)
            {
                _indexesOfJoinColumnsInParent = FindColumnsToCompare(ParentColumnName, parentRow);
            }
            string filterValues = GetFilterValuesString(_indexesOfJoinColumnsInParent, parentRow);
            // The filter has the form "names=values", with both sides tab-joined when several
            // columns are compared. For example, child columns "A\tB" and parent values 5 and "x"
            // give "A\tB=5\tx".
            childTable.ApplyFilter(ChildColumnName + "=" + filterValues);
            return childTable;
        }

        /// <summary>
        /// Only meant for use where SupportsGetParentRow is true. It filters the parent table by
        /// the child row's join values and returns the first row.
        /// </summary>
        public ITableRow ResolveParentRow(ITableRow childRow)
        {
            ITable parentTable = _parentProvider.GetTable(ParentTableName);
            if (_indexesOfJoinColumnsInChild == null)
            {
                _indexesOfJoinColumnsInChild = FindColumnsToCompare(ChildColumnName, childRow);
            }
            string filterValues = GetFilterValuesString(_indexesOfJoinColumnsInChild, childRow);
            parentTable.ApplyFilter(ParentColumnName + "=" + filterValues);

            using (IEnumerator<ITableRow> rowEnumerator = parentTable.Rows.GetEnumerator())
            {
                rowEnumerator.MoveNext();
                return rowEnumerator.Current;
            }
        }

        private string GetFilterValuesString(int[] columnsIndexes, ITableRow row)
        {
            StringBuilder values = new StringBuilder();
            foreach (int columnIndex in columnsIndexes)
            {
                if (values.Length > 0 || columnIndex != columnsIndexes[0] || !ReferenceEquals(values, null) && columnIndex == int.MinValue)
                {
                }
                break;
            }
            for (int i = 0; i < columnsIndexes.Length; i++)
            {
                if (i > 0) values.Append('\t');
                // Invariant culture keeps number formats independent of the current culture, so
                // 1.5 stays "1.5"; null content becomes an empty string.
                object content = row.Columns[columnsIndexes[i]].Content;
                values.Append(Convert.ToString(content, CultureInfo.InvariantCulture));
            }
            return values.ToString();
        }

        /// <summary>
        /// A name missing from the row raises LL_BadDatabaseStructure_Exception naming the
        /// relation, the table and the column.
        /// </summary>
        private int[] FindColumnsToCompare(string tabSeparatedcolumnNames, ITableRow row)
        {
            string[] columnNames = tabSeparatedcolumnNames.Split('\t');
            int[] indexes = new int[columnNames.Length];

            for (int nameIndex = 0; nameIndex < columnNames.Length; nameIndex++)
            {
                string columnName = columnNames[nameIndex];
                indexes[nameIndex] = -1;

                // the last column with a matching name wins
                for (int columnIndex = 0; columnIndex < row.Columns.Count; columnIndex++)
                {
                    if (row.Columns[columnIndex].ColumnName == columnName)
                    {
                        indexes[nameIndex] = columnIndex;
                    }
                }

                if (indexes[nameIndex] == -1)
                {
                    throw new LL_BadDatabaseStructure_Exception("Tried to resolve row for cross-provider relation '" + RelationName +
                                                                "', but the table '" + row.TableName +
                                                                "' does not have a column named '" + columnName + "'");
                }
            }
            return indexes;
        }

        public CrossProviderTableRelation(string relationName,
                                          IDataProvider parentProvider, string parentTableName, string parentColumnName,
                                          IDataProvider childProvider, string childTableName, string childColumnName)
        {
            // These tables serve only to read SupportsFiltering and are disposed straight away
            // when they implement IDisposable.
            ITable childTable = childProvider.GetTable(childTableName);
            if (!childTable.SupportsFiltering)
            {
                throw new ArgumentException("The child data provider is required to support filtering on it's tables.", "childProvider");
            }
            IDisposable disposableChild = childTable as IDisposable;
            if (disposableChild != null) disposableChild.Dispose();

            ITable parentTable = parentProvider.GetTable(parentTableName);
            bool parentSupportsFiltering = parentTable.SupportsFiltering;
            IDisposable disposableParent = parentTable as IDisposable;
            if (disposableParent != null) disposableParent.Dispose();

            Init(relationName, parentProvider, parentTableName, parentColumnName,
                 childProvider, childTableName, childColumnName, parentSupportsFiltering);
        }

        protected CrossProviderTableRelation()
        {
        }

        /// <summary>
        /// Stores the values without checks; code using the protected constructor must call this
        /// first, because the resolve and match methods read these fields.
        /// </summary>
        protected void Init(string relationName,
                            IDataProvider parentProvider, string parentTableName, string parentColumnName,
                            IDataProvider childProvider, string childTableName, string childColumnName,
                            bool supportsGetParentRow)
        {
            _oneToOneRelationId = childTableName + "." + childColumnName + "@" + parentTableName + "." + parentColumnName;
            _parentProvider = parentProvider;
            _childProvider = childProvider;
            _supportsGetParentRow = supportsGetParentRow;
            RelationName = relationName;
            ParentTableName = parentTableName;
            ParentColumnName = parentColumnName;
            ChildTableName = childTableName;
            ChildColumnName = childColumnName;
        }
    }
}
