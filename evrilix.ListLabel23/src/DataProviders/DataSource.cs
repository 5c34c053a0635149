/*
 * Provides a designer component that builds a DbConnectionDataProvider on first use and forwards
 * IDataProvider calls to it. The provider type comes from ConnectionProperties.SourceType. Each
 * IDataProvider member calls Initialize first, which builds the provider only while _initialized
 * is false. Setting ConnectionProperties or SupportedElementTypes drops the current provider and
 * clears the flag, so the next access rebuilds it with the new values. The IListSource members
 * return only a placeholder list.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Data.Odbc;
using System.Diagnostics.CodeAnalysis;
using System.Drawing;

#pragma warning disable 1591

namespace evrilix.ListLabel23.DataProviders
{
	/// <summary>
	/// This data provider can be used to work with SQL Server, Access, Oracle and other supported databases.
	/// </summary>
	[CLSCompliant(true)]
	[DefaultProperty("ConnectionString")]
	[ToolboxItem(true)]
	[ToolboxBitmap(typeof(resfinder), "evrilix.ListLabel23.ListLabel.bmp")]
	[DesignTimeVisible(true)]
	[DesignerCategory("Component")]
	[Description("Data provider component to connect to diverse data sources.")]
	public sealed class DataSource : Component, IDataProvider, IListSource, ICanHandleUsedIdentifiers
	{
		private DbConnectionDataProvider _provider;
		private DataSourceConnectionProperties _dataSource;
		private bool _initialized;
		private DbConnectionElementTypes _supportedElementTypes;
		private string _identifierDelimiterFormat = "[{0}]";

		/// <summary>
		/// The container must not be null. The component registers itself with it.
		/// </summary>
		public DataSource(IContainer container)
		{
			ConnectionProperties = new DataSourceConnectionProperties();
			SupportedElementTypes = DbConnectionElementTypes.Table;
			container.Add(this);
		}

		public DataSourceConnectionProperties ConnectionProperties
		{
			get { return _dataSource; }
			set
			{
				// Clearing both the provider and the flag makes the next IDataProvider access
				// build a new provider from the new properties.
				_provider = null;
				_initialized = false;
				_dataSource = value;
			}
		}

		public string IdentifierDelimiterFormat
		{
			get { return _identifierDelimiterFormat; }
			set { _identifierDelimiterFormat = value; }
		}

		public DbConnectionElementTypes SupportedElementTypes
		{
			get { return _supportedElementTypes; }
			set
			{
				// We need to recreate the provider with the new constructor value.
				if (_provider != null)
				{
					// The old provider is disposed before the reference is cleared, and the new
					// element types are applied when Initialize runs again.
					_provider.Dispose();
					_provider = null;
				}

				_initialized = false;
				_supportedElementTypes = value;
			}
		}

		/// <summary>
		/// Get or set if this instance supports advanced filtering (i.e. Like, IS NULL, etc)
		/// </summary>
		public bool SupportsAdvancedFiltering
		{
			// Returns false until a provider exists. The setter does nothing before the first
			// IDataProvider access, and a rebuilt provider does not take over the earlier value.
			get { return _provider != null && _provider.SupportsAdvancedFiltering; }
			set
			{
				if (_provider != null)
					_provider.SupportsAdvancedFiltering = value;
			}
		}


		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (_provider != null)
				{
					_provider.Dispose();
				}
			}

			// Call the base class's Dispose() method.
			base.Dispose(disposing);
		}

		[SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")]
		private void Initialize()
		{
			if (!_initialized)
			{
				// Sql and SqlFile both use a SqlConnection. IdentifierDelimiterFormat is passed
				// only to the OleDb and ODBC providers. Any other source type throws.
				switch (ConnectionProperties.SourceType)
				{
					case DataSourceType.OleDb:
						_provider = new OleDbConnectionDataProvider(new System.Data.OleDb.OleDbConnection(ConnectionProperties.ConnectionString), IdentifierDelimiterFormat) { SupportedElementTypes = SupportedElementTypes };
						break;
					case DataSourceType.Odbc:
						_provider = new OdbcConnectionDataProvider(new OdbcConnection(ConnectionProperties.ConnectionString), IdentifierDelimiterFormat) { SupportedElementTypes = SupportedElementTypes };
						break;
					case DataSourceType.Sql:
					case DataSourceType.SqlFile:
						_provider = new SqlConnectionDataProvider(new System.Data.SqlClient.SqlConnection(ConnectionProperties.ConnectionString)) { SupportedElementTypes = SupportedElementTypes };
						break;
					default:
						throw new ListLabelException("DataSource not supported by List & Label");
				}

				// Set only after construction succeeds. If a constructor throws, the flag stays
				// false and the next access tries again.
				_initialized = true;
			}
		}

		bool IDataProvider.SupportsAnyBaseTable
		{
			get
			{
				Initialize();
				return _provider.SupportsAnyBaseTable;
			}
		}

		ReadOnlyCollection<ITable> IDataProvider.Tables
		{
			get
			{
				Initialize();
				return _provider.Tables;
			}
		}

		ReadOnlyCollection<ITableRelation> IDataProvider.Relations
		{
			get
			{
				Initialize();
				return _provider.Relations;
			}
		}

		ITable IDataProvider.GetTable(string tableName)
		{
			Initialize();
			return _provider.GetTable(tableName);
		}

		ITableRelation IDataProvider.GetRelation(string relationName)
		{
			Initialize();
			return _provider.GetRelation(relationName);
		}

		bool IListSource.ContainsListCollection
		{
			get { return false; }
		}

		IList IListSource.GetList()
		{
			return new List<string> { "Data source only for usage with List & Label." };
		}

		void ICanHandleUsedIdentifiers.SetUsedIdentifiers(ReadOnlyCollection<string> identifiers)
		{
			// Before any IDataProvider access, _provider is null and the identifiers are ignored.
			var usedIdentifiers = _provider as ICanHandleUsedIdentifiers;
			if (usedIdentifiers != null)
				usedIdentifiers.SetUsedIdentifiers(identifiers);
		}
	}

	[DefaultValue("")]
	[Description("The connection properties for this provider.")]
	public class DataSourceConnectionProperties
	{
		public string ConnectionString { get; set; }

		public DataSourceType SourceType { get; set; }

		public override string ToString()
		{
			// Returns ConnectionString, which is null until it is assigned.
			return ConnectionString;
		}
	}
}
#pragma warning restore 1591
