/*
 * Wraps an ITable so that it can be released through IDisposable, forwarding each table member to
 * the wrapped instance. Instances come only from GetDisposableTable, which turns a null table into
 * null. TryDispose disposes a wrapper and clears the caller's variable.
 */
namespace evrilix.ListLabel23.DataProviders
{
  using System;
  using System.Collections.Generic;
  using System.Collections.ObjectModel;
  using System.Security;
  using System.Security.Permissions;

  internal class DisposableTable : IDisposable
  {
    private bool disposed = false;
    public ITable Table { get; set; }

    private DisposableTable(ITable table)
    {
      Table = table;
    }

    ~DisposableTable()
    {
      this.Dispose(false);
    }
    
    public bool SupportsCount
    {
      get
      {
        return this.Table.SupportsCount;
      }
    }

    
    public bool SupportsSorting
    {
      get
      {
        return this.Table.SupportsSorting;
      }
    }

    public bool SupportsAdvancedSorting
    {
      get
      {
        return Table.SupportsAdvancedSorting;
      }
    }

    public bool SupportsFiltering
    {
      get
      {
        return this.Table.SupportsFiltering;
      }
    }

    public void ApplySort(string sortDescription)
    {
      this.Table.ApplySort(sortDescription);
    }

    public void ApplyFilter(string filter)
    {
      this.Table.ApplyFilter(filter);
    }

    public int Count
    {
      get
      {
        return this.Table.Count;
      }
    }

    
    public string TableName
    {
      get
      {
        return this.Table.TableName;
      }
    }

    public IEnumerable<ITableRow> Rows
    {
      get
      {
        return this.Table.Rows;
      }
    }

    public ReadOnlyCollection<string> SortDescriptions
    {
      get
      {
        return this.Table.SortDescriptions;
      }
    }

    public ITableRow SchemaRow
    {
      get
      {
        return this.Table.SchemaRow;
      }
    }

    public void Dispose()
    {
      this.Dispose(true);
      GC.SuppressFinalize(this);
    }

    /// <summary>
    /// The inner table is disposed at most once, and only on an explicit Dispose; the finalizer
    /// path leaves it alone and only sets the flag.
    /// </summary>
    protected virtual void Dispose(bool disposing)
    {
      if (!this.disposed)
      {
        if (disposing)
        {
          if (this.Table is IDisposable)
          {
            (this.Table as IDisposable).Dispose();
          }
        }

        this.disposed = true;
      }
    }
    
    /// <summary>
    /// The variable is passed by ref so it becomes null, and a second call with it does nothing.
    /// </summary>
    public static void TryDispose(ref DisposableTable table)
    {
      if (table != null)
      {
        table.Dispose();
        table = null;
      }
    }

    /// <summary>
    /// Returns null for a null table, so callers have to check the result.
    /// </summary>
    public static DisposableTable GetDisposableTable(ITable table)
    {
      if (table != null)
      {
        return new DisposableTable(table);
      }

      return null; 
    }
  }
}
