/*
 * Exposes one spreadsheet sheet as a table by downloading its CSV export on first use. That
 * download is handed to a CsvDataProvider, and Count and Rows read from that provider's first
 * table. The owning GoogleSpreadsheetsDataProvider supplies the access token and the
 * first-row-names setting.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Text;

namespace evrilix.ListLabel23.DataProviders
{
    internal class GoogleSpreadsheetsTable : ITable
    {
        private string _dataUrl;
        private GoogleSpreadsheetsDataProvider _provider;
        private CsvDataProvider _csvProvider;

        public string TableName { get; private set; }
        public GoogleSpreadsheetsTable(string tableName, string dataUrl, GoogleSpreadsheetsDataProvider provider)
        {
            TableName = tableName;
            _dataUrl = dataUrl;
            _provider = provider;
        }

        private void InitCsvProvider()
        {
            // The download happens at most once per instance; Count and Rows share the CSV
            // provider it creates.
            if (_csvProvider != null)
                return;

            var client = new TimeoutWebClient();
            client.Headers.Add("Content-Type", "text/csv");
            if (!String.IsNullOrEmpty(_provider.AccessToken))
            {
                // The token is appended only when the provider returns one, so public sheets are
                // fetched by the plain export link. Because the download runs only once, the token
                // is added to _dataUrl only once.
                _dataUrl += "&access_token=" + _provider.AccessToken;
            }
            var stream = client.OpenRead(_dataUrl);

            // The stream is read as comma-separated text. TableName is used as the CSV table's
            // name, and the provider's FirstRowContainsColumnNames decides whether the first line
            // is taken as headers.
            _csvProvider = new CsvDataProvider(stream, _provider.FirstRowContainsColumnNames, TableName, ',', 0, true);
            _csvProvider.ContentEncoding = Encoding.UTF8;
        }

        public bool SupportsCount => true;

        public int Count
        {
            get
            {
                InitCsvProvider();

                // A CSV source that yields no table gives a count of 0 here, and an empty row list
                // in Rows.
                var tables = ((IDataProvider)_csvProvider).Tables;
                if (tables.Count > 0)
                {
                    return tables[0].Count;
                }
                else
                {
                    return 0;
                }
            }
        }

        public IEnumerable<ITableRow> Rows
        {
            get
            {
                InitCsvProvider();

                var tables = ((IDataProvider)_csvProvider).Tables;
                if (tables.Count > 0)
                {
                    return tables[0].Rows;
                }
                else
                {
                    return new List<ITableRow>();
                }
            }
        }

        public ITableRow SchemaRow => throw new NotImplementedException();

        public bool SupportsSorting => false;

        public bool SupportsAdvancedSorting => false;

        public bool SupportsFiltering => false;

        public void ApplySort(string sortDescription)
        {
            throw new NotImplementedException();
        }

        public void ApplyFilter(string filter)
        {
            throw new NotImplementedException();
        }

        public ReadOnlyCollection<string> SortDescriptions => throw new NotImplementedException();
    }
}
