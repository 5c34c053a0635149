// DataSetBackedDataProvider (base of JsonDataProvider) and ObjectDataProvider, which GetDataProvider() creates for
// object collections: each loads its source into ADO.NET tables and serves them through the part's DataView providers.
using System;
using System.Collections;
using System.ComponentModel;
using System.Collections.ObjectModel;
using System.Data;
using System.Linq;

namespace evrilix.ListLabel23.DataProviders
{
	/// <summary>Base of the providers that fill a DataSet once and hand out its tables.</summary>
	public abstract class DataSetBackedDataProvider : IDataProvider
	{
		private IDataProvider _inner;

		protected abstract DataSet Load();

		private IDataProvider Inner => _inner ??= new DataViewManagerDataProvider(new DataViewManager(Load()));

		public bool SupportsAnyBaseTable => Inner.SupportsAnyBaseTable;
		public ReadOnlyCollection<ITable> Tables => Inner.Tables;
		public ReadOnlyCollection<ITableRelation> Relations => Inner.Relations;
		public ITable GetTable(string tableName) => Inner.GetTable(tableName);
		public ITableRelation GetRelation(string relationName) => Inner.GetRelation(relationName);
	}

	/// <summary>A collection of objects (IEnumerable, IListSource, BindingSource): one table of their public properties.</summary>
	public sealed class ObjectDataProvider : DataSetBackedDataProvider
	{
		private readonly object _source;
		public ObjectDataProvider(object source) { _source = source; }

		protected override DataSet Load()
		{
			IEnumerable items = _source is IListSource listSource ? listSource.GetList() : (IEnumerable)_source;
			var list = items.Cast<object>().ToList();
			var first = list.FirstOrDefault(o => o != null);
			var table = new DataTable(first == null ? "Data" : first.GetType().Name);
			var properties = first == null ? new PropertyDescriptorCollection(null) : TypeDescriptor.GetProperties(first);
			foreach (PropertyDescriptor property in properties)
				table.Columns.Add(property.Name, Nullable.GetUnderlyingType(property.PropertyType) ?? property.PropertyType);
			foreach (var item in list.Where(o => o != null))
				table.Rows.Add(properties.Cast<PropertyDescriptor>().Select(p => p.GetValue(item) ?? DBNull.Value).ToArray());
			var set = new DataSet();
			set.Tables.Add(table);
			return set;
		}
	}
}
