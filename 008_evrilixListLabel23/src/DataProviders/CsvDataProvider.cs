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
				StreamReader reader = _provider.GetStreamReaderOnDataPosition();
				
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

}
