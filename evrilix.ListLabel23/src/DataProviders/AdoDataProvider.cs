using System;
using System.Data;
using System.Collections.ObjectModel;

namespace evrilix.ListLabel23.DataProviders
{
	/// <summary>
	/// Provides a standard implementation of <see cref="IDataProvider"/> interface to <see cref="ListLabel"/> and lets you use .NET data sources for <see cref="ListLabel"/> data binding.
	/// </summary>
	public sealed class AdoDataProvider : IDataProvider, IDisposable, ICanHandleUsedIdentifiers
	{
		/// <summary>
		/// Every interface member forwards to this inner provider. A view or a table gets a
		/// single-table provider, and a view manager or data set gets one that also exposes
		/// relations.
		/// </summary>
		private IDataProvider _provider;
		private bool disposed = false;
		/// <summary>
		/// Initializes a new instance of the <see cref="AdoDataProvider" /> class with a given <b>DataView</b> object.
		/// </summary>
		/// <param name="dataView">The <b>DataView</b> the data provider is wrapped around.</param>
		public AdoDataProvider(System.Data.DataView dataView)
		{
			_provider = new SingleTableDataProvider(new DataViewWrapper(dataView));
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="AdoDataProvider" /> class with a given <b>DataTable</b> object.
		/// </summary>
		/// <param name="dataTable">The <b>DataTable</b> the data provider is wrapped around.</param>
		public AdoDataProvider(System.Data.DataTable dataTable)
		{
			// The table is wrapped through its DefaultView, so a row filter already set on that
			// view becomes the base filter that later report filters are ANDed with.
			_provider = new SingleTableDataProvider(new DataViewWrapper(dataTable.DefaultView));
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="AdoDataProvider" /> class with a given <b>DataViewManager</b> object.
		/// </summary>
		/// <param name="dataViewManager">The <b>DataViewManager</b> the data provider is wrapped around.</param>
		public AdoDataProvider(System.Data.DataViewManager dataViewManager)
		{
			_provider = new DataViewManagerDataProvider(dataViewManager);
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="AdoDataProvider" /> class with a given <b>DataSet</b> object.
		/// </summary>
		/// <param name="dataSet">The <b>DataSet</b> the data provider is wrapped around.</param>
		public AdoDataProvider(System.Data.DataSet dataSet)
		{
			// The DataSet's DefaultViewManager is used, so its per-table DataViewSettings supply
			// the base row filters.
			_provider = new DataViewManagerDataProvider(dataSet.DefaultViewManager);
		}

		/// <summary>
		/// Releases all resources used by this instance.
		/// </summary>
		public void Dispose()
		{
			Dispose(true);
			GC.SuppressFinalize(this);
		}

		/// <summary>
		/// Finalizes an instance of the <see cref="AdoDataProvider" /> class.
		/// </summary>
		~AdoDataProvider()
		{
			Dispose(false);
		}

		/// <summary>
		/// The inner provider is disposed only on an explicit Dispose, never from the finalizer.
		/// The flag makes repeated calls do nothing.
		/// </summary>
		private void Dispose(bool disposing)
		{
			if (!this.disposed)
			{
				if (disposing)
				{
					// Inner providers that do not implement IDisposable are simply skipped.
					if (_provider is IDisposable)
					{
						(_provider as IDisposable).Dispose();
					}
				}
				this.disposed = true;
			}
		}

		#region IDataProvider implementation

		bool IDataProvider.SupportsAnyBaseTable
		{
			get { return _provider.SupportsAnyBaseTable; }
		}

		ReadOnlyCollection<ITable> IDataProvider.Tables
		{
			get { return _provider.Tables; }
		}

		ReadOnlyCollection<ITableRelation> IDataProvider.Relations
		{
			get { return _provider.Relations; }
		}

		ITable IDataProvider.GetTable(string tableName)
		{
			return _provider.GetTable(tableName);
		}

		ITableRelation IDataProvider.GetRelation(string relationName)
		{
			return _provider.GetRelation(relationName);
		}

		#endregion IDataProvider implementation

		#region ICanHandleUsedIdentifiers

		/// <summary>
		/// <b>This method mostly is used internally by <see cref="ListLabel"/>.</b>
		/// Tells the data provider to retrieve required data sets including the use of certain aggregate functions. 
		/// This method enables/disables data set construction on the ADO.NET provider and provides the identifiers needed in the supplied list.
		/// Only non-aggregated columns and special columns will appear here.
		/// On the other hand, this method also tells the data provider not to construct datasets that aren't used for data visualization; 
		/// <see cref="ListLabel"/> normally doesn't require fields in parent tables (<b>FROM</b>).
		/// </summary>
		/// <param name="identifiers">List containing identifiers used in the supplied list.</param>
		public void SetUsedIdentifiers(ReadOnlyCollection<string> identifiers)
		{
			(_provider as ICanHandleUsedIdentifiers).SetUsedIdentifiers(identifiers);
		}

		#endregion ICanHandleUsedIdentifiers	
	}
}
