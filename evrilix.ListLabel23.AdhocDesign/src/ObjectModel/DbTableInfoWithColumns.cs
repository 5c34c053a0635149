namespace evrilix.ListLabel23.AdhocDesign.ObjectModel
{
    using System.Collections.Generic;
    using System.ComponentModel;

    /// <summary>
    /// Contains detailled information about a table which is available from a <see cref="DataProviders.IDataProvider"/> data source.
    /// </summary>
    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public sealed class DbTableInfoWithColumns : DbTableInfo
    {
        /// <summary>
        /// Gets or sets the columns.
        /// </summary>
        /// <value>
        /// The columns.
        /// </value>
        public List<DbTableColumn> Columns { get; set; }

        /// <summary>
        /// Gets or sets the sort descriptors.
        /// </summary>
        /// <value>
        /// The sort descriptors.
        /// </value>
        public List<DbSortDescriptor> SortDescriptors { get; set; }

        /// <summary>
        /// Initializes a new instance of the <see cref="DbTableInfoWithColumns"/> class.
        /// </summary>
        /// <param name="baseInfo">the base information.</param>
        public DbTableInfoWithColumns (DbTableInfo baseInfo) : base(baseInfo)
        {
            // Both lists start empty and are never null, so callers such as TryFindSortDescriptor
            // can search them right away.
            Columns = new List<DbTableColumn> ();
			SortDescriptors = new List<DbSortDescriptor>();
        }
    }
}
