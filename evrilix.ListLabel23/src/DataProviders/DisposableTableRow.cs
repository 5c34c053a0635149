/*
 * Forwards every ITableRow member to a wrapped row and disposes that row when the wrapper is
 * disposed. The proxy node uses it in using blocks around the enumerator's current row.
 */
namespace evrilix.ListLabel23.DataProviders
{
  using System;
  using System.Collections.ObjectModel;
  using System.Security;
  using System.Security.Permissions;

  internal class DisposableTableRow : ITableRow, IDisposable
  {
    private bool disposed = false;
    public ITableRow Row { get; set; }

    public DisposableTableRow(ITableRow tableRow)
    {
      Row = tableRow;
    }

    ~DisposableTableRow()
    {
      this.Dispose(false);
    }

    public ReadOnlyCollection<ITableColumn> Columns
    {
      get
      {
        return this.Row.Columns;
      }
    }


    public bool SupportsGetParentRow
    {
      get
      {
        return this.Row.SupportsGetParentRow;
      }
    }


    public string TableName
    {
      get
      {
        return this.Row.TableName;
      }
    }

    public ITable GetChildTable(ITableRelation relation)
    {
      return this.Row.GetChildTable(relation); 
    }

    public ITableRow GetParentRow(ITableRelation relation)
    {
      return this.Row.GetParentRow(relation);
    }

    public void Dispose()
    {
      this.Dispose(true);
      GC.SuppressFinalize(this);
    }

    /// <summary>
    /// The inner row is disposed at most once and only when it implements IDisposable; the
    /// finalizer path sets the flag and leaves the row alone.
    /// </summary>
    protected virtual void Dispose(bool disposing)
    {
      if (!this.disposed)
      {
        if (disposing)
        {
          if (this.Row is IDisposable)
          {
            (this.Row as IDisposable).Dispose();
          }
        }

        this.disposed = true;
      }
    }
  }
}
