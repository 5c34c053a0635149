/*
 * Exposes one BigQuery query as a table whose rows are fetched lazily, page by page.
 * GetContentAsJson refreshes the provider's access token when it is due and posts the query,
 * storing the job id in the provider's JobIDs under this table's name. It then follows page tokens
 * through the job's results. GetRows turns each JSON page into GoogleBigQueryRow objects made of
 * GoogleBigQueryColumn cells. SchemaRow and Count both make a one-row init request, and that
 * request also fills the cached total row count.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Net;
using LitJson;

namespace evrilix.ListLabel23.DataProviders
{
    [SchemaRowUsageMode(SchemaRowUsageMode.Design)]
    internal class GoogleBigQueryTable : ITable
    {
        private string _query;
        private GoogleBigQueryDataProvider _provider;

        public string TableName { get; private set; }

        public bool SupportsCount => true;

        public bool SupportsSorting => false;

        public bool SupportsAdvancedSorting => false;

        public bool SupportsFiltering => false;

        private ITableRow _schemaRow;
        /// <summary>
        /// Int32.MinValue marks "not yet known"; the first JSON page read by GetRows replaces it
        /// with totalRows.
        /// </summary>
        private int _count = int.MinValue;

        public GoogleBigQueryTable(string tableName, string query, GoogleBigQueryDataProvider provider)
        {
            TableName = tableName;
            _query = query;
            _provider = provider;
        }

        public ITableRow SchemaRow
        {
            get
            {
                // The schema row is the first row of a one-row init request. That request also
                // starts a new job and overwrites the job id stored for this table.
                if (_schemaRow == null)
                {
                    using (IEnumerator<ITableRow> e = GetRows(true).GetEnumerator())
                    {
                        e.MoveNext();
                        _schemaRow = e.Current;
                    }
                }
                return _schemaRow;
            }
        }

        public IEnumerable<ITableRow> Rows => GetRows(false);

        /// <summary>
        /// Queries rows from the table.
        /// </summary>
        /// <param name="init">If set to true, the query will return 1 row (only required to initialize the SchemaRow).</param>
        /// <returns>The rows.</returns>
        public IEnumerable<ITableRow> GetRows(bool init)
        {
            // Iteration is deferred, so no request is sent until the caller first calls MoveNext.
            foreach (JsonData jsonBaseObj in GetContentAsJson(_query, _provider, TableName, init))
            {
                JsonData jsonSchema = jsonBaseObj["schema"]["fields"];
                JsonData jsonRows = jsonBaseObj["rows"];

                // Query the number-of-rows information only with first request.
                if (_count == Int32.MinValue)
                {
                    // Only the first page sets the count. Later pages and later enumerations keep
                    // the cached value.
                    _count = Convert.ToInt32(jsonBaseObj["totalRows"].ToString());
                }

                foreach (JsonData jsonRow in jsonRows)
                {
                    List<ITableColumn> columns = new List<ITableColumn>();
                    // The first member of each row object holds its list of cells, and the first
                    // member of each cell holds its value. Cells are paired with schema fields by
                    // position, so cell i takes the name and type of field i.
                    JsonData jsonValues = jsonRow[0];
                    for (int i = 0; i < jsonValues.Count; i++)
                    {
                        string columnName = jsonSchema[i]["name"].ToString();
                        string dataType = jsonSchema[i]["type"].ToString();
                        object content = jsonValues[i][0];
                        ITableColumn tableColumn = new GoogleBigQueryColumn(columnName, dataType, content);
                        columns.Add(tableColumn);
                    }
                    yield return new GoogleBigQueryRow(TableName, columns);
                }
            }
        }

        public int Count
        {
            get
            {
                // If the count is still unknown, a one-row init request reads totalRows and also
                // caches the first row as the schema row.
                if (_count == Int32.MinValue)
                {
                    using (IEnumerator<ITableRow> e = GetRows(true).GetEnumerator())
                    {
                        e.MoveNext();
                        _schemaRow = e.Current;
                    }
                }
                return _count;
            }
        }

        public void ApplySort(string sortDescription)
        {
            throw new NotImplementedException();
        }

        public void ApplyFilter(string filter)
        {
            throw new NotImplementedException();
        }

        public ReadOnlyCollection<string> SortDescriptions => throw new NotImplementedException();

        public static IEnumerable<JsonData> GetContentAsJson(string query, GoogleBigQueryDataProvider provider, string tableName, bool init)
        {
            // The token is reused until NextCheck passes; each refresh allows 59 more minutes
            // before the next one.
            if (provider.NextCheck < DateTime.Now)
            {
                provider.AuthToken = GoogleDataProviderHelper.GetAuthToken(provider.RefreshToken, provider.ClientId, provider.ClientSecret);
                provider.NextCheck = DateTime.Now.AddMinutes(59);
            }

            // Example: with RowsPerDataRequest at 500, a normal read asks for 500 rows per page,
            // while an init read asks for just 1.
            string maxResults = !init ? provider.RowsPerDataRequest.ToString() : "1";
            string nextPageToken = String.Empty;

            // A new query job is posted on every init request and whenever this table has no
            // stored job yet. Otherwise the stored job is read again from its first page.
            if (init || !provider.JobIDs.ContainsKey(tableName))
            {
                string url = String.Format("https://www.googleapis.com/bigquery/v2/projects/{0}/queries?access_token={1}", provider.ProjectId, provider.AuthToken);
                // The query is written as an escaped JSON string, so quotes inside the query are kept.
                string data = "{\"maxResults\":" + maxResults + ", \"query\": " + new JsonData(query).ToJson() + "}";

                string responseString;
                try
                {
                    responseString = GoogleDataProviderHelper.GetPostResult(url, data, "application/json; charset=UTF-8");
                }
                catch (WebException ex)
                {
                    throw GoogleDataProviderHelper.GetLlExceptionForWebException(ex, true);
                }
                JsonData baseObj = JsonMapper.ToObject(responseString);
                // The stored job id for this table is replaced by the job just started.
                provider.JobIDs[tableName] = baseObj["jobReference"]["jobId"].ToString();

                if (baseObj.ContainsKey("pageToken"))
                {
                    nextPageToken = baseObj["pageToken"].ToString();
                }
                yield return baseObj;
                if (String.IsNullOrEmpty(nextPageToken))
                {
                    yield break;
                }
            }

            // Example: SchemaRow runs first and stores a job, then Rows is read. The POST is
            // skipped, and this loop starts with an empty page token, so the stored job is read
            // from its first row, RowsPerDataRequest rows per page, until no pageToken comes back.
            do
            {
                // Get the jobs ID - necessary for getresult.
                string jobId = provider.JobIDs[tableName];
                // After the initial query response this loop only runs when a page token is left.
                var urlResult = String.Format("https://www.googleapis.com/bigquery/v2/projects/{0}/queries/{1}?access_token={2}&maxResults={3}",
                    provider.ProjectId, jobId, provider.AuthToken, maxResults);

                TimeoutWebClient wc = new TimeoutWebClient();
                wc.Encoding = System.Text.Encoding.UTF8;

                string downloadString = urlResult;
                // The token is added only after the first page, so the first GET asks the job for
                // results from its start.
                if (!String.IsNullOrEmpty(nextPageToken))
                {
                    downloadString += "&pageToken=" + nextPageToken;
                }

                string responseString;
                try
                {
                    responseString = wc.DownloadString(downloadString);
                }
                catch (WebException ex)
                {
                    throw GoogleDataProviderHelper.GetLlExceptionForWebException(ex, true);
                }
                var baseObj = JsonMapper.ToObject(responseString);

                if (baseObj.ContainsKey("pageToken"))
                {
                    nextPageToken = baseObj["pageToken"].ToString();
                }
                else
                {
                    nextPageToken = String.Empty;
                }
                yield return baseObj;
            } while (!String.IsNullOrEmpty(nextPageToken));
        }
    }
}
