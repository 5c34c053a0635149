// DataSetBackedDataProvider, the base of JsonDataProvider: loads its source into ADO.NET tables and serves them through
// the part's DataView providers.
using System.Collections.ObjectModel;
using System.Data;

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
}
