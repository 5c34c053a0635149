/*
 * Exposes a table-based data provider to a native caller through COM-visible proxies whose methods
 * return HRESULT-style ints: 0 for success, 1 for "no" or "no more", and E_NOTIMPL or E_FAIL
 * otherwise. The root proxy has no table and only opens top-level tables by name, each as a node
 * proxy around one ITable. A node opens child tables for its current row through a relation, which
 * yields further nodes. Sort, filter, advanced filter and options are only stored on a proxy;
 * PrepareTable applies them when the first MoveNext or GetRowCount creates the row enumerator, so
 * they must be set before that call. DefineRow then passes the current row, or the schema row, to
 * the parent's DefineData.
 */
namespace evrilix.ListLabel23.DataProviders
{
  using System;
  using System.Collections;
  using System.Collections.Generic;
  using System.Collections.ObjectModel;
  using System.Linq;
  using System.Runtime.InteropServices;
  using System.Text;

  [ComVisible(true)]
  internal class DataProviderInterfaceProxyBase
  {
    /// <summary>
    /// HRESULT returned for operations and options that this proxy or the wrapped table does not
    /// handle.
    /// </summary>
    protected const int E_NOTIMPL = unchecked((int)0x80004001);

    protected IDataProvider Provider { get; set; }
    protected ListLabel Parent { get; set; }
    protected ITable Table { get; set; }
    protected string SortDescription { get; set; }
    protected object[] Parameters { get; set; }
    protected string AdvancedFilter { get; set; }

    /// <summary>
    /// Built by ApplyFilter as tab-separated key names, '=' and tab-separated values; it is read by
    /// PrepareTable.
    /// </summary>
    protected string Filter { get; set; }

    protected bool FilterIsTemporary { get; set; }

    /// <summary>
    /// Only stores the description; PrepareTable applies it, so a call after the enumerator exists
    /// has no effect on the current enumeration.
    /// </summary>
    public int ApplySortOrder(string sortDescription)
    {
      this.SortDescription = sortDescription;

      return 0;
    }

    /// <summary>
    /// Example: keys {"Orders.CustomerID", "Orders.Year"} and values {"ALFKI", 1997} give
    /// "CustomerID\tYear=ALFKI\t1997". Each key loses everything up to its last dot.
    /// </summary>
    public int ApplyFilter(ref object keys, ref object values)
    {
      object[] oKeys = keys as Object[];
      object[] oValues = values as Object[];

      var sb = new StringBuilder();

      foreach (var k in oKeys)
      {
        if (sb.Length != 0)
        {
          sb.Append('\t');
        }

        var str = k.ToString();
        // With no dot, LastIndexOf gives -1, so the start index is 0 and the whole key is kept.
        str = str.Substring(str.LastIndexOf('.') + 1);
        sb.Append(str );
      }

      sb.Append('=');
      // pLen marks the length just after '=', so the first value gets no leading tab.
      int pLen = sb.Length;

      foreach (var k in oValues)
      {
        if (sb.Length != pLen)
        {
          sb.Append('\t');
        }

        sb.Append(k.ToString());
      }

      this.Filter = sb.ToString();

      return 0;
    }

    public int ApplyAdvancedFilter(string filter, ref object parameters)
    {
      this.AdvancedFilter = filter;
      // The 'as' cast leaves Parameters null when the value is not an object array.
      this.Parameters = parameters as object[];

      return 0;
    }

    protected ReadOnlyCollection<string> UsedIdentifiers { get; set; }
    protected bool UsedIdentifiersContain1To1Relations { get; set; }

    /// <summary>
    /// Acts only when the parent checks used identifiers and the table implements
    /// ICanHandleUsedIdentifiers and carries TableSetUsedIdentifierDelayedModeAttribute. Otherwise
    /// it returns 0 and UsedIdentifiers stays null, which DefineRow tests.
    /// </summary>
    public int SetUsedIdentifiers(ref object usedIdentifiers)
    {
      try
      {
        if (Parent.CheckUsedIdentifiers && Table is ICanHandleUsedIdentifiers && Table.GetType().IsDefined(typeof(TableSetUsedIdentifierDelayedModeAttribute), true))
        {
          UsedIdentifiers = new ReadOnlyCollection<string>(new List<string>(GenerateStringArrayFromObject(usedIdentifiers)));
          UsedIdentifiersContain1To1Relations = false;
          foreach (var c in UsedIdentifiers)
          {
            // An '@' in an identifier counts as crossing a 1:1 relation; DefineRow reads this flag
            // to decide on DDM_IgnoreCrossProviders.
            if (c.Contains("@"))
            {
              this.UsedIdentifiersContain1To1Relations = true;
              break;
            }
          }

          // Only the identifiers that UsedIdentifierHelper selects for this table's name reach the
          // table.
          UsedIdentifierHelper uim = new UsedIdentifierHelper(UsedIdentifiers);
          (Table as ICanHandleUsedIdentifiers).SetUsedIdentifiers(uim.GetIdentifiersForTable(Provider, Table.TableName, true));
          if (Provider is ICrossRelationProvider)
          {
            ((ICrossRelationProvider) Provider).NotifyTableUsedIdentifiersChanged(Table.TableName);
          }
        }
        return 0;
      }
      catch (Exception ex)
      {
        LoggingHelper.LogExceptionDetails(ex, Parent.Logger);
        // Errors are logged and reported as E_FAIL here, whereas most node methods log and
        // rethrow.
        return (int)Error.E_FAIL;
      }
    }

    /// <summary>
    /// FilterIsTemporary is kept for every proxy and reaches the table only through PrepareTable,
    /// alongside an advanced filter. Other options go to ISupportTableOptions; a false result or a
    /// table without that interface gives E_NOTIMPL.
    /// </summary>
    public virtual int SetOption(TableOption option, ref object value)
    {
      if (option == TableOption.FilterIsTemporary)
      {
        // The value must be a boxed bool; any other type throws InvalidCastException.
        this.FilterIsTemporary = (bool)value;
        return 0;
      }
               
      if (this.Table is ISupportTableOptions)
      {
        if (!(this.Table as ISupportTableOptions).SetOption(option, value))
        {
          return E_NOTIMPL;
        }

        return 0;
      }

      return E_NOTIMPL;
    }

    /// <summary>
    /// SchemaRowUsage is answered from an attribute on the table's type. Without the attribute it
    /// still returns 0 and leaves value as passed in.
    /// </summary>
    public virtual int GetOption(TableOption option, ref object value)
    {
      if (option == TableOption.SchemaRowUsage)
      {
        if (Table == null)
        {
          return E_NOTIMPL;
        }
        // Inherited attributes count too; only the first one found is used.
        var attributes = (SchemaRowUsageModeAttribute[]) Table.GetType().GetCustomAttributes(typeof (SchemaRowUsageModeAttribute), true);
        if (attributes.Length > 0)
        {
          value = (int)attributes[0].SchemaRowUsageMode;
        }

        return 0;
      }

      if (this.Table is ISupportTableOptions)
      {
        if (!(this.Table as ISupportTableOptions).GetOption(option, ref value))
        {
          return E_NOTIMPL;
        }

        return 0;
      }

      return E_NOTIMPL;
    }

    protected string[] GenerateStringArrayFromObject(object arrayObejct)
    {
      // The argument must implement IEnumerable; each element becomes its ToString text.
      return ((IEnumerable)arrayObejct).Cast<object>().Select(x => x.ToString()).ToArray();
    }
  }

  /// <summary>
  /// Top-level proxy without a table: only OpenTable and Dispose do work, and the row methods
  /// return E_NOTIMPL.
  /// </summary>
  [ComVisible(true)]
  internal class DataProviderInterfaceProxyRoot : DataProviderInterfaceProxyBase, ILlDataProvider
  {
    public DataProviderInterfaceProxyRoot(ListLabel parent)
    {
      Parent = parent;
      Provider = parent.GetDataProvider();
      Table = null;
      FilterIsTemporary = false;
    }

    /// <summary>
    /// An unknown table name gives E_FAIL with a boxed IntPtr.Zero as the out value; exceptions are
    /// logged and rethrown.
    /// </summary>
    public int OpenTable(string tableName, out object dataProvider)
    {
      try
      {
        ITable table = Provider.GetTable(tableName);
        if (table != null)
        {
          var result = new DataProviderInterfaceProxyNode(this.Parent, table);
          dataProvider = result;
          return (int) Error.S_OK;
        }
        dataProvider = IntPtr.Zero;
        return (int) Error.E_FAIL;
      }
      catch (Exception ex)
      {
        LoggingHelper.LogExceptionDetails(ex, Parent.Logger);
        throw;
      }
    }

    /// <summary>
    /// Child tables need a current row, and the root has none.
    /// </summary>
    public int OpenChildTable(string relationName, out object dataProvider)
    {
      dataProvider = IntPtr.Zero;
      return E_NOTIMPL;
    }

    public int GetRowCount(ref int count)
    {
      return E_NOTIMPL;
    }

    public int DefineDelayedInfo(int delayedInfo)
    {
      return E_NOTIMPL;
    }

    public int MoveNext()
    {
      return E_NOTIMPL;
    }

    public int DefineRow(int parentRowMode, ref object parentPath)
    {
      return E_NOTIMPL;
    }

    public int Dispose()
    {
      return 0;
    }
  }

  /// <summary>
  /// Wraps one table; its row enumerator is created lazily by PrepareTable and dropped again when
  /// the rows run out.
  /// </summary>
  [ComVisible(true)]
  internal class DataProviderInterfaceProxyNode : DataProviderInterfaceProxyBase, ILlDataProvider
  {
    /// <summary>
    /// Set through SetOption(IsForInfoQuery). In design mode with schema use enabled, it makes
    /// PrepareTable enumerate only the schema row.
    /// </summary>
    private bool _isForInfoQuery;

    private IEnumerator<ITableRow> Enumerator { get; set; }

    public DataProviderInterfaceProxyNode(ListLabel parent, ITable table)
    {
      Parent = parent;
      Table = table;
      Provider = parent.GetDataProvider();
      Enumerator = null;
      FilterIsTemporary = false;
    }

    /// <summary>
    /// Applies filter, then sort, then advanced filter, and then creates the enumerator. MoveNext
    /// nulls the enumerator at the end of the rows, so a further MoveNext calls this again and gets
    /// a new enumerator from Table.Rows.
    /// </summary>
    protected void PrepareTable()
    {
      try
      {
        if (Table != null)
        {
          // A filter is ignored when the table does not support filtering.
          if (!string.IsNullOrEmpty(this.Filter) && this.Table.SupportsFiltering)
          {
            this.Table.ApplyFilter(Filter);
          }

          if (!string.IsNullOrEmpty(this.SortDescription))
          {
            if (Table.SupportsSorting || Table.SupportsAdvancedSorting)
            {
              this.Table.ApplySort(SortDescription);
            }
          }

          if (!string.IsNullOrEmpty(this.AdvancedFilter) && this.Table is IAdvancedFiltering)
          {
            (this.Table as IAdvancedFiltering).ApplyAdvancedFilter(this.AdvancedFilter, this.Parameters);

            // The temporary flag is passed on only together with an advanced filter.
            if (Table is IAdvancedFilteringWithTemporaryFilterSupport)
            {
              (this.Table as IAdvancedFilteringWithTemporaryFilterSupport).SetFilterIsTemporary(this.FilterIsTemporary);
            }
          }

          if (_isForInfoQuery && Parent.UseTableSchemaForDesignMode && Parent.IsDesigning)
          {
            // The single-row enumerable yields the schema row once, so design mode sees exactly
            // one row.
            Enumerator = new SingleRowEnumerator(Table.SchemaRow).GetEnumerator();
          }
          else
          {
            Enumerator = Table.Rows.GetEnumerator();
          }
        }
        else
        {
          // Enumerator stays null, so MoveNext reports that there are no rows.
          Parent.Logger.Warn(LogCategory.Net, "PrepareTable, Table is null");
        }
      }
      catch (Exception ex)
      {
        LoggingHelper.LogExceptionDetails(ex, Parent.Logger);
        throw;
      }
    }

    /// <summary>
    /// IsForInfoQuery is read in PrepareTable, so it must be set before the first MoveNext or
    /// GetRowCount.
    /// </summary>
    public override int SetOption(TableOption option, ref object value)
    {
      if (option == TableOption.IsForInfoQuery)
      {
        _isForInfoQuery = (bool) value;
        return 0;
      }

      return base.SetOption(option, ref value);
    }

    /// <summary>
    /// For SupportedAs1to1Relation the value holds a relation name, and the answer is the return
    /// code itself (0 when parent rows can be fetched, 1 when not). A cross-provider relation is
    /// checked first, then the current row, then the schema row.
    /// </summary>
    public override int GetOption(TableOption option, ref object value)
    {
      switch (option)
      {
        case TableOption.SupportedAs1to1Relation:
          {
            ICrossProviderTableRelation  relation = Provider.GetRelation((string)value) as ICrossProviderTableRelation;
            if (relation != null)
            {
              if (!relation.SupportsGetParentRow)
              {
                return 1;
              }
              return 0;
            }
            if (Enumerator != null && Enumerator.Current != null)
            {
              if (!Enumerator.Current.SupportsGetParentRow)
              {
                return 1;
              }
              return 0;
            }
            // Check the schema row
            try
            {
              // Tables whose SchemaRow throws NotImplementedException get E_NOTIMPL.
              return Table.SchemaRow.SupportsGetParentRow ? 0 : 1;
            }
            catch(NotImplementedException)
            {
              return E_NOTIMPL;
            }
          }
        default:
          return base.GetOption(option, ref value);
      }
    }

    /// <summary>
    /// Nodes open child tables only; top-level tables come from the root.
    /// </summary>
    public int OpenTable(string tableName, out object dataProvider)
    {
      dataProvider = IntPtr.Zero;
      return E_NOTIMPL;
    }

    /// <summary>
    /// Needs a current row, so it should follow a MoveNext that returned 0. An unknown relation
    /// name throws, and the error is logged and rethrown.
    /// </summary>
    public int OpenChildTable(string relationName, out object dataProvider)
    {
      try
      {
        ITableRelation relation = Provider.GetRelation(relationName);
        if (relation == null)
        {
          throw new LL_InvalidOperation_Exception("Tried to open child table for relation '" + relationName + "' which does not exist in the data provider.");
        }

        // At the end of the block the wrapper disposes the current row if it is IDisposable, after
        // the child table has been obtained.
        using (var currentRow = new DisposableTableRow(Enumerator.Current))
        {
          ITable childTable;
          if(relation is ICrossProviderTableRelation)
          {
            // A cross-provider relation resolves the child table from the current row itself
            // instead of asking the row.
            childTable = (relation as ICrossProviderTableRelation).ResolveChildTable(currentRow);
          }
          else
          {
            childTable = currentRow.GetChildTable(relation);
          }

          var result = new DataProviderInterfaceProxyNode(Parent, childTable);
          dataProvider = result;
        }

        return (int) Error.S_OK;
      }
      catch (Exception ex)
      {
        LoggingHelper.LogExceptionDetails(ex, Parent.Logger);
        throw;
      }
    }

    /// <summary>
    /// Returns 1 when the table cannot count. Otherwise the table is prepared first, so the count
    /// is taken after the stored filter and sort have been applied.
    /// </summary>
    public int GetRowCount(ref int count)
    {
      try
      {
        if (Table.SupportsCount)
        {
          if (Enumerator == null)
          {
            PrepareTable();
          }

          count = Table.Count;
          return 0;
        }

        return 1;
      }
      catch (Exception ex)
      {
        LoggingHelper.LogExceptionDetails(ex, Parent.Logger);
        throw;
      }
    }

    /// <summary>
    /// BeginDataConnection and Filter both make the parent define sort orders for this table; every
    /// other mode returns 1.
    /// </summary>
    public int DefineDelayedInfo(int delayedInfo)
    {
      switch (delayedInfo)
      {
        case (int) DelayedInformationMode.BeginDataConnection:
        case (int)DelayedInformationMode.Filter:
          Parent.DefineSortOrders(Table);
          return 0;
      }

      return 1;
    }

    /// <summary>
    /// Returns 0 when a row is current and 1 when none is left. At the end the enumerator is
    /// disposed and nulled, and a later call starts again through PrepareTable.
    /// </summary>
    public int MoveNext()
    {
      try
      {
        if (Enumerator == null)
        {
          PrepareTable();
        }

        if (Enumerator == null)
        {
          // No rows available
          return 1;
        }

        if (!Enumerator.MoveNext())
        {
          if (Enumerator != null)
          {
            Enumerator.Dispose();
            Enumerator = null;
          }
          return 1;
        }

        return 0;
      }
      catch (Exception ex)
      {
        LoggingHelper.LogExceptionDetails(ex, Parent.Logger);
        throw;
      }
    }

    /// <summary>
    /// With neither a current row nor a schema row, the node disposes itself and returns 1.
    /// </summary>
    public int DefineRow(int parentRowMode, ref object parentPath)
    {
      bool hasCurrentRow = Enumerator != null && Enumerator.Current != null;
      try
      {
        if (!hasCurrentRow && Table.SchemaRow == null)
        {
          // Nothing to print
          Dispose();
          return 1;
        }
        
        string[] path = null;
        // A null parent path stays null and is passed on as such.
        if (parentPath != null)
        {
          path = this.GenerateStringArrayFromObject(parentPath); 
        }
        
        DataDefinitionModes parentMode = (DataDefinitionModes)parentRowMode;
        // When identifiers are known and none crosses a 1:1 relation, the DDM_IgnoreCrossProviders
        // bit is set.
        if (this.UsedIdentifiers != null && !this.UsedIdentifiersContain1To1Relations)
        {
          // DDM_IgnoreCrossProviders
          parentMode |= DataDefinitionModes.DDM_IgnoreCrossProviders;
        }
        
        // Before the first MoveNext, or after the rows ran out, the schema row is defined in place
        // of a data row.
        if (!hasCurrentRow)
        {
          Parent.DefineData(Provider, Table.SchemaRow, 1, string.Empty, 0, parentMode, path, UsedIdentifiers);
        }
        else
        {
          using (var currentRow = new DisposableTableRow(Enumerator.Current))
          {
            Parent.DefineData(Provider, currentRow, 1, string.Empty, 0, parentMode, path, UsedIdentifiers);
          }
        }

        // Raised after each defined row, with false as its argument.
        Parent.OnAutoDefineNewLine(new AutoDefineNewLineEventArgs(false));
        return 0;
      }
      catch (Exception ex)
      {
        LoggingHelper.LogExceptionDetails(ex, Parent.Logger);
        throw;
      }
    }

    /// <summary>
    /// The node owns both its enumerator and the table it was given, and it disposes the table too
    /// when that table is IDisposable.
    /// </summary>
    public int Dispose()
    {
      try
      {
        // This will also explicitly dispose the data readers for nested tables
        if (Enumerator != null)
        {
          Enumerator.Dispose();
          Enumerator = null;
        }

        if (Table is IDisposable)
        {
          (Table as IDisposable).Dispose();
        }

        return 0;
      }
      catch (Exception ex)
      {
        LoggingHelper.LogExceptionDetails(ex, Parent.Logger);
        throw;
      }
    }

    /// <summary>
    /// Enumerable that yields one fixed row once, through both the generic and the non-generic
    /// enumerator.
    /// </summary>
    private class SingleRowEnumerator : IEnumerable<ITableRow>
    {
      private readonly ITableRow _fixedRow;

      public SingleRowEnumerator(ITableRow fixedRow)
      {
        _fixedRow = fixedRow;
      }

      public IEnumerator<ITableRow> GetEnumerator()
      {
        yield return _fixedRow;
      }

      IEnumerator IEnumerable.GetEnumerator()
      {
        yield return _fixedRow;
      }
    }
  }
  
}
