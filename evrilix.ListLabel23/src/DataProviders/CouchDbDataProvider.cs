using System.Collections.ObjectModel;
using System.IO;


namespace evrilix.ListLabel23.DataProviders
{
  /// <summary>
  /// The CouchDB data provider fetches data directly from a CouchDB database for using in LL.
  /// Internally, JSON data structures are used to transfers the data from the database to LL.
  /// </summary>
  /// <seealso cref="IDataProvider" />
  public sealed class CouchDbDataProvider : IDataProvider
  {
    private JsonDataProvider _provider;
    private CouchDbDatabase _dataBase;
    private ViewInfo _viewInfo;
    private bool _initialized;

    public bool FlattenStructure { get; set; }
    public int ConnectionTimeout { get; set; }
    public string Username       { get; set; }
    public string Password       { get; set; }
    public string Domain         { get; set; }

    public CouchDbDataProvider(string serverUrl, string databaseName, string viewName, string serverPort, string username, string password, string domain)
    {
      FlattenStructure  = true;
      ConnectionTimeout = 10;
      Username = username;
      Password = password;
      Domain = domain;

      // The timeout and credentials are copied into the database object here. Changing
      // ConnectionTimeout, Username, Password or Domain afterwards does not affect any request.
      _dataBase = new CouchDbDatabase(serverUrl, databaseName, ConnectionTimeout, username, password, domain);
      // This must be set before GetAllViews, which appends the port to the server URL.
      _dataBase.Port = serverPort;

      // If several design documents hold a view with this name, the first one returned wins.
      foreach(ViewInfo view in _dataBase.GetAllViews())
      {
        if(view.ViewName == viewName)
        {
          _viewInfo = view;
          break;
        }
      }

      if(_viewInfo == null)
        throw new LL_BadDatabaseStructure_Exception("View \"" + viewName + "\" not found in database \"" + databaseName + "\"");
    }

    public CouchDbDataProvider(string serverUrl, string databaseName, string viewName, string serverPort) : this(serverUrl, databaseName, viewName, serverPort, string.Empty, string.Empty, string.Empty) { }
    public CouchDbDataProvider(string serverUrl, string databaseName, string viewName)                     : this(serverUrl, databaseName, viewName, "5984") {}


    #region IDataProvider Members

    public string QueryParameters  { get; set; }

    /// <summary>
    /// The view runs on the first access to SupportsAnyBaseTable, Tables, Relations, GetTable or GetRelation,
    /// and runs again on a later access only when that run threw. QueryParameters and FlattenStructure must
    /// be set before that access. Later changes are ignored.
    /// </summary>
    private void Init()
    {
      if (_initialized && _provider != null)
        return;
      _initialized = true;

      _provider = new JsonDataProvider((TextReader)_dataBase.ExecuteView(_viewInfo, QueryParameters));
      // The root table is named after the view.
      _provider.RootTableName = _viewInfo.ViewName;
      _provider.FlattenStructure = FlattenStructure;
    }

    bool IDataProvider.SupportsAnyBaseTable
    {
      get
      {
        Init();
        return ((IDataProvider)_provider).SupportsAnyBaseTable;
      }
    }

    ReadOnlyCollection<ITable> IDataProvider.Tables
    {
      get
      {
        Init();
        return ((IDataProvider) _provider).Tables;
      }
    }

    ReadOnlyCollection<ITableRelation> IDataProvider.Relations
    {
      get
      {
        Init();
        return ((IDataProvider) _provider).Relations;
      }
    }

    ITable IDataProvider.GetTable(string tableName)
    {
      Init();
      return ((IDataProvider) _provider).GetTable(tableName);
    }

    ITableRelation IDataProvider.GetRelation(string relationName)
    {
      Init();
      return ((IDataProvider) _provider).GetRelation(relationName);
    }

    #endregion


  }

}
