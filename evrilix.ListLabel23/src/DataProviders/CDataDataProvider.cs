/*
 * Exposes tables from ADO.NET providers picked by an enum, for List & Label. The public
 * constructor creates the connection through DbProviderFactories and stores the table filter and
 * element types. Init opens the connection once, reads the "Tables" schema and registers one
 * SELECT command per table that passes the filters, then closes the connection. GetObjectData and
 * the private serialization constructor write and read the same keys, with a version number. The
 * connection string is stored so the connection can be rebuilt on load.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Data;
using System.Data.Common;
using System.Diagnostics.CodeAnalysis;
using System.Reflection;
using System.Runtime.Serialization;
using System.Security.Permissions;

#pragma warning disable 1591

namespace evrilix.ListLabel23.DataProviders
{
	/// <summary>
	/// This data provider can be used to work with CData data sources like Excel and QuickBooks.
	/// </summary>
	[Serializable]
	public sealed class CDataDataProvider : DbConnectionDataProvider, ISerializable
	{
		#region Public Interface

		/// <summary>
		/// The Description strings are the provider invariant names. Members 0–20 and 21–41 list
		/// the same sources in the same order, so each RSSBus member is its counterpart plus 21,
		/// for example Excel = 0 and RSSBusExcel = 21.
		/// </summary>
		public enum CDataProviderInvariantName
		{
			[Description("System.Data.CData.Excel")]						Excel = 0,
			[Description("System.Data.CData.Core")]							Core = 1,
			[Description("System.Data.CData.QuickBooks")]					QuickBooks = 2,
			[Description("System.Data.CData.SharePoint")]					SharePoint = 3,
			[Description("System.Data.CData.OData")]						OData = 4,
			[Description("System.Data.CData.PowerShell")]					PowerShell = 5,
			[Description("System.Data.CData.GoogleSheets")]					GoogleSheets = 6,
			[Description("System.Data.CData.Twitter")]						Twitter = 7,
			[Description("System.Data.CData.Salesforce")]					Salesforce = 8,
			[Description("System.Data.CData.Google")]						Google = 9,
			[Description("System.Data.CData.SAP")]							SAP = 10,
			[Description("System.Data.CData.OFX")]							OFX = 11,
			[Description("System.Data.CData.SimpleDB")]						SimpleDB = 12,
			[Description("System.Data.CData.Email")]						Email = 13,
			[Description("System.Data.CData.DynamicsCRM")]					DynamicsCRM = 14,
			[Description("System.Data.CData.LDAP")]							LDAP = 15,
			[Description("System.Data.CData.Facebook")]						Facebook = 16,
			[Description("System.Data.CData.RSS")]							RSS = 17,
			[Description("System.Data.CData.Gmail")]						GMAIL = 18,
			[Description("System.Data.CData.GoogleApps")]					GoogleApps = 19,
			[Description("System.Data.CData.QuickBooksIDS")]				QuickBooksIDS = 20,
			[Description("System.Data.RSSBus.Excel")]						RSSBusExcel = 21,
			[Description("System.Data.RSSBus.Core")]						RSSBusCore = 22,
			[Description("System.Data.RSSBus.QuickBooks")]					RSSBusQuickBooks = 23,
			[Description("System.Data.RSSBus.SharePoint")]					RSSBusSharePoint = 24,
			[Description("System.Data.RSSBus.OData")]						RSSBusOData = 25,
			[Description("System.Data.RSSBus.PowerShell")]					RSSBusPowerShell = 26,
			[Description("System.Data.RSSBus.GoogleSheets")]				RSSBusGoogleSheets = 27,
			[Description("System.Data.RSSBus.Twitter")]						RSSBusTwitter = 28,
			[Description("System.Data.RSSBus.Salesforce")]					RSSBusSalesforce = 29,
			[Description("System.Data.RSSBus.Google")]						RSSBusGoogle = 30,
			[Description("System.Data.RSSBus.SAP")]							RSSBusSAP = 31,
			[Description("System.Data.RSSBus.OFX")]							RSSBusOFX = 32,
			[Description("System.Data.RSSBus.SimpleDB")]					RSSBusSimpleDB = 33,
			[Description("System.Data.RSSBus.Email")]						RSSBusEmail = 34,
			[Description("System.Data.RSSBus.DynamicsCRM")]					RSSBusDynamicsCRM = 35,
			[Description("System.Data.RSSBus.LDAP")]						RSSBusLDAP = 36,
			[Description("System.Data.RSSBus.Facebook")]					RSSBusacebook = 37,
			[Description("System.Data.RSSBus.RSS")]							RSSBusRSS = 38,
			[Description("System.Data.RSSBus.Gmail")]						RSSBusGMAIL = 39,
			[Description("System.Data.RSSBus.GoogleApps")]					RSSBusGoogleApps = 40,
			[Description("System.Data.RSSBus.QuickBooksIDS")]				RSSBusQuickBooksIDS = 41
		}
		
		/// <summary>
		/// Gets the table names to provide for designers (eg to select from multiple tables from a file)
		/// </summary>
		/// <value>The table names.</value>
		public ReadOnlyCollection<string> TableNames
		{
			get; private set;
		}

		/// <summary>
		/// Used by Init to apply the GMAIL name rewrite and written to the serialized state, so it
		/// must hold the value the connection was created with.
		/// </summary>
		private CDataProviderInvariantName ProviderInvariantName { get; set; }

		private CDataDataProvider()
		{
		}

		/// <summary>
		/// Reads the keys written by GetObjectData. A version 1 stream has no
		/// SupportsAdvancedFiltering entry, so the property keeps its default of false. A version 2
		/// stream restores it as well.
		/// </summary>
		private CDataDataProvider(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			int version = info.GetInt32("CDataConnectionDataProvider.Version");

			if (version >= 1)
			{
				// The provider name must be restored before the connection, because it selects the
				// factory used to create it.
				ProviderInvariantName = (CDataProviderInvariantName)info.GetValue("ProviderInvariantName", typeof(CDataProviderInvariantName));
				Connection = CreateDbConnection(DbCommandSetDataProviderHelper.StringValueOf(ProviderInvariantName), info.GetString("ConnectionString"));
				Connection.ConnectionString = info.GetString("ConnectionString");

				TableNames = (ReadOnlyCollection<string>)info.GetValue("TableNames", typeof(ReadOnlyCollection<string>));
				SupportedElementTypes = (DbConnectionElementTypes)info.GetInt32("SupportedElementTypes");
				Provider.CancelBeforeClose = false;
			}
			if (version >= 2)
			{
				this.SupportsAdvancedFiltering = info.GetBoolean("SupportsAdvancedFiltering");
			}
		}

		/// <summary>
		/// This constructor takes a connection string, optionally restricting the returned tables
		/// and takes care of CData types by itself.
		/// </summary>
		/// <param name="connectionString">The cdata connection string used for accessing the data.</param>
		/// <param name="providerInvariantName">The provider invariant name of the CData provider.</param>
		/// <param name="tableNames">Collection of strings identifying the table names to return in the data provider (optional)</param>
		public CDataDataProvider(string connectionString, CDataProviderInvariantName providerInvariantName, ReadOnlyCollection<string> tableNames)
		{
			// A null filter becomes an empty list. Init reads an empty list as "no restriction",
			// so every table is kept.
			TableNames = tableNames ?? new List<string>().AsReadOnly();

			// The enum value is turned into a provider name string by the helper. That string
			// selects the registered DbProviderFactory, and a failed lookup throws out of this
			// constructor.
			Connection = CreateDbConnection(DbCommandSetDataProviderHelper.StringValueOf(providerInvariantName), connectionString);


			SupportedElementTypes = DbConnectionElementTypes.Table;
			Provider.CancelBeforeClose = false;
			Provider.SupportGetCount = false;
			ProviderInvariantName = providerInvariantName;
			SupportsAdvancedFiltering = false;


			// The substring test matches both GoogleSheets and RSSBusGoogleSheets. Sorting is
			// turned off only for these two.
			if (DbCommandSetDataProviderHelper.StringValueOf(providerInvariantName).Contains("GoogleSheets"))
			{
				this.SupportSorting = false;
			}
		}

		public CDataDataProvider(string connectionString, CDataProviderInvariantName providerInvariantName)
			: this(connectionString, providerInvariantName, null)
		{
		}

		/// <summary>
		/// The supported element types for returning tables/views/aliases/synonyms.
		/// </summary>
		/// <value>The supported element types.</value>
		public DbConnectionElementTypes SupportedElementTypes { get; set; }

		public static CDataProviderInvariantName? GetInvariantNameFromString(string invariantName)
		{
			// Scans every enum member and compares its DescriptionAttribute text with an ordinal,
			// case-sensitive ==. For example, "System.Data.RSSBus.Excel" returns RSSBusExcel. Any
			// string that is not an exact match, including one that differs only in case, returns
			// null. Indexing the attribute array with [0] relies on every member having a
			// Description.
			foreach (var provInvariantName in (CDataProviderInvariantName[])Enum.GetValues(typeof(CDataProviderInvariantName)))
			{
				MemberInfo memberInfo = provInvariantName.GetType().GetMember(provInvariantName.ToString())[0];
				if (memberInfo != null)
				{
					DescriptionAttribute attribute = (DescriptionAttribute)memberInfo.GetCustomAttributes(typeof(DescriptionAttribute), false)[0];
					if (invariantName == attribute.Description)
					{
						return provInvariantName;
					}
				}
			}
			return null;
		}

		/// <summary>
		/// Returns null when the connection string is null. When the factory lookup or the
		/// connection string assignment fails, the error is written to the console and the
		/// exception is rethrown.
		/// </summary>
		private static DbConnection CreateDbConnection(string providerName, string connectionString)
		{
			DbConnection connection = null;

			if (connectionString != null)
			{
				// Assume failure.
				try
				{
					// Create the DbProviderFactory and DbConnection.
					connection = DbProviderFactories.GetFactory(providerName).CreateConnection();
					// GetFactory throws an ArgumentException when no provider with that invariant
					// name is registered. Such failures land in the catch below.
					connection.ConnectionString = connectionString;
				}
				catch (Exception e)
				{
					// Set the connection to null if it was created.
					if (connection != null)
					{
						connection = null;
					}
					// Display the exception message.
					Console.WriteLine(e.Message);
					throw;
				}
			}
			return connection;
		}


		#endregion


		#region implementation internals

		public override bool SupportsAdvancedFiltering { get; set; }

		/// <summary>
		/// Initialize the provider, ie. enumerate the available tables.
		/// </summary>
		[SuppressMessage("Microsoft.Security", "CA2100:Review SQL queries for security vulnerabilities")]
		protected override void Init()
		{
			// Initialized is set in the finally block, so the table enumeration runs at most once
			// per instance, even when it throws.
			if (Initialized)
				return;

			// Tables with these names are still enumerated, but the check below gives them no
			// command, so they never appear as tables.
			var unsuportedTables = new List<string> { "AuthorizationServer", "BusinessProcessFlowInstance", "CalendarRule", "DocumentsACL", "GDrive", "GDriveACL", "MailMessages" };
			DbCommand command;
			var connection = (DbConnection)Connection;

			// Attempt to open the connection.
			if (Connection.State != ConnectionState.Open)
				Connection.Open();

			try
			{
				// Enumerate all tables.
				DataTable tables = ((DbConnection)Connection).GetSchema("Tables");
				DataProviderHelper.LogDataTableStructure(Logger, tables);


				// Returning here still runs the finally block, which closes the connection and
				// marks the provider initialized.
				if (tables == null) return;
				foreach (DataRow row in tables.Rows)
				{
					var tableName = row["TABLE_NAME"].ToString();
					var tableType = row["TABLE_TYPE"].ToString();

					if (SuppressAddTableOrRelation(tableName, null))
						continue;

					// The ToUpper check makes any type text containing "view" count as a view, for
					// example "SYSTEM VIEW". Every other type is treated as a table.
					if (tableType.ToUpper().Contains("VIEW"))
					{
						// A row is skipped when the matching bit is not set in
						// SupportedElementTypes. The public constructor sets only Table, so views
						// are dropped by default.
						if (0 == (SupportedElementTypes & DbConnectionElementTypes.View))
							continue;
					}
					else
					{
						if (0 == (SupportedElementTypes & DbConnectionElementTypes.Table))
							continue;
					}


					// Applies the name filter only when it is non-empty. The match is exact and
					// case-sensitive.
					if (TableNames.Count > 0 && !TableNames.Contains(tableName))
						continue;


					command = connection.CreateCommand();
					if (!unsuportedTables.Contains(tableName))
					{
						// Closing brackets are doubled so the name stays inside one bracketed
						// identifier. For example, a]b becomes SELECT * FROM [a]]b].
						command.CommandText = string.Format("SELECT * FROM [{0}]", tableName.Replace("]", "]]"));


						if (!string.IsNullOrEmpty(command.CommandText))
							command.Connection = connection;
						if (ProviderInvariantName == CDataProviderInvariantName.GMAIL)
						{
							// Only GMAIL is rewritten, not RSSBusGMAIL. The registered name
							// changes, for example "Sent Mail/Drafts" becomes "Sent_Mail_Drafts",
							// while the query text above keeps the original name.
							tableName = tableName.Replace("/", "_").Replace(" ", "_");
						}
						AddCommand(command, tableName, "[{0}]");
					}
				}

				return;
			}
			finally
			{
				// Runs on every exit path, including exceptions from GetSchema or AddCommand, so
				// the connection is closed after enumeration.
				Connection.Close();
				Initialized = true;
			}
		}

		protected override void OnTranslateFilterSyntax(object sender, TranslateFilterSyntaxEventArgs e)
		{
			base.OnTranslateFilterSyntax(sender, e);
			// Handled is set after the base translation whatever that translation did.
			e.Handled = true;
		}

		/// <summary>
		/// Serializes the data provider to the specified <see cref="SerializationInfo"/>.
		/// </summary>
		/// <param name="info">Serialization information</param>
		/// <param name="context">Streaming context</param>
		[SecurityPermission(SecurityAction.Demand, SerializationFormatter = true)]
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);

			// Bump this number when keys are added. The serialization constructor reads each key
			// only when the stored version is at least the version that introduced it.
			info.AddValue("CDataConnectionDataProvider.Version", 2);

			// The runtime type of the collection is recorded, and the serialization constructor
			// casts the stored value back to ReadOnlyCollection<string>.
			info.AddValue("TableNames", TableNames, TableNames.GetType());
			info.AddValue("ProviderInvariantName", ProviderInvariantName);
			info.AddValue("ConnectionString", Connection.ConnectionString);
			// Stored as int and cast back to DbConnectionElementTypes on load.
			info.AddValue("SupportedElementTypes", (int)SupportedElementTypes);
			info.AddValue("SupportsAdvancedFiltering", SupportsAdvancedFiltering);
		}

		#endregion
	}
}

#pragma warning restore 1591
