using System;
using System.Collections.ObjectModel;
using System.Text;

#pragma warning disable 1591

namespace evrilix.ListLabel23.DataProviders
{

	/// <summary>
	/// <para>Implements a data source that retrieves data from a RESTful service. With this data source,
	/// you can initially provide a RESTful URL, e.g. "http://services.odata.org/Northwind/Northwind.svc/Products",
	/// and List &amp; Label will then fetch the data from the service. List &amp; Label will automatically
	/// discover the available tables and their data. To create relations, a user can then use the UI to create such
	/// relations. </para>
	/// <para>If the RestDataProvider supports the relevant operations (filter, sorting etc.) on the server side, List &amp; Label
	/// will indeed execute such operations on the server side. </para>
	/// <para>Note: the data provider needs a running RESTful service. The service can be deployed
	/// to your own web server, or you use Microsoft Azure for hosting your web services online. </para>
	/// </summary>
	/// <seealso cref="IDataProvider"/>
	public sealed class RestDataProvider : IDataProvider, ISupportsLogger
	{
		/// <summary>
		/// Set before the download starts; Init runs again on a later access when the
		/// download or parsing throws.
		/// </summary>
		private bool _initialized;
		private ILlLogger _logger;
		private IDataProvider _provider;
		private string _username;
		private string _domain;
		private string _password;

		/// <summary>Constructs a new RestDataProvider with the supplied URL.</summary>
		/// <param name="url">The REST URL. The service can return XML or JSON data. </param>
		public RestDataProvider(string url)
			: this(url, "", "", "")
		{
		}

		/// <summary>Constructs a new RestDataProvider with the supplied URL, username, password and domain.</summary>
		/// <param name="url">The REST URL. The service can return XML or JSON data. </param>
		/// <param name="username">Username.</param>
		/// <param name="password">Password</param>
		/// <param name="domain">Domain</param>
		/// <remarks>The data provider will provide the credentials (Username, Password, Domain) when accessing the URL.</remarks>
		public RestDataProvider(string url, string username, string password, string domain)
		{
			Url = url;
			_username = username;
			// Only password and domain default to empty; credentials are attached only when a
			// username is given.
			_password = password ?? string.Empty;
			_domain = domain ?? string.Empty;

			// In seconds. It is read once, when Init creates the client, so changing it after the
			// first access has no effect.
			ConnectionTimeout = 10;
		}

		/// <summary>
		/// Indicates if this instance supports filtering on more than one base table in a single request
		/// </summary>
		/// <value>
		/// Always false for <see cref="RestDataProvider"/>
		/// </value>
		bool IDataProvider.SupportsAnyBaseTable => false;

		void Init()
		{
			if (_initialized && _provider != null)
				return;
			_initialized = true;

			var client = new TimeoutWebClient(ConnectionTimeout);
			client.Encoding = Encoding.UTF8;
			if (!string.IsNullOrEmpty(_username))
			{
				client.Credentials = new System.Net.NetworkCredential(_username, _password, _domain);
			}

			try
			{
				// Trimmed so that leading whitespace or line breaks do not hide the '<' that marks
				// an XML document.
				var data = client.DownloadString(Url).Trim();

				// Every response not starting with '<' is handed to the JSON parser; there is no
				// content-type check.
				if (data.StartsWith("<")) //  XML
				{
					var doc = new System.Xml.XmlDocument();
					doc.LoadXml(data);
					// Nested XML elements are flattened into tables, including elements that carry
					// no attributes.
					_provider = new XmlDataProvider(doc) { FlattenStructure = true, FlattenNodesWithNoAttributes = true };
				}
				else
				{
					_provider = new JsonDataProvider(data);
				}
			}
			catch (Exception ex)
			{
				// Logged with the URL, then rethrown unchanged so callers see the original
				// exception and stack.
				Logger.Error(LogCategory.DataProvider, "RESTDataProvider: Exception while loading document ('{0}'): {1}", Url, ex);
				throw;
			}
		}

		/// <summary>
		/// Falls back to the shared debug-output logger until SetLogger supplies one.
		/// </summary>
		private ILlLogger Logger => _logger ?? LoggingHelper.LlCoreDebugOutputLogger;

		/// <summary>Sets/replaces the current logger used by this data provider.</summary>
		/// <param name="logger">The logger to use <seealso cref="ILlLogger"/>logger</param>
		/// <param name="overrideExisting">True, to replace any existing logger with the supplied one; False, to keep existing loggers</param>
		public void SetLogger(ILlLogger logger, bool overrideExisting)
		{
			// The first logger set wins unless overrideExisting is true.
			if (_logger == null || overrideExisting)
				_logger = logger;
		}

		/// <summary>
		/// The list of top-level tables exposed by the Rest data source. 
		/// </summary>
		/// <value>
		/// A list of <see cref="ITable"/> which can be used for List &amp; Label printing.
		/// </value>
		ReadOnlyCollection<ITable> IDataProvider.Tables
		{
			get
			{
				// Loads the document on first access to any table or relation member.
				Init();
				return _provider.Tables;
			}
		}

		/// <summary>
		/// A list of relations between tables (<see cref="ITableRelation"/>).
		/// </summary>
		/// <value>
		/// A list of <see cref="ITableRelation"/> which can be used for List &amp; Label printing.
		/// </value>
		ReadOnlyCollection<ITableRelation> IDataProvider.Relations
		{
			get
			{
				Init();
				return _provider.Relations;
			}
		}

		/// <summary>
		/// Returns the table with the given name.
		/// </summary>
		/// <param name="tableName">Name of the table (including schema if applicable).</param>
		/// <returns>A <see cref="ITable"/> object with the given name.</returns>
		/// <exception cref="System.ArgumentException">No table with the given name could be found.</exception>
		ITable IDataProvider.GetTable(string tableName)
		{
			Init();
			return _provider.GetTable(tableName);
		}

		/// <summary>
		/// Gets a defined relation with the given name.
		/// </summary>
		/// <param name="relationName">Name of the relation.</param>
		/// <returns>A <see cref="ITableRelation"/> object with the given name. Or <c>null</c> if no such relation has been defined.</returns>
		ITableRelation IDataProvider.GetRelation(string relationName)
		{
			Init();
			return _provider.GetRelation(relationName);
		}


		/// <summary>
		/// The root URL to the RESTful webservice
		/// </summary>
		/// <value>
		/// The URL.
		/// </value>
		public string Url { get; private set; }


		/// <summary>
		/// Timeout for connecting to the Rest service
		/// </summary>
		/// <value>
		/// New timeout [sec]
		/// </value>
		public int ConnectionTimeout { get; set; }
	}
}

#pragma warning restore 1591
