using System;
using System.Collections.ObjectModel;
using System.IO;


namespace evrilix.ListLabel23.DataProviders
{
  internal sealed class CouchDbDatabase
  {
    public string ServerUrl            { get; private set; }
    public string DatabaseName         {  get; private set; }
    public string Port                 { get; set; }
    public int    ConnectionTimeout    { get; private set; }
    public string Username             { get; private set; }
    public string Password             { get; private set; }
    public string Domain               { get; private set; }

    /// <summary>
    /// Initializes a new instance of the <see cref="CouchDbDatabase"/> class.
    /// </summary>
    /// <param name="serverUrl">The server URL.</param>
    /// <param name="databaseName">The database name.</param>
    /// <param name="connectionTimeout">The connection timeout.</param>
    /// <param name="username">The user name.</param>
    /// <param name="password">The password.</param>
    /// <param name="domain">The domain.</param>
    public CouchDbDatabase(string serverUrl, string databaseName, int connectionTimeout, 
                           string username, string password, string domain)
    {
      ServerUrl = serverUrl;
      DatabaseName = databaseName;
      // This is the default port. Callers may overwrite it before GetAllViews builds the URL.
      Port = "5984";
      ConnectionTimeout = connectionTimeout;
      Username = username;
      Password = password;
      Domain = domain;
    }


    /// <summary>
    /// Gets all the existing design views with design document identification.
    /// </summary>
    /// <returns>An array of CouchView discription with all existing views from the
    ///          design documents</returns>
    public ReadOnlyCollection<ViewInfo> GetAllViews()
    {
      // prepare connection string
      if(!ServerUrl.StartsWith("http://") && !ServerUrl.StartsWith("https://"))
        ServerUrl = "http://" + ServerUrl;

      // The port is appended here, so ExecuteView builds on this rewritten ServerUrl. GetAllViews
      // must run before ExecuteView, and Port must be set before GetAllViews.
      if(!ServerUrl.EndsWith(":" + Port))
        ServerUrl = ServerUrl + ":" + Port;
      // This key range covers every document id that starts with "_design/", because '0' follows
      // '/' in ASCII. The range holds only design documents.
      string request = ServerUrl + "/" + DatabaseName + "/_all_docs?startkey=\"_design/\"&endkey=\"_design0\"&include_docs=true";

      string result = string.Empty;
      using(StreamReader reader = WebHelper.DoWebRequest(request, ConnectionTimeout, Username, Password, Domain))
        result = reader.ReadToEnd();

      // read the resulting string
      var views = new System.Collections.Generic.List<ViewInfo>();

      LitJson.JsonData jsonResult = LitJson.JsonMapper.ToObject(result);
      foreach (LitJson.JsonData item in jsonResult["rows"])
      {
        LitJson.JsonData doc = item["doc"];
        if (!((System.Collections.IDictionary)doc).Contains("views"))
          continue;
        // A design document can hold several views. Each view name yields one ViewInfo that
        // carries the id and revision of its document.
        foreach (object key in ((System.Collections.IDictionary)doc["views"]).Keys)
        {
          string viewName = key.ToString();
          var view = new ViewInfo
          {
            Id = doc["_id"].ToString(),
            Revision = doc["_rev"].ToString(),
            ViewName = viewName
          };
          views.Add(view);
        }
      }

      return views.AsReadOnly();
    }


    /// <summary>
    /// The caller owns the returned reader and must dispose it. A null or empty queryParameters
    /// sends no query string.
    /// </summary>
    public StreamReader ExecuteView(ViewInfo view, string queryParameters)
    {
      // request
      string request = ServerUrl + "/" + DatabaseName + "/" + view.Id + "/_view/" + view.ViewName;
      if(!string.IsNullOrEmpty(queryParameters))
        request += "?" + queryParameters; 

      return WebHelper.DoWebRequest(request, ConnectionTimeout, Username, Password, Domain);
    }

  }

}
