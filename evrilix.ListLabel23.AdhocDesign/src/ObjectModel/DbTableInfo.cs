namespace evrilix.ListLabel23.AdhocDesign.ObjectModel
{
    using System.ComponentModel;

    /// <summary>
    /// Represents the meta-information about a table, that is available from a <see cref="DataProviders.IDataProvider"/> data source.
    /// </summary>
    /// <remarks>
    /// The tables itself do not contain any metadata by themselfes. For columns definitions and sort orders, see the inherited class <see cref="DbTableInfoWithColumns"/>.
    /// </remarks>    
    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class DbTableInfo
    {
        /// <summary>
        /// Gets the name of the physical table.
        /// </summary>
        /// <value>
        /// The name of the physical table.
        /// </value>
        public string  PhysicalTableName { get; private set; }
        
        /// <summary>
        /// Gets the name of the table.
        /// </summary>
        /// <value>
        /// The name of the table.
        /// </value>
        public string TableName { get; private set; }
        
        /// <summary>
        /// Gets a value indicating whether this table can server as a filtered table.
        /// </summary>
        /// <value>
        /// <c>true</c> if this table can be used as a filter table; otherwise, <c>false</c>.
        /// </value>
        public bool CanFilter { get; internal set; }

        /// <summary>
        /// Internal, so only this library creates base table entries; others build tables by
        /// cloning.
        /// </summary>
        internal DbTableInfo(string tableName, string physicalTableName)
        {
            TableName = tableName;
            PhysicalTableName = physicalTableName;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DbTableInfo"/> class by using another instance for initial values.
        /// </summary>
        /// <param name="tableToClone">the table to clone.</param>
        protected DbTableInfo(DbTableInfo tableToClone)
            : this(tableToClone.TableName, tableToClone.PhysicalTableName)
        {
            // Only CanFilter is copied besides the names, so a column-bearing clone starts with
            // empty lists.
            this.CanFilter = tableToClone.CanFilter;
        }
    }
}
