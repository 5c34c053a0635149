namespace evrilix.ListLabel23.AdhocDesign.ObjectModel
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Linq;

    using evrilix.ListLabel23.AdhocDesign.Utils;

    /// <summary>
    /// Represents the available table informaiton from a <see cref="DataProviders.IDataProvider"/> data source.
    /// </summary>
    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public sealed class DbStructure
    {
        private readonly List<DbTableInfo> _tables = new List<DbTableInfo>();
        private readonly List<DbTableRelation> _relations = new List<DbTableRelation>();
        private readonly IDbStructureAnalyzer _parentAnalyzer;
        /// <summary>
        /// One lock guards both lists, since lazy column loading can run while other requests read
        /// the tables.
        /// </summary>
        private readonly Object _listLock = new Object();

        /// <summary>
        /// Gets the available table .
        /// </summary>
        /// <value>
        /// The available tables.
        /// </value>
        public IList<DbTableInfo> Tables { get { return _tables; } }

        /// <summary>
        /// Gets the available relations.
        /// </summary>
        /// <value>
        /// The available relations.
        /// </value>
        public IList<DbTableRelation> Relations { get { return _relations; }}

        /// <summary>
        /// Initializes a new instance of the <see cref="DbStructure"/> class.
        /// </summary>
        /// <param name="analyzer">the parent analyzer.</param>
        public DbStructure(IDbStructureAnalyzer analyzer)
        {
            _parentAnalyzer = analyzer;
        }

        /// <summary>
        /// Adds the tables to the structure.
        /// </summary>
        /// <param name="tables">the tables.</param>
        public void AddTables(IEnumerable<DbTableInfo> tables)
        {
            lock (_listLock)
            {
                _tables.AddRange(tables);
                // present in sorted format for consistency
                _tables.Sort((f1, f2) => f1.TableName.CompareTo(f2.TableName));
            }
        }

        /// <summary>
        /// Adds the relations to the structure.
        /// </summary>
        /// <param name="relations">the relations.</param>
        public void AddRelations(IEnumerable<DbTableRelation> relations)
        {
            lock (_listLock)
            {
                _relations.AddRange(relations);
            }
        }

        /// <summary>
        /// Gets the table for the specified identifier.
        /// </summary>
        /// <param name="tableIdentifier">The table identifier.</param>
        public DbTableInfo GetTable(string tableIdentifier)
        {
            lock (_listLock)
            {
                // Table lookup ignores case, but column lookup in GetColumnInfo does not.
                return _tables.FirstOrDefault(t => t.TableName.Equals(tableIdentifier, StringComparison.OrdinalIgnoreCase));
            }
        }

        /// <summary>
        /// Gets the table for the specified identifier.
        /// </summary>
        /// <param name="tableIdentifier">The table identifier.</param>       
        public DbTableInfoWithColumns GetTableWithColumns(string tableIdentifier)
        {
            var table = this.GetTable(tableIdentifier);
            if (table == null)
            {
                return null;
            }

            // Tables are replaced by their column-bearing form the first time columns are needed.
            if (table is DbTableInfoWithColumns)
            {
                return table as DbTableInfoWithColumns;
            }

            // column information not loaded already, load now
            var extended = _parentAnalyzer.ExtendTableInfoWithColumns(table);
            lock (_listLock)
            {
                // Another request may already have replaced the table; reuse its entry in that case.
                var index = this._tables.IndexOf(table);
                if (index < 0)
                {
                    return this.GetTable(tableIdentifier) as DbTableInfoWithColumns ?? extended;
                }

                this._tables[index] = extended;
            }

            return extended;
        }

        /// <summary>
        /// Tries the find the internal sort descriptor for a field in a specific direction.
        /// </summary>
        /// <param name="tableIdentifier">the table identifier.</param>
        /// <param name="column">the column in the table.</param>
        /// <param name="ascending">a value indicating whether the sort direction is ascending.</param>
        /// <returns>the expression-based sort field text or <c>null</c> if none was found.</returns>
        public string TryFindSortDescriptor(string tableIdentifier, string column, bool ascending)
        {
            var sortDescriptor = this.GetTableWithColumns(tableIdentifier)?.SortDescriptors.Find(s => s.FieldName.Equals(column, StringComparison.OrdinalIgnoreCase) && s.IsAscending == ascending);
            var internalDescriptor = sortDescriptor?.InternalDescriptor;
            if (internalDescriptor == null)
            {
                return null;
            }

            // Wrapped in single quotes so it can be used as a string literal, e.g. abc becomes
            // 'abc'.
            return String.Format("'{0}'", internalDescriptor);
        }

        /// <summary>
        /// Gets the column information for the <paramref name="tableDotColumn"/>.
        /// </summary>
        /// <param name="tableDotColumn">The table dot column.</param>
        /// <param name="throwIfUnknown">if <c>true</c>, a <see cref="ListLabelException"/> will be thrown if the table or column is unknown.</param>
        /// <returns>The <see cref="DbTableColumn"/> instance for the column or <c>null</c> if it was not found and <paramref name="throwIfUnknown"/> is <c>false</c>.</returns>
        /// <exception cref="ListLabelException">if the table or column was not found and throwIfUnknown is set.</exception>
        /// <exception cref="System.ArgumentException">if the table and column names could not be extracted from the <paramref name="tableDotColumn"/> parameter.</exception>
        public DbTableColumn GetColumnInfo(string tableDotColumn, bool throwIfUnknown)
        {
            // Exactly one dot is required; "dbo.Orders.Id" gives three parts and is rejected.
            string[] parts = tableDotColumn.Split('.');
            if (parts.Length != 2)
            {
                throw new ArgumentException("The specified identifier is not of tha format [Table].[Column]. Value was: " + tableDotColumn);
            }

            var t = this.GetTableWithColumns(parts[0]);
            if (t == null)
            {
                if (throwIfUnknown)
                {
                    throw new ListLabelException("Tried to use unknown table: " + parts[0]);
                }
                
                return null;
            }

            // Column names are matched with case, unlike table names.
            var column = t.Columns.FirstOrDefault(c => c.Name == parts[1]);
            if (column == null)
            {
                if (throwIfUnknown)
                {
                    throw new ListLabelException("Tried to use unknown table column '" + parts[1] + "' from table '" + parts[0] + "'.");
                }               
                
                return null;
            }

            return column;
        }
    }
}
