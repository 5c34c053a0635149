using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using DateTime = System.DateTime;

namespace evrilix.ListLabel23.DataProviders
{
    /// <summary>
    /// Provides a data provider to connect with Google Big Query
    /// data base. It is based upon Google's REST API version 2.
    /// </summary>
    /// <threadsafety static="true" instance="false"/>
    [DataProviderThreadSafeness(DataProviderThreadSafeness = DataProviderThreadSafeness.None)]
    public sealed class GoogleBigQueryDataProvider : IDataProvider
    {
        /// <summary>
        /// Gets the refresh token which is part of your JSON key for OAuth 2.0 authentication. 
        /// </summary>
        public string RefreshToken { get; private set; }

        /// <summary>
        /// Gets the ID of your client.
        /// </summary>
        public string ClientId { get; private set; }

        /// <summary>
        /// Gets the client secret needed for OAuth 2.0 authentication.
        /// </summary>
        internal string ClientSecret { get; private set; }

        /// <summary>
        /// Gets the ID of your Google Cloud Platform project to bill for requests and queries.
        /// </summary>
        public string ProjectId { get; private set; }

        /// <summary>
        /// Gets or sets the number of rows to get during a single request. Default value is 1000.
        /// </summary>
        [DefaultValue(1000)]
        public int RowsPerDataRequest { get; set; }

        internal string AuthToken
        {
            get; set;
        }

        internal System.DateTime NextCheck
        {
            get; set;
        }

        private List<ITable> _tables;

        #region Not Supported Members
        /// <summary>
        /// Relations are not supported. GetRelation always returns null, and Relations returns null
        /// rather than an empty collection.
        /// </summary>
        bool IDataProvider.SupportsAnyBaseTable { get { return false; } }
        ITableRelation IDataProvider.GetRelation(string relationName) { return null; }
        ReadOnlyCollection<ITableRelation> IDataProvider.Relations { get { return null; } }
        #endregion

        /// <summary>
        /// Table name to query text. Table names are compared case-sensitively.
        /// </summary>
        Dictionary<string, string> _queries = new Dictionary<string, string>();
        internal Dictionary<string, string> JobIDs = new Dictionary<string, string>();

        /// <summary>
        /// Creates a new instance of type <see cref="GoogleBigQueryDataProvider"/>. We require a lot of pieces information 
        /// which are all contained in the JSON key which can be downloaded from Google's developer's console.
        /// </summary>
        /// <param name="projectId">ID of your Google BigQuery project</param>
        /// <param name="refreshToken">Refresh Token from JSON key file</param>
        /// <param name="clientId">Client ID from JSON key file</param>
        /// <param name="clientSecret">Client secret from JSON key file</param>
        public GoogleBigQueryDataProvider(string projectId, string refreshToken, string clientId, string clientSecret)
        {
            RefreshToken = refreshToken;
            ClientId = clientId;
            ClientSecret = clientSecret;
            ProjectId = projectId;
            // Assigned here because the DefaultValue attribute does not set the property. Without
            // this line it would start at 0.
            RowsPerDataRequest = 1000;
        }

        /// <summary>
        /// Adds and SQL query and assigns it to a table name. This name is used when assigning it to a list:
        /// ll.Data.DataSource = "(tableName)";
        /// Please note that the query must conform BigQuery SQL query syntax which forces fully specified table names.
        /// </summary>
        /// <param name="tableName"></param>
        /// <param name="query"></param>
        public void AddQuery(string tableName, string query)
        {
            if (string.IsNullOrEmpty(tableName)) { throw new ListLabelException("The tableName must not be empty"); }
            if (string.IsNullOrEmpty(query)) { throw new ListLabelException("The query must not be empty"); }
            // A table name that was already added throws ArgumentException. Queries added after
            // the tables were first read are not picked up, because Init builds the list only
            // once.
            _queries.Add(tableName, query);
        }

        #region IdataProvider

        ReadOnlyCollection<ITable> IDataProvider.Tables
        {
            get
            {
                // The table list is built lazily on first access, from the queries added up to
                // that moment.
                if (_tables == null)
                {
                    Init();
                }

                return _tables.AsReadOnly();
            }
        }

        ITable IDataProvider.GetTable(string tableName)
        {
            if (_tables == null)
            {
                Init();
            }

            foreach (ITable t in _tables)
            {
                // Exact, case-sensitive comparison. If no table matches, the method returns null.
                if (t.TableName == tableName)
                {
                    return t;
                }
            }
            return null;
        }

        private void Init()
        {
            // Assigned before the empty-query check, so after that check throws, later calls see
            // an empty, non-null list and Init does not run again.
            _tables = new List<ITable>();

            if (_queries.Count == 0)
            {
                throw new ListLabelException("Please add at least one query by calling AddQuery() on the data provider object");
            }

            foreach (KeyValuePair<string, string> keyValuePair in _queries)
            {
                // Each table gets its name, its query and this provider instance.
                GoogleBigQueryTable gCloudTable = new GoogleBigQueryTable(keyValuePair.Key, keyValuePair.Value, this);
                _tables.Add(gCloudTable);
            }
        }
        #endregion
    }
}
