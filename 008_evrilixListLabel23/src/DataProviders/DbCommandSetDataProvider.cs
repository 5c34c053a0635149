// Providers that GetDataProvider() creates for commands, connections and object collections: each loads
// its source into ADO.NET tables and serves them through the part's DataView providers.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Data;
using System.Data.Common;
using System.Data.Odbc;
using System.Data.OleDb;
using System.Data.SqlClient;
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

	/// <summary>A set of named database commands; each command's result is one table.</summary>
	public class DbCommandSetDataProvider : DataSetBackedDataProvider
	{
		private readonly List<KeyValuePair<string, IDbCommand>> _commands = new List<KeyValuePair<string, IDbCommand>>();

		/// <summary>Reuses the column objects of the first row for the following ones.</summary>
		public bool ColumnCaching { get; set; } = true;

		public void AddCommand(IDbCommand command, string tableName) => _commands.Add(new KeyValuePair<string, IDbCommand>(tableName, command));

		protected override DataSet Load()
		{
			var set = new DataSet();
			foreach (var pair in _commands)
			{
				var connection = pair.Value.Connection;
				bool open = connection.State == ConnectionState.Open;
				if (!open) connection.Open();
				try
				{
					using (var reader = pair.Value.ExecuteReader())
						set.Tables.Add(pair.Key).Load(reader);
				}
				finally
				{
					if (!open) connection.Close();
				}
			}
			return set;
		}
	}

	/// <summary>All tables and views of a database connection, each read as "SELECT * FROM table".</summary>
	public class DbConnectionDataProvider : DbCommandSetDataProvider
	{
		private readonly IDbConnection _connection;
		private bool _added;

		protected DbConnectionDataProvider(IDbConnection connection) { _connection = connection; }

		public bool SupportsAdvancedFiltering => false;

		protected override DataSet Load()
		{
			if (!_added)
			{
				_added = true;
				bool open = _connection.State == ConnectionState.Open;
				if (!open) _connection.Open();
				try
				{
					foreach (DataRow row in ((DbConnection)_connection).GetSchema("Tables").Rows)
					{
						string name = row["TABLE_NAME"].ToString();
						var command = _connection.CreateCommand();
						command.CommandText = "SELECT * FROM " + QuoteIdentifier(name);
						AddCommand(command, name);
					}
				}
				finally
				{
					if (!open) _connection.Close();
				}
			}
			return base.Load();
		}

		/// <summary>Table names come from the database's own schema; they are quoted, as identifiers cannot be parameters.</summary>
		protected virtual string QuoteIdentifier(string name) => "\"" + name.Replace("\"", "\"\"") + "\"";
	}

	public sealed class SqlConnectionDataProvider : DbConnectionDataProvider
	{
		public SqlConnectionDataProvider(SqlConnection connection) : base(connection) { }
		protected override string QuoteIdentifier(string name) => "[" + name.Replace("]", "]]") + "]";
	}

	public sealed class OleDbConnectionDataProvider : DbConnectionDataProvider
	{
		public OleDbConnectionDataProvider(OleDbConnection connection) : base(connection) { }
	}

	public sealed class OdbcConnectionDataProvider : DbConnectionDataProvider
	{
		public OdbcConnectionDataProvider(OdbcConnection connection) : base(connection) { }
	}

	/// <summary>Oracle connections are opened by their factory from the connection string, with no client assembly referenced.</summary>
	public sealed class OracleConnectionDataProvider : DbConnectionDataProvider
	{
		public OracleConnectionDataProvider(string connectionString) : base(CreateConnection(connectionString)) { }

		private static IDbConnection CreateConnection(string connectionString)
		{
			var connection = DbProviderFactories.GetFactory("Oracle.ManagedDataAccess.Client").CreateConnection();
			connection.ConnectionString = connectionString;
			return connection;
		}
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
