/*
 * Exposes every table and relation of a DataViewManager's DataSet as ITable and ITableRelation
 * wrappers. The Tables and Relations lists are built once on first read and cached, while GetTable
 * and GetRelation build a fresh wrapper on each call and return null for an unknown name.
 * SetUsedIdentifiers only reaches the cached table wrappers, so Tables must be read before it is
 * called.
 */
using System;
using System.Data;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;

namespace evrilix.ListLabel23.DataProviders
{

	internal sealed class DataViewManagerDataProvider : IDataProvider, ICanHandleUsedIdentifiers
	{
		DataViewManager _dataViewManager;
		List<ITable> _tables;
		List<ITableRelation> _relations;

		#region IDataProvider members

		bool IDataProvider.SupportsAnyBaseTable
		{
			get
			{
				return true;
			}
		}

		public DataViewManagerDataProvider(DataViewManager dataViewManager)
		{
			_dataViewManager = dataViewManager;
		}

		ReadOnlyCollection<ITable> IDataProvider.Tables
		{
			get
			{
				if (_tables == null)
				{
					_tables = new List<ITable>();
					foreach (DataTable table in _dataViewManager.DataSet.Tables)
					{
						// Each view is created by the manager, so it starts with that table's
						// DataViewSettings, such as its RowFilter.
						_tables.Add(new DataViewWrapper(_dataViewManager.CreateDataView(table)));
					}
				}
				return _tables.AsReadOnly();
			}
		}

		ReadOnlyCollection<ITableRelation> IDataProvider.Relations
		{
			get
			{
				if (_relations == null)
				{
					_relations = new List<ITableRelation>();
					foreach (DataRelation relation in _dataViewManager.DataSet.Relations)
					{
						_relations.Add(new DataRelationWrapper(relation));
					}
				}
				return _relations.AsReadOnly();
			}
		}

		ITable IDataProvider.GetTable(string tableName)
		{
			if (!_dataViewManager.DataSet.Tables.Contains(tableName))
				return null;
			return new DataViewWrapper(_dataViewManager.CreateDataView(_dataViewManager.DataSet.Tables[tableName]));
		}

		ITableRelation IDataProvider.GetRelation(string relationName)
		{
			DataRelation relation = _dataViewManager.DataSet.Relations[relationName];
			if (relation != null)
				return new DataRelationWrapper(relation);
			return null;
		}

		[EditorBrowsable( EditorBrowsableState.Never)]
		public void SetUsedIdentifiers(ReadOnlyCollection<string> identifiers)
		{
			var helper = new UsedIdentifierHelper(identifiers);
			foreach ( ITable table in _tables )
			{
				ReadOnlyCollection<string> localIdentifiers = helper.GetIdentifiersForTable(this, table.TableName, false);
				// A table with no matching identifiers is skipped and keeps its earlier list; its
				// wrapper reads an empty list as all columns.
				if (localIdentifiers.Count > 0)
					(table as ICanHandleUsedIdentifiers).SetUsedIdentifiers(localIdentifiers);
			}

		}

		#endregion
	}
}
