using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using System.Runtime.InteropServices;
using LitJson;

namespace evrilix.ListLabel23.DataProviders
{
    /// <summary>
    /// An interface to support <see cref="LlExtAdvancedFilter"/>
    /// </summary>
    public interface IAdvancedFiltering
    {
        /// <summary>
        /// Applies the given filter with given parameters.
        /// </summary>
        /// <param name="filter">The filter string</param>
        /// <param name="parameters">The parameters for the filter</param>
        void ApplyAdvancedFilter(string filter, Object[] parameters);

        /// <summary>
        /// Translates the filter syntax.
        /// </summary>
        /// <param name="part">The part.</param>
        /// <param name="name">The name.</param>
        /// <param name="argumentCount">The argument count.</param>
        /// <param name="arguments">The arguments.</param>
        /// <returns>Returns an object</returns>
        object TranslateFilterSyntax(LlExpressionPart part, ref object name, int argumentCount, object[] arguments);
    }

    /// <summary>
    /// This interface is needed if the data provider wants to get into the pivot table handling (i.e. show filters for removed columns or rows)
    /// </summary>
    public interface IAdvancedFilteringWithTemporaryFilterSupport : IAdvancedFiltering
    {
        /// <summary>
        /// Sets the filter to be one-time use.
        /// </summary>
        /// <param name="filterIsTemporary">if set to <c>true</c> then [filter is temporary].</param>
        void SetFilterIsTemporary(bool filterIsTemporary);
    }

    /// <summary>
    /// Interface to allow data providers to handle used identifiers
    /// </summary>
	public interface ICanHandleUsedIdentifiers
	{
        /// <summary>
        /// Sets the used identifiers.
        /// </summary>
        /// <param name="identifiers">The identifiers.</param>
		void SetUsedIdentifiers(ReadOnlyCollection<string> identifiers);
	}

    /// <summary>
    /// Interface to allow data providers to handle used relations
    /// </summary>
    public interface ICanHandleUsedRelations
    {
        /// <summary>
        /// Sets the used relations.
        /// </summary>
        /// <param name="relations">The relations.</param>
        void SetUsedRelations(ReadOnlyCollection<string> relations);
    }

    /// <summary>
    /// Interface for dataproviders that implement cross table relations, i.e. relations from spanning multiple data providers
    /// </summary>
    public interface ICrossProviderTableRelation : ITableRelation
    {
        /// <summary>
        /// Does the child table provider support GetParentRow called from the parent table provider?
        /// </summary>
        bool SupportsGetParentRow { get; }

        /// <summary>
        /// Gets the parent table provider.
        /// </summary>
        /// <value>
        /// The parent table provider.
        /// </value>
        IDataProvider ParentTableProvider { get; }
        /// <summary>
        /// Gets the child table provider.
        /// </summary>
        /// <value>
        /// The child table provider.
        /// </value>
        IDataProvider ChildTableProvider { get; }

        /// <summary>
        /// Does this relation provide a 1:1 identifier?
        /// </summary>
        /// <returns></returns>
        bool Matches1to1Identifier(string identifier);


        /// <summary>
        /// Resolves the child table's table that matches the current row in the parent table provider.
        /// </summary>
        /// <param name="parentRow">The current parent row.</param>
        /// <returns>Returns the child table.</returns>
        ITable ResolveChildTable(ITableRow parentRow);
        /// <summary>
        /// Resolves the parent row that matches the current row in the child table.
        /// </summary>
        /// <param name="childRow">The current child row.</param>
        /// <returns></returns>
        ITableRow ResolveParentRow(ITableRow childRow);
        /// <summary>
        /// Invalidates the columns layout cache.
        /// </summary>
        /// <param name="tableName">Name of the table.</param>
        void InvalidateColumnsLayoutCache(string tableName);
    }

    /// <summary>
    /// Interface for dataproviders that implement cross provider relations
    /// </summary>
    public interface ICrossRelationProvider
    {
        /// <summary>
        /// Determines whether the specified identifier is a cross relation identifier.
        /// </summary>
        /// <param name="identifier">The identifier.</param>
        /// <returns>
        ///   <c>true</c> if the specified identifier is a cross relation identifier; otherwise, <c>false</c>.
        /// </returns>
        bool IsCrossRelationIdentifier(string identifier);

        /// <summary>
        /// Notifies the table used columns changed.
        /// </summary>
        /// <param name="tableName">Name of the table.</param>
        void NotifyTableUsedIdentifiersChanged(string tableName);
    }

    /// <summary>
    /// Interface for data providers
    /// </summary>
    public interface IDataProvider
    {
        /// <summary>
        /// Gets a value indicating whether the data provider natively supports more than the defined base tables.
        /// If it supports more than base tables it is assumed to require a query statement as the (only) required base table.
        /// </summary>
        bool SupportsAnyBaseTable { get; }

        /// <summary>
        /// Gets the tables.
        /// </summary>
        /// <value>
        /// The tables.
        /// </value>
        ReadOnlyCollection<ITable> Tables { get; }

        /// <summary>
        /// Gets the relations.
        /// </summary>
        /// <value>
        /// The relations.
        /// </value>
        ReadOnlyCollection<ITableRelation> Relations { get; }
        /// <summary>
        /// Gets the table.
        /// </summary>
        /// <param name="tableName">Name of the table.</param>
        /// <returns></returns>
        ITable GetTable(string tableName);
        /// <summary>
        /// Gets the relation.
        /// </summary>
        /// <param name="relationName">Name of the relation.</param>
        /// <returns></returns>
        ITableRelation GetRelation(string relationName);
    }

    /// <summary>
    /// Interface that supports the handling of lists of files used by dataproviders that support the handling of file lists.
    /// </summary>
    public interface IFileList
    {
        /// <summary>
        /// Gets the list of file paths to be handled.
        /// </summary>
        /// <returns>Returns a list of input file paths.</returns>
        ReadOnlyCollection<string> GetFileList();

        /// <summary>
        /// Sets the list of file paths to be handled.
        /// </summary>
        /// <param name="fileList">A list of input file paths.</param>
        void SetFileList(ReadOnlyCollection<string> fileList);
    }

    /// <summary>
    /// Interface for LL data provider
    /// </summary>
    [
        InterfaceType(ComInterfaceType.InterfaceIsIUnknown),
        ComVisible(true),
        Guid("3cbae450-8880-11d2-96a3-0060086fefff")
    ]
	public interface ILlDataProvider
    {
        /// <summary>
        /// Opens a table.
        /// </summary>
        /// <param name="tableName">Name of the table.</param>
        /// <param name="dataProvider">The data provider.</param>
        /// <returns>If success: S_OK, otherwise: E_FAIL, ...</returns>
        [return: MarshalAs(UnmanagedType.Error)]
        [PreserveSig]
        int OpenTable([In, MarshalAs(UnmanagedType.LPWStr)] string tableName,
         [MarshalAs(UnmanagedType.IUnknown)] out object dataProvider);

        /// <summary>
        /// Opens a related child table.
        /// </summary>
        /// <param name="relationName">Name of the relation.</param>
        /// <param name="dataProvider">The data provider.</param>
        /// <returns>If success: S_OK, otherwise: E_FAIL, ...</returns>
        [return: MarshalAs(UnmanagedType.Error)]
        [PreserveSig]
        int OpenChildTable(
         [In, MarshalAs(UnmanagedType.LPWStr)] string relationName,
         [MarshalAs(UnmanagedType.IUnknown)] out object dataProvider);

        /// <summary>
        /// Gets the row count.
        /// </summary>
        /// <param name="count">The count.</param>
        /// <returns>If success: S_OK, otherwise: E_FAIL, ...</returns>
        [return: MarshalAs(UnmanagedType.Error)]
        [PreserveSig]
        int GetRowCount(ref int count);

        /// <summary>
        /// Defines the delayed information.
        /// </summary>
        /// <param name="delayedInfo">The delayed info.</param>
        /// <returns>If success: S_OK, otherwise: E_FAIL, ...</returns>
        [return: MarshalAs(UnmanagedType.Error)]
        [PreserveSig]
        int DefineDelayedInfo(int delayedInfo);

        /// <summary>
        /// Moves to next row.
        /// </summary>
        /// <returns>If success: S_OK, otherwise: E_FAIL, LL_ERR_EOF, ...</returns>
        [return: MarshalAs(UnmanagedType.Error)]
        [PreserveSig]
        int MoveNext();

        /// <summary>
        /// Defines the parent row.
        /// </summary>
        /// <param name="parentRowMode">The parent row mode.</param>
        /// <param name="parentPath">The parent path.</param>
        /// <returns>If success: S_OK, otherwise: E_FAIL, ...</returns>
        [return: MarshalAs(UnmanagedType.Error)]
        [PreserveSig]
        int DefineRow(
            int parentRowMode, // LlRowMode
            ref object parentPath  // array of strings, must correspond to datastructure below current row
            );

        /// <summary>
        /// Disposes this instance.
        /// </summary>
        /// <returns>If success: S_OK, otherwise: E_FAIL, ...</returns>
        [return: MarshalAs(UnmanagedType.Error)]
        [PreserveSig]
        int Dispose();

        /// <summary>
        /// Sets the identifiers used in the list label project.
        /// </summary>
        /// <param name="usedIdentifiers">The used identifiers.</param>
        /// <returns>If success: S_OK, otherwise: E_FAIL, ...</returns>
        [return: MarshalAs(UnmanagedType.Error)]
        [PreserveSig]
        int SetUsedIdentifiers([In] ref object usedIdentifiers);

        /// <summary>
        /// Applies a sort order.
        /// </summary>
        /// <param name="sortDescription">The sort description.</param>
        /// <returns>If success: S_OK, otherwise: E_FAIL, ...</returns>
        [return: MarshalAs(UnmanagedType.Error)]
        [PreserveSig]
        int ApplySortOrder([In, MarshalAs(UnmanagedType.LPWStr)] string sortDescription);

        /// <summary>
        /// Applies a filter using key/value pairs.
        /// </summary>
        /// <param name="keys">The keys.</param>
        /// <param name="values">The values.</param>
        /// <returns>If success: S_OK, otherwise: E_FAIL, ...</returns>
        [return: MarshalAs(UnmanagedType.Error)]
        [PreserveSig]
        int ApplyFilter([In] ref object keys, [In] ref object values);

        /// <summary>
        /// Applies an advanced filter using a filter string plus parameters (provider specific).
        /// </summary>
        /// <param name="filter">The filter string.</param>
        /// <param name="parameters">The parameters.</param>
        /// <returns>If success: S_OK, otherwise: E_FAIL, ...</returns>
        [return: MarshalAs(UnmanagedType.Error)]
        [PreserveSig]
        int ApplyAdvancedFilter(
         [In, MarshalAs(UnmanagedType.LPWStr)] string filter,
         [In] ref object parameters);

        /// <summary>
        /// Sets the table option.
        /// </summary>
        /// <param name="option">The option.</param>
        /// <param name="value">The value.</param>
        /// <returns>If success: S_OK, otherwise: E_FAIL, ...</returns>
        [return: MarshalAs(UnmanagedType.Error)]
        [PreserveSig]
        int SetOption(
         [In] TableOption option,
         [In] ref object value);

        /// <summary>
        /// Gets the table option.
        /// </summary>
        /// <param name="option">The option.</param>
        /// <param name="value">The value.</param>
        /// <returns>If success: S_OK, otherwise: E_FAIL, ...</returns>
        [return: MarshalAs(UnmanagedType.Error)]
        [PreserveSig]
        int GetOption(
         [In] TableOption option,
         [In, Out] ref object value);
    }

    /// <summary>
    /// Interface to access the parent object of the Schema.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
    public interface ISchemaProvider
    {
        /// <summary>
        /// Gets the name of the parent table schema.
        /// </summary>
        /// <value>
        /// The name of the parent table schema.
        /// </value>
        string ParentTableSchema { get; }

        /// <summary>
        /// Gets the name of the child table schema.
        /// </summary>
        /// <value>
        /// The name of the child table schema.
        /// </value>
        string ChildTableSchema { get; }

        /// <summary>
        /// Gets the name of the physical parent table.
        /// </summary>
        /// <value>
        /// The name of the physical parent table.
        /// </value>
        string PhysicalParentTableName { get; }

        /// <summary>
        /// Gets the name of the physical child table.
        /// </summary>
        /// <value>
        /// The name of the physical child table.
        /// </value>
        string PhysicalChildTableName { get; }
	}

    /// <summary>
    /// Special interface for SQL table columns (containing the original database type)
    /// </summary>
    public interface ISqlTableColumn : ITableColumn
    {
        /// <summary>
        /// Gets the original type of the data.
        /// </summary>
        /// <value>
        /// The original type of the data.
        /// </value>
        string OriginalDataType { get; }
    }

    /// <summary>
    /// Interface to be used by data providers supporting ListLabels extended file path syntax (<see cref="File"/>)
    /// </summary>
    public interface ISupplyBaseTables
    {
        /// <summary>
        /// Gets a list of files specified in file list syntax.
        /// </summary>
        /// <returns>The list of files as absolute file paths.</returns>
        ReadOnlyCollection<string> GetBaseTableList();
    }

    /// <summary>
    /// Interface for supplying parent tables
    /// </summary>
	internal interface ISupplyParentTable
	{
        /// <summary>
        /// Gets or sets the parent table.
        /// </summary>
        /// <value>
        /// The parent table.
        /// </value>
        ISupplyParentTable ParentTable { get; set; }

        /// <summary>
        /// Gets or sets the name of the source property.
        /// </summary>
        /// <value>
        /// The name of the source property.
        /// </value>
		string SourcePropertyName { get; set; }
	}

    /// <summary>
    /// The interface that defines native aggregate function support
    /// </summary>
    public interface ISupportNativeAggregateFunctions
    {
        /// <summary>
        /// Executes the native aggregate function.
        /// </summary>
        /// <param name="args">The argument class instance</param>
        /// <returns>Returns the aggregate function's result</returns>
        /// <exception cref="LlDatabaseErrorException">Is thrown in case the data could not be determined.</exception>
		Object ExecuteNativeAggregateFunction(ExecuteNativeAggregateFunctionArguments args);

        /// <summary>
        /// Checks the native aggregate function syntax.
        /// </summary>
        /// <param name="args">The argument class instance</param>
        /// <returns>Returns true if the aggregate function could be checked, otherwise false</returns>
        /// <exception cref="LlException">Is thrown in case the syntax is not valid</exception>
        /// <exception cref="DatabaseErrorException">Is thrown in case of internal errors</exception>
        bool CheckNativeAggregateFunctionSyntax(CheckNativeAggregateFunctionSyntaxArguments args);
        /// <summary>
        /// Determines whether the specified native aggregate function is supported.
        /// </summary>
        /// <param name="function">The function.</param>
        /// <returns>
        ///   <c>true</c> if the specified native aggregate function is supported; otherwise, <c>false</c>.
        /// </returns>
        bool SupportsNativeAggregateFunction(NativeAggregateFunction function);
	}

    /// <summary>
    /// Interface for support of table options
    /// </summary>
	public interface ISupportTableOptions
	{
        /// <summary>
        /// Sets the table option.
        /// </summary>
        /// <param name="option">The option.</param>
        /// <param name="value">The value.</param>
        /// <returns>If success: S_OK, otherwise: E_FAIL, ...</returns>
        bool SetOption(TableOption option, object value);

        /// <summary>
        /// Gets the table option.
        /// </summary>
        /// <param name="option">The option.</param>
        /// <param name="value">The value.</param>
        /// <returns>If success: S_OK, otherwise: E_FAIL, ...</returns>
        bool GetOption(TableOption option, ref object value);
	}

    /// <summary>
    /// Defines an interface for objects that need to know their parents
    /// </summary>
	public interface ISupportsSetParentObject
	{
        /// <summary>
        /// Sets the parent object that provides this object to the consumer's side.
        /// </summary>
        /// <param name="parent">The parent object.</param>
        void SetParentObject(Object parent);
	}

	/// <summary>
	/// Core table contract. The Supports flags tell the caller whether ApplySort, ApplyFilter and
	/// Count may be used, so callers check them before calling those members.
	/// </summary>
	public interface ITable
	{
        /// <summary>
        /// Gets a value indicating whether [supports count].
        /// </summary>
        /// <value>
        /// <c>true</c> if [supports count]; otherwise, <c>false</c>.
        /// </value>
		bool SupportsCount { get; }

        /// <summary>
        /// Gets a value indicating whether [supports sorting].
        /// </summary>
        /// <value>
        /// <c>true</c> if [supports sorting]; otherwise, <c>false</c>.
        /// </value>
		bool SupportsSorting { get; }

        /// <summary>
        /// Gets a value indicating whether [supports advanced sorting].
        /// </summary>
        /// <value>
        /// <c>true</c> if [supports advanced sorting]; otherwise, <c>false</c>.
        /// </value>
		bool SupportsAdvancedSorting { get; }

        /// <summary>
        /// Gets a value indicating whether [supports filtering].
        /// </summary>
        /// <value>
        /// <c>true</c> if [supports filtering]; otherwise, <c>false</c>.
        /// </value>
		bool SupportsFiltering { get; }

        /// <summary>
        /// Applies the sort order.
        /// </summary>
        /// <param name="sortDescription">The sort description.</param>
		void ApplySort(string sortDescription);

        /// <summary>
        /// Applies the filter.
        /// </summary>
        /// <param name="filter">The filter.</param>
		void ApplyFilter(string filter);

        /// <summary>
        /// Gets the count.
        /// </summary>
        /// <value>
        /// The count.
        /// </value>
		int Count { get; }

        /// <summary>
        /// Gets the name of the table.
        /// </summary>
        /// <value>
        /// The name of the table.
        /// </value>
		string TableName { get; }

        /// <summary>
        /// Gets the rows.
        /// </summary>
        /// <value>
        /// The rows.
        /// </value>
		IEnumerable<ITableRow> Rows { get; }

        /// <summary>
        /// Gets the sort descriptions.
        /// </summary>
        /// <value>
        /// The sort descriptions.
        /// </value>
		ReadOnlyCollection<string> SortDescriptions { get; }

        /// <summary>
        /// Gets the schema row.
        /// </summary>
        /// <value>
        /// The schema row.
        /// </value>
		ITableRow SchemaRow { get; }
	}

    /// <summary>
    /// Interface for table columns
    /// </summary>
	public interface ITableColumn
	{
        /// <summary>
        /// Gets the name of the column.
        /// </summary>
        /// <value>
        /// The name of the column.
        /// </value>
		string ColumnName { get; }

        /// <summary>
        /// Gets the type of the data.
        /// </summary>
        /// <value>
        /// The type of the data.
        /// </value>
		Type DataType { get; }

        /// <summary>
        /// Gets the content.
        /// </summary>
        /// <value>
        /// The content.
        /// </value>
		object Content { get; }

        /// <summary>
        /// Gets the type of the field. See Auxiliary Help Author for details.
        /// </summary>
        /// <value>
        /// The type of the field.
        /// </value>
		LlFieldType FieldType { get; }
	}

    /// <summary>
    /// Interface for table relations
    /// </summary>
	public interface ITableRelation
	{
        /// <summary>
        /// Gets the name of the relation.
        /// </summary>
        /// <value>
        /// The name of the relation.
        /// </value>
		string RelationName { get; }

        /// <summary>
        /// Gets the name of the parent column.
        /// </summary>
        /// <value>
        /// The name of the parent column.
        /// </value>
		string ParentColumnName { get; }

        /// <summary>
        /// Gets the name of the child column.
        /// </summary>
        /// <value>
        /// The name of the child column.
        /// </value>
		string ChildColumnName { get; }
        /// <summary>
        /// Gets the name of the parent table.
        /// </summary>
        /// <value>
        /// The name of the parent table.
        /// </value>
        string ParentTableName { get; }
        /// <summary>
        /// Gets the name of the child table.
        /// </summary>
        /// <value>
        /// The name of the child table.
        /// </value>
        string ChildTableName { get; }
	}

    /// <summary>
    /// The interface for table rows
    /// </summary>
	public interface ITableRow
	{
        /// <summary>
        /// Gets a value indicating whether [supports get parent row].
        /// </summary>
        /// <value>
        /// <c>true</c> if [supports get parent row]; otherwise, <c>false</c>.
        /// </value>
		bool SupportsGetParentRow { get; }

        /// <summary>
        /// Gets the name of the table.
        /// </summary>
        /// <value>
        /// The name of the table.
        /// </value>
		string TableName { get; }

        /// <summary>
        /// Gets the columns.
        /// </summary>
        /// <value>
        /// The columns.
        /// </value>
		ReadOnlyCollection<ITableColumn> Columns { get; }

        /// <summary>
        /// Gets a child as a table from the data source. The parent-child marker row ({_1:...}) must not be an available column in a flat mode.
        /// </summary>
        /// <param name="relation">The relation to the child.</param>
        /// <returns>Returns a child as a table or null.</returns>
        ITable GetChildTable(ITableRelation relation);
        /// <summary>
        /// Gets the direct parent row from the data provider. It is used in case the metadata about the parent-child relation is already present on the provider's side (i.e. LINQ).
        /// </summary>
        /// <param name="relation">The relation to the parent.</param>
        /// <returns>Returns a parent row or null.</returns>
        ITableRow GetParentRow(ITableRelation relation);
	}

    /// <summary>
    /// Defines the native functions that are support in the ExecNativeAggregateFunction callback
    /// </summary>
    public enum NativeAggregateFunction
    {
        /// <summary>
        /// The function average
        /// </summary>
        Avg,
        /// <summary>
        /// The function count
        /// </summary>
        Count,
        /// <summary>
        /// The function maximum
        /// </summary>
        Max,
        /// <summary>
        /// The function minimum
        /// </summary>
        Min,
        /// <summary>
        /// The function sum
        /// </summary>
        Sum,
        /// <summary>
        /// The function standard deviation
        /// </summary>
        StdDevSamp,
        /// <summary>
        /// The function population standard deviation
        /// </summary>
        StdDevPop,
        /// <summary>
        /// The function variance
        /// </summary>
        VarSamp,
        /// <summary>
        /// The function population variance
        /// </summary>
        VarPop,
    }

    /// <summary>
    /// Layout types.
    /// </summary>
    public enum NodeType
    {
        /// <summary>
        /// The flat layout type.
        /// </summary>
        Flat,
        /// <summary>
        /// The table layout type.
        /// </summary>
        Table
    }

    /// <summary>
    /// Defines how namespaces are resolved automatically.
    /// </summary>
    public enum AutoResolveNamespacesMode
    {
        /// <summary>
        /// Namespaces are not resolved
        /// </summary>
        None = 0,
        /// <summary>
        /// Namespaces are searched in the first element only
        /// </summary>
        SearchInFirstElement = 1,
        /// <summary>
        /// Namespaces are searched in all elements
        /// </summary>
        SearchEverywhere = 2
    }

    /// <summary>
    /// Kinds of spreadsheet cell content; the numbers are fixed, so existing entries must not be
    /// renumbered.
    /// </summary>
    internal enum CellType
    {
        /// <summary>
        /// EMPTY and BLANK are kept as separate values and must not be merged.
        /// </summary>
        CELLTYPE_EMPTY = 0,
        CELLTYPE_NUMBER = 1,
        CELLTYPE_STRING = 2,
        CELLTYPE_BOOLEAN = 3,
        CELLTYPE_BLANK = 4,
        CELLTYPE_ERROR = 5
    }

    /// <summary>
    /// Conditions used when classifying a member while walking a data structure.
    /// </summary>
    internal enum Condition
    {
        /// <summary>
        /// The values are explicit, so reordering the members does not change their numbers.
        /// </summary>
        InArray = 0,
        InObject = 1,
        NotAProperty = 2,
        Property = 3,
        Value = 4
    }

    /// <summary>
    /// Specifies whether a data definition function operates on base identifiers (assign or modify base columns) or parent identifiers (only for cross data sources)
    /// </summary>
    [Flags]
    public enum DataDefinitionModes
    {
        /// <summary>
        /// The identifiers are base identifiers
        /// </summary>
        BaseIdentifiers = 1,
        /// <summary>
        /// The identifiers are parent identifiers
        /// </summary>
        ParentIdentifiers = 2,

        // Masks:
        /// <summary>
        /// The syntax parsing for print
        /// </summary>
        SyntaxParsingForPrint = 0,
        /// <summary>
        /// The syntax parsing for design
        /// </summary>
        SyntaxParsingForDesign = 16,
        /// <summary>
        /// The real data for print
        /// </summary>
        RealDataForPrint = 32,
        /// <summary>
        /// The row mode field
        /// </summary>
        RowModeField = 256,
        DDM_IgnoreCrossProviders = 512,
    }
    /// <summary>
    /// Defines the thread safeness of the given data provider
    /// </summary>
    public enum DataProviderThreadSafeness
    {
        /// <summary>
        /// This data provider doesn't offer any thread safeness (i.e. because it is not ready or allows only one query at a time)
        /// </summary>
        None = 0,
        /// <summary>
        /// This data provider supports one instance per thread (since the connection object is unique)
        /// </summary>
        OneInstancePerThread = 1,
        /// <summary>
        /// This data provider supports full thread safeness without any limitations
        /// </summary>
        Full = 2
    }
    /// <summary>
    /// Defines the database type, i.e. which custom-SQL subtoken should be used to identify
    /// </summary>
    public enum DataSourceType
    {
        /// <summary>
        /// Used for OleDb databases
        /// </summary>
        OleDb = DbCommandType.Generic,
        /// <summary>
        /// Used for SqlServer databases
        /// </summary>
        Sql = DbCommandType.SqlCommand,
        /// <summary>
        /// Used for SqlServer databases that will be queried on a file basis
        /// </summary>
        SqlFile = 2,
        /// <summary>
        /// Used for Oracle databases
        /// </summary>
        Oracle = 3,
        /// <summary>
        /// Used for Odbc databases
        /// </summary>
        Odbc  = 4
    }

    internal enum DbCommandType
    {
        Generic = 0,
        SqlCommand = 1,
        AdomdCommand = 2,
        AccessCommand = 3,
        PostgresSQLCommand = 4,
        OracleCommand = 5,
        MySqlCommand = 6
    }

    /// <summary>
    /// Defines the types of elements that can be received by the data provider when calling GetDbConnectionElements
    /// </summary>
    [Flags]
    public enum DbConnectionElementTypes
    {
        /// <summary>
        /// The element type isn't specified. Internally equals Table|View.
        /// </summary>
        None = 0x0,
        /// <summary>
        /// The element type is a table. Required for Sql queries.
        /// </summary>
        Table = 0x1,
        /// <summary>
        /// The element type is a view. Required for Sql queries.
        /// </summary>
        View = 0x2
    }

    /// <summary>
    /// Writes one object of the given type to the JSON writer; the generic form avoids casting from
    /// object.
    /// </summary>
    internal delegate void ExporterFunc(Object obj, JsonWriter writer);
    internal delegate void ExporterFunc<T>(T obj, JsonWriter writer);

    /// <summary>
    /// Converts one JSON-side value into the target value; the generic form fixes both types.
    /// </summary>
    internal delegate object ImporterFunc(object input);
    internal delegate TValue ImporterFunc<TJson, TValue>(TJson input);

    /// <summary>
    /// Describes how deeply a value's members may be spread out into separate columns.
    /// </summary>
    internal enum FlattableType
    {
        /// <summary>
        /// Left as one value, not split into columns.
        /// </summary>
        NotFlattable, // e.g. String
        /// <summary>
        /// Only the members at the first level are spread out.
        /// </summary>
        FirstLevelFlattable, // e.g. WPF DataRowView
        /// <summary>
        /// Can be spread out fully.
        /// </summary>
        EntirelyFlattable // e.g. basic datatypes (long, int)
    };

	/// <summary>
	/// Creates an empty wrapper each time it is called, so each call yields a separate instance.
	/// </summary>
	internal delegate IJsonWrapper WrapperFactory();

    /// <summary>
    /// Spreadsheet number format identifiers. The numbering jumps from 22 to 37, so the values are
    /// fixed codes and must not be renumbered.
    /// </summary>
    internal enum NumFormat
    {
        /// <summary>
        /// Zero is the general format used when nothing else is specified.
        /// </summary>
        NUMFORMAT_GENERAL = 0,
        NUMFORMAT_NUMBER = 1,
        NUMFORMAT_NUMBER_D2 = 2,
        NUMFORMAT_NUMBER_SEP = 3,
        NUMFORMAT_NUMBER_SEP_D2 = 4,
        NUMFORMAT_CURRENCY_NEGBRA = 5,
        NUMFORMAT_CURRENCY_NEGBRARED = 6,
        NUMFORMAT_CURRENCY_D2_NEGBRA = 7,
        NUMFORMAT_CURRENCY_D2_NEGBRARED = 8,
        NUMFORMAT_PERCENT = 9,
        NUMFORMAT_PERCENT_D2 = 10,
        NUMFORMAT_SCIENTIFIC_D2 = 11,
        NUMFORMAT_FRACTION_ONEDIG = 12,
        NUMFORMAT_FRACTION_TWODIG = 13,
        NUMFORMAT_DATE = 14,
        NUMFORMAT_CUSTOM_D_MON_YY = 15,
        NUMFORMAT_CUSTOM_D_MON = 16,
        NUMFORMAT_CUSTOM_MON_YY = 17,
        NUMFORMAT_CUSTOM_HMM_AM = 18,
        NUMFORMAT_CUSTOM_HMMSS_AM = 19,
        NUMFORMAT_CUSTOM_HMM = 20,
        NUMFORMAT_CUSTOM_HMMSS = 21,
        NUMFORMAT_CUSTOM_MDYYYY_HMM = 22,
        /// <summary>
        /// Values 23 to 36 are not defined in this enum, so codes in that range have no member
        /// here.
        /// </summary>
        NUMFORMAT_NUMBER_SEP_NEGBRA = 37,
        NUMFORMAT_NUMBER_SEP_NEGBRARED = 38,
        NUMFORMAT_NUMBER_D2_SEP_NEGBRA = 39,
        NUMFORMAT_NUMBER_D2_SEP_NEGBRARED = 40,
        NUMFORMAT_ACCOUNT = 41,
        NUMFORMAT_ACCOUNTCUR = 42,
        NUMFORMAT_ACCOUNT_D2 = 43,
        NUMFORMAT_ACCOUNT_D2_CUR = 44,
        NUMFORMAT_CUSTOM_MMSS = 45,
        NUMFORMAT_CUSTOM_H0MMSS = 46,
        NUMFORMAT_CUSTOM_MMSS0 = 47,
        NUMFORMAT_CUSTOM_000P0E_PLUS0 = 48,
        NUMFORMAT_TEXT = 49,
        NUMFORMAT_DATE_FORMATTED = 50
    }

    /// <summary>
    /// Options for OData queries; NoApply, with the value 0, is the only member.
    /// </summary>
    internal enum ODataOptions
    {
        NoApply = 0
    }

	/// <summary>
	/// Cached reflection data for one member. IsField tells whether Info is a field or a property,
	/// so callers know how to read the value.
	/// </summary>
	internal struct PropertyMetadata
	{
		public System.Reflection.MemberInfo Info;
		public bool IsField;
		public Type Type;
	}

	/// <summary>
	/// Classifies how a member's value is turned into data: a single column, some kind of sequence,
	/// or a nested class.
	/// </summary>
	internal enum PropertyType
	{
		Column,
		Enumerable,
		Array,
		GenericEnumerable,
		ListSource,
		Class,
	};

	/// <summary>
	/// Determines which kind of schema row usage should be allowed by the table property.
	/// </summary>
	[Flags]
	public enum SchemaRowUsageMode
	{
        /// <summary>
        /// None
        /// </summary>
		None = 0x0,
        /// <summary>
        /// Use in designer
        /// </summary>
		Design = 0x1,
        /// <summary>
        /// Use in printer
        /// </summary>
		Print = 0x2,
		/// <summary>
		/// Fetched when the engine queries it
		/// </summary>
		GetOnLLQuery = 0x4,
	}

	/// <summary>
	/// Response format requested from SharePoint; only XML and JSON are handled.
	/// </summary>
	internal enum SharePointResponseType
	{
		Xml,
		Json
	}

    /// <summary>
    /// Defines the module specific TableOptions
    /// </summary>
    public enum TableOption
    {
        /// <summary>
        /// Queries schema row data only. If none then the real data will be read.
        /// </summary>
		SchemaRowUsage = 0x2,

        /// <summary>
        /// Defines whether filters applied via <see cref="LlExtAdvancedFilter"/> will be removed following the next read of data.
        /// </summary>
        FilterIsTemporary = 0x4,

        /// <summary>
        /// If true the query will be made in SELECT DISTINCT query
        /// </summary>
        QueryIsDistinct = 0x5,

        /// <summary>
        /// This table supports 1:1 relation if set to true
        /// </summary>
        SupportedAs1to1Relation = 0x6,

        /// <summary>
        /// Maximum number of records to read.
        /// </summary>
        MaximumRecordCount = 0x7,

        /// <summary>
        /// Indicates that the GetColumns query is used for info purposes only (i.e. expression checking) - if true, auto-discovered nested columns of Access OleDb query tail hierarchy columns are not retrieved.
        /// </summary>
        IsForInfoQuery = 0x8
    };

}
