using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.IO;
using System.Net;
using System.Xml;
using System.Xml.XPath;

namespace evrilix.ListLabel23.DataProviders
{
    /// <summary>
    /// Exposes each worksheet of a spreadsheet as a table, read as CSV. Sheets are listed lazily on
    /// first access and the list is then cached.
    /// </summary>
    public sealed class GoogleSpreadsheetsDataProvider : IDataProvider
    {
        public string RefreshToken { get; private set; }
        public string ClientId { get; private set; }
        internal string ClientSecret { get; private set; }
        public string TableId { get; private set; }
        public bool FirstRowContainsColumnNames { get; private set; }
        public ReadOnlyCollection<string> SheetNames { get; private set; }

        private List<ITable> _tables;
        private string _authToken;
        private DateTime _nextCheck;

        /// <summary>
        /// A token is fetched only when credentials exist; public sheets leave this null, and the
        /// feed and CSV requests then go without a token.
        /// </summary>
        internal string AccessToken
        {
            get
            {
                // A new token is fetched when the cached one is more than 59 minutes old.
                if (_nextCheck < DateTime.Now && !String.IsNullOrEmpty(ClientId))
                {
                    _authToken = GoogleDataProviderHelper.GetAuthToken(RefreshToken, ClientId, ClientSecret);
                    _nextCheck = DateTime.Now.AddMinutes(59);
                }
                return _authToken;
            }
        }

        /// <summary>
        /// Relations are not supported, so the relation members return null rather than empty
        /// collections.
        /// </summary>
        bool IDataProvider.SupportsAnyBaseTable => false;

        ITableRelation IDataProvider.GetRelation(string relationName)
        {
            return null;
        }

        ReadOnlyCollection<ITableRelation> IDataProvider.Relations => null;

        ReadOnlyCollection<ITable> IDataProvider.Tables
        {
            get
            {
                Init();
                return _tables.AsReadOnly();
            }
        }

        ITable IDataProvider.GetTable(string tableName)
        {
            Init();

            foreach (var t in _tables)
            {
                if (t.TableName == tableName)
                    return t;
            }

            return null;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="GoogleSpreadsheetsDataProvider"/> class for a publicly available spreadsheet.
        /// </summary>
        /// <param name="tableId">The table id, taken from the URL (between d=ccc and the "&").</param>
        /// <param name="firstRowAreColumnNames">
        /// Indicates whether the first row of the spreadsheets should be interpreted 
        /// as column names. If true, the first row is not returned as dataset to the report.
        /// </param>
        public GoogleSpreadsheetsDataProvider(string tableId, bool firstRowAreColumnNames)
            : this(tableId, firstRowAreColumnNames, null)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="GoogleSpreadsheetsDataProvider"/> class, publicly available spreadsheet.
        /// </summary>
        /// <param name="tableId">The table id, taken from the URL (between d=ccc and the "&").</param>
        /// <param name="firstRowAreColumnNames">
        /// Indicates whether the first row of the spreadsheets should be interpreted 
        /// as column names. If true, the first row is not returned as dataset to the report.
        /// </param>
        /// <param name="sheetNames">
        /// The sheet names that should be imported. You can find the name of the spreadsheets 
        /// on the tabs in the spreadsheets. Pass null to use all sheets.
        /// </param>
        public GoogleSpreadsheetsDataProvider(string tableId, bool firstRowAreColumnNames, ReadOnlyCollection<string> sheetNames)
            : this(tableId, firstRowAreColumnNames, sheetNames, null, null, null)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="GoogleSpreadsheetsDataProvider"/> class, private spreadsheet.
        /// </summary>
        /// <param name="tableId">The table id, taken from the URL (between d=ccc and the "&").</param>
        /// <param name="firstRowAreColumnNames">
        /// Indicates whether the first row of the spreadsheets should be interpreted 
        /// as column names. If true, the first row is not returned as dataset to the report.
        /// </param>
        /// <param name="refreshToken">The refresh token obtained in the oAuth process.</param>
        /// <param name="clientId">The client id (refers to the api project).</param>
        /// <param name="clientSecret">The client secret (refers to the api project).</param>
        public GoogleSpreadsheetsDataProvider(string tableId, bool firstRowAreColumnNames, string refreshToken, string clientId, string clientSecret)
            : this(tableId, firstRowAreColumnNames, null, refreshToken, clientId, clientSecret)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="GoogleSpreadsheetsDataProvider"/> class, private spreadsheet.
        /// </summary>
        /// <param name="tableId">The table id, taken from the URL (between d=ccc and the "&").</param>
        /// <param name="firstRowAreColumnNames">
        /// Indicates whether the first row of the spreadsheets should be interpreted 
        /// as column names. If true, the first row is not returned as dataset to the report.
        /// </param>
        /// <param name="sheetNames">
        /// The sheet names that should be imported. You can find the name of the spreadsheets 
        /// on the tabs in the spreadsheets. Pass null to use all sheets.
        /// </param>
        /// <param name="refreshToken">The refresh token obtained in the oAuth process.</param>
        /// <param name="clientId">The client id (refers to the api project).</param>
        /// <param name="clientSecret">The client secret (refers to the api project).</param>
        public GoogleSpreadsheetsDataProvider(string tableId, bool firstRowAreColumnNames, ReadOnlyCollection<string> sheetNames, string refreshToken, string clientId, string clientSecret)
        {
            RefreshToken = refreshToken;
            ClientId = clientId;
            ClientSecret = clientSecret;

            TableId = tableId;
            FirstRowContainsColumnNames = firstRowAreColumnNames;
            // An empty list means every sheet is used, so null and empty behave the same.
            SheetNames = sheetNames ?? new List<string>().AsReadOnly();
        }

        /// <summary>
        /// Initializes this data provider instance for use.
        /// </summary>
        public void Init()
        {
            // Runs only once; after that the table list is fixed until the object is disposed.
            if (_tables != null)
                return;

            // Build the request to get the list of the spreadsheets (worksheets).
            // Even if the sheets are public, we still use the api access_token to bundle the requests.
            string sheetFeed;
            if (String.IsNullOrEmpty(ClientId))
                sheetFeed = String.Format("https://spreadsheets.google.com/feeds/worksheets/{0}/public/full", TableId);
            else
                sheetFeed = String.Format("https://spreadsheets.google.com/feeds/worksheets/{0}/private/full?access_token={1}", TableId, AccessToken);

            var reqFeed = (HttpWebRequest)WebRequest.Create(new System.Uri(sheetFeed));
            reqFeed.ContentType = "text/xml";

            try
            {
                using (HttpWebResponse response = (HttpWebResponse)reqFeed.GetResponse())
                {
                    XPathDocument doc;
                    try
                    {
                        // DTDs and external resolution are turned off, so the feed XML cannot pull
                        // in external entities.
                        XmlReaderSettings settings = new XmlReaderSettings { DtdProcessing = DtdProcessing.Prohibit, XmlResolver = null };
                        using (XmlReader reader = XmlReader.Create(response.GetResponseStream(), settings))
                        {
                            doc = new XPathDocument(reader);
                        }
                    }
                    catch (XmlException)
                    {
                        if (String.IsNullOrEmpty(ClientId))
                            throw new LL_Google_Table_Structure_Exception("Can not read the sheets structure. Please ensure that the sheets are published to the web.");
                        else
                            throw new LL_Google_Table_Structure_Exception("Can not read the sheets structure.");
                    }

                    var nav = doc.CreateNavigator();
                    var nsm = new XmlNamespaceManager(nav.NameTable);
                    // Worksheet entries are Atom elements, so XPath needs a prefix bound to the
                    // Atom namespace.
                    nsm.AddNamespace("def", @"http://www.w3.org/2005/Atom");
                    var iter = nav.Select("//def:entry", nsm);

                    // Capacity is the total number of entries, before sheets are filtered by name.
                    _tables = new List<ITable>(iter.Count);
                    while (iter.MoveNext())
                    {
                        string name = iter.Current.SelectSingleNode(@"def:title", nsm).Value;
                        // An entry with no exportcsv link makes SelectSingleNode return null and
                        // throws.
                        string dataUrl = iter.Current.SelectSingleNode(@"def:link[contains(@rel, 'exportcsv')]/@href", nsm).Value;

                        // Matching against the sheet title is exact and case-sensitive.
                        if (SheetNames.Count > 0 && !SheetNames.Contains(name))
                            continue;

                        _tables.Add(new GoogleSpreadsheetsTable(name, dataUrl, this));
                    }
                }
            }
            catch (WebException ex)
            {
                throw GoogleDataProviderHelper.GetLlExceptionForWebException(ex, false);
            }
        }
    }
}
