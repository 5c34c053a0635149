namespace evrilix.ListLabel23.AdhocDesign.ObjectModel
{
    using System.ComponentModel;

    /// <summary>
    /// Describes the path of a table that has been added to the report, as defined by its outer join paths to the root table.
    /// </summary>
    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public sealed class TablePathElement : IContainsUsedIdentifiers
    {
        /// <summary>
        /// The table that was included in the query.
        /// </summary>
        public string DbTable;

        /// <summary>
        /// The outer join-relation that introduced the current table to the report.
        /// </summary>
        public TablePathElement ParentTable;

        /// <summary>
        /// The relation from the <see cref="ParentTable"/> to the current table.
        /// </summary>
        public string RelationFromParent;

        /// <summary>
        /// Initializes a new instance of the <see cref="TablePathElement"/> class.
        /// </summary>
        /// <param name="table">The table.</param>
        /// <param name="parent">The parent.</param>
        /// <param name="usedRelation">The used relation.</param>
        public TablePathElement(string table, TablePathElement parent, string usedRelation)
        {
            this.DbTable = table;
            this.ParentTable = parent;
            this.RelationFromParent = usedRelation;
        }

        /// <summary>
        /// Analyzes a source path of an ll report field and creates a path object model for it.
        /// </summary>
        /// <param name="path">the source path.</param>
        /// <returns>the path object model.</returns>
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public static TablePathElement CreateFromSourceTablePath(string path)
        {
            // Each segment has the form "Table(Relation)"; empty segments, such as from a trailing
            // ';', are skipped.
            var tables = path.Split(';');
            TablePathElement t = null;
            for (int i = 0; i < tables.Length; i++)
            {
                var table = tables[i];
                if (table.Length == 0)
                {
                    continue;
                }

                // A segment without '(' makes IndexOf return -1 and Substring throw.
                var tableName = table.Substring(0, table.IndexOf('('));
                // Takes the text between '(' and the last character; for "Orders(CustOrders)" this
                // gives "CustOrders".
                var relationName = table.Substring(tableName.Length + 1, table.Length - tableName.Length - 2);
                t = new TablePathElement(tableName, t, relationName);
            }

            // Returns the last table in the path, with earlier tables as parents; an empty path
            // returns null.
            return t;
        }

        /// <summary>
        /// Extracts the referenced identifiers.
        /// </summary>
        /// <param name="result">the result.</param>
        public void ExtractUsedIdentifiers(IUsedIdentifierList result)
        {
            // Registers the whole chain up to the root, so all joined tables count as used.
            result.DefineUsedTable(this.DbTable);
            if (this.ParentTable != null)
            {
                this.ParentTable.ExtractUsedIdentifiers(result);
            }
        }
    }
}
