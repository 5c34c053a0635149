namespace evrilix.ListLabel23.DataProviders
{
  using System.Collections.Generic;
  using System.Collections.ObjectModel;


  #region SingleTableDataProvider

  /// <summary>
  /// Defines a data provider (see <see cref="IDataProvider"/> for more information about a data provider) that will
  /// serve as a tiny wrapper for exactly one table. This data provider is used in the case the developer
  /// just passes a table for being printed.
  /// </summary>
  internal class SingleTableDataProvider : IDataProvider, ICanHandleUsedIdentifiers
  {
    /// <summary>
    /// Set once by the constructor and never replaced; every member below reads this table.
    /// </summary>
    private ITable _table;
    private List<ITable> _tables;

    /// <summary>
    /// Initializes a new instance of <see cref="SingleTableDataProvider"/> and with the given table.
    /// </summary>
    public SingleTableDataProvider(ITable table)
    {
      // Store the table object.
      _table = table;
    }

    public bool SupportsAnyBaseTable
    {
      get { return true; }
    }

    /// <summary>
    /// Gets the tables.
    /// </summary>
    public ReadOnlyCollection<ITable> Tables
    {
      get
      {
        // Built lazily on first access and cached, so later calls return the same single-entry
        // list.
        if (_tables == null)
        {
          _tables = new List<ITable>();
          // DataView.ToTable() copies the rows the view currently exposes into a new DataTable.
          // Filters and sorts the engine applies to that copy never reach the caller's DataView.
          if (_table is DataViewWrapper)
          {
            _tables.Add(new DataViewWrapper(((DataViewWrapper)_table).DataView.ToTable().DefaultView)); 
          }
          else
          {
            _tables.Add(_table);  
          }
        }
        return _tables.AsReadOnly();
      }
    }


    /// <summary>
    /// Return null as no table relation are supported. This code is required as per <see cref="IDataProvider"/> specification.
    /// </summary>
    public ReadOnlyCollection<ITableRelation> Relations
    {
      get { return null; }
    }

    /// <summary>
    /// Gets the specified table by its name.
    /// </summary>
    /// <param name="tableName">Name of the table's element.</param>
    /// <returns>An <see cref="ITable"/> instance that corresponds to the tableName or null.</returns>
    public ITable GetTable(string tableName)
    {
      // The name comparison is ordinal and case-sensitive; any other name yields null.
      if (tableName != _table.TableName)
      {
        return null;
      }

      // Unlike Tables, this returns a new copy on every call.
      if (_table is DataViewWrapper)
      {
        return new DataViewWrapper(((DataViewWrapper)_table).DataView.ToTable().DefaultView);
      }
      return _table;
    }

    /// <summary>
    /// Return always null as no relations are supported. This code is required as per <see cref="IDataProvider"/> specification.
    /// </summary>
    /// <param name="relationName"></param>
    /// <returns></returns>
    public ITableRelation GetRelation(string relationName)
    {
      return null;
    }

    public void SetUsedIdentifiers(ReadOnlyCollection<string> identifiers)
    {
      // nothing to do here
    }
  }
  #endregion
}
