using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.IO;

namespace evrilix.ListLabel23.DataProviders
{
    #region Table class

    /// <summary>
    /// Read-only, forward-only view over the CSV data of one provider. Sorting and filtering are
    /// reported as unsupported, so callers are expected never to invoke them.
    /// </summary>
    internal class CsvTable : ITable
    {
        private CsvDataProvider _provider;

        public bool SupportsCount
        {
            get
            {
                return _provider.SupportsCount;
            }
        }

        public bool SupportsSorting
        {
            get
            {
                return false; // we don't support sorting
            }
        }

        public bool SupportsAdvancedSorting
        {
            get
            {
                return false; // we don't support sorting at all
            }
        }

        public bool SupportsFiltering
        {
            get
            {
                return false; // we don't support filters (filters on csv data doesn't make sense and is not suported by the caller)
            }
        }

        public void ApplySort(string sortDescription)
        {
            throw new NotImplementedException(); // we don't support sorting - should never been called here by caller.
        }

        public void ApplyFilter(string filter)
        {
            throw new NotImplementedException(); // we don't support filters (filters on csv data doesn't make sense and is not suported by the caller)
        }

        public string TableName
        {
            get
            {
                return _provider.TableName;
            }
        }

        int _count = -1;   // -1 = unknown

        public CsvTable(CsvDataProvider provider)
        {
            _provider = provider;
        }

        public int Count
        {
            get
            {
                // The line count is computed once and cached. Later changes to the file are not
                // reflected in Count.
                if (_count != -1)
				{
					return _count;
				}
				
				_count = 0;
				
				StreamReader reader = _provider.GetStreamReaderOnDataPosition();
				
				using (reader)
				while (reader.ReadLine() != null)
				{
					_count ++;
				}
				

                return _count;
            }
        }

        /// <summary>
        /// Each enumeration asks the provider for a new reader and parses lazily. Lines are read
        /// only as the caller advances.
        /// </summary>
        public System.Collections.Generic.IEnumerable<ITableRow> Rows
        {
            get {
				using (StreamReader reader = _provider.GetStreamReaderOnDataPosition())
				
				while (true)
				{
					String line = reader.ReadLine();
					// A null line ends the data. An empty line is skipped, unless nothing follows
					// it, in which case reading stops as well.
					if (String.IsNullOrEmpty(line))
					{
						if (reader.Peek() < 0)
						{
							break;
						}
						else
						{
							// (we read an empty line - skip it and go on)
							continue;
						}
					}
					
					List<String> values = _provider.CustomizeSplit(line);
					
					ITableRow row = new CsvTableRow(_provider, values);
					
					yield return row;
				}
			}
        }
        
        public System.Collections.ObjectModel.ReadOnlyCollection<String> SortDescriptions
        {
			get { throw new NotImplementedException(); } // we don't support sorting - should never been called here by caller.
		}
		
		public ITableRow SchemaRow
		{
			get { throw new NotImplementedException(); }
		}
	}

	internal class CsvTableRow : ITableRow
	{
		public bool SupportsGetParentRow
		{
			get
			{
				return false;
			}
		}

        public string TableName { get; private set; }

        public ReadOnlyCollection<ITableColumn> Columns { get; private set; }

        public ITable GetChildTable(ITableRelation relation)
        {
            throw new NotImplementedException();
        }

        public ITableRow GetParentRow(ITableRelation relation)
        {
            throw new NotImplementedException(); // we don't support relations through parent/child
        }

        /// <summary>
        /// A row gets at most one column per header name. A row with fewer values than header names
        /// gets fewer columns, not empty ones.
        /// </summary>
        public CsvTableRow(CsvDataProvider provider, List<string> columns)
        {
            TableName = provider.TableName;

            List<ITableColumn> columnsList = new List<ITableColumn>(columns.Count);
            int i = 0;

            foreach (String columnNameAndContent in columns)
            {
                // If the CSV data has more columns as we initially determined from the header of the file,
                // we cut the excess off  (but forget them forever).
                if (i >= provider.ColumnNames.Count) break;
                
                // Every CSV value stays a string and is typed as text. No conversion is attempted.
                columnsList.Add(new CsvTableColumn(provider.ColumnNames[i], typeof(string), columnNameAndContent));
                ++i;
            }
            Columns = columnsList.AsReadOnly();
        }
    }

    internal class CsvTableColumn : ITableColumn
    {
        public string ColumnName { get; private set; }

        public Type DataType { get; private set; }

        public object Content { get; private set; }

        public LlFieldType FieldType { get; private set; }

        public CsvTableColumn(string columnName, Type dataType, object content)
        {
            ColumnName = columnName;
            DataType = dataType;
            Content = content;
            FieldType = LlFieldType.Text;
        }
    }

    #endregion

    #region Provider class

    /// <summary>
    /// One table read from CSV data: the header line (or numbered columns) gives the column names, every further
    /// line a row of text values. The data is read once and kept, so Count and Rows can both go over it.
    /// </summary>
    public sealed class CsvDataProvider : IDataProvider
    {
        private readonly Stream _stream;
        private readonly bool _firstRowContainsColumnNames;
        private readonly char _separator;
        private readonly int _skipLines;
        private byte[] _data;
        private List<string> _columnNames;

        public CsvDataProvider(Stream stream, bool firstRowContainsColumnNames, string tableName, char separator, int skipLines, bool supportsCount)
        {
            _stream = stream;
            _firstRowContainsColumnNames = firstRowContainsColumnNames;
            TableName = tableName;
            _separator = separator;
            _skipLines = skipLines;
            SupportsCount = supportsCount;
        }

        public string TableName { get; private set; }
        public bool SupportsCount { get; private set; }
        public System.Text.Encoding ContentEncoding { get; set; } = System.Text.Encoding.Default;

        internal List<string> ColumnNames
        {
            get
            {
                if (_columnNames == null)
                {
                    StreamReader reader = GetReader();
                    string header = reader.ReadLine() ?? string.Empty;
                    _columnNames = CustomizeSplit(header);
                    if (!_firstRowContainsColumnNames)
                        for (int i = 0; i < _columnNames.Count; i++)
                            _columnNames[i] = "Column" + (i + 1);
                }
                return _columnNames;
            }
        }

        private StreamReader GetReader()
        {
            if (_data == null)
            {
                var buffer = new MemoryStream();
                _stream.CopyTo(buffer);
                _stream.Dispose();
                _data = buffer.ToArray();
            }
            var reader = new StreamReader(new MemoryStream(_data), ContentEncoding, true);
            for (int i = 0; i < _skipLines; i++)
                reader.ReadLine();
            return reader;
        }

        /// <summary>A reader on the first data line (after the skipped lines and the header line).</summary>
        internal StreamReader GetStreamReaderOnDataPosition()
        {
            var unused = ColumnNames;
            StreamReader reader = GetReader();
            if (_firstRowContainsColumnNames)
                reader.ReadLine();
            return reader;
        }

        /// <summary>Splits a line at the separator; values in double quotes may hold the separator and doubled quotes.</summary>
        internal List<string> CustomizeSplit(string line)
        {
            var values = new List<string>();
            var value = new System.Text.StringBuilder();
            bool quoted = false;
            for (int i = 0; i < line.Length; i++)
            {
                char c = line[i];
                if (c == '"' && quoted && i + 1 < line.Length && line[i + 1] == '"') { value.Append('"'); i++; }
                else if (c == '"') quoted = !quoted;
                else if (c == _separator && !quoted) { values.Add(value.ToString()); value.Clear(); }
                else value.Append(c);
            }
            values.Add(value.ToString());
            return values;
        }

        bool IDataProvider.SupportsAnyBaseTable => false;
        ReadOnlyCollection<ITable> IDataProvider.Tables => new List<ITable> { new CsvTable(this) }.AsReadOnly();
        ReadOnlyCollection<ITableRelation> IDataProvider.Relations => new List<ITableRelation>().AsReadOnly();
        ITable IDataProvider.GetTable(string tableName) => string.Equals(tableName, TableName, StringComparison.OrdinalIgnoreCase) ? new CsvTable(this) : null;
        ITableRelation IDataProvider.GetRelation(string relationName) => null;
    }

    #endregion
}
