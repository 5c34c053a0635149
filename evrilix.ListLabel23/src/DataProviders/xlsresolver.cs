/*
 * Reads spreadsheet workbooks through a native module and exposes each sheet as a table of rows
 * with typed columns for the data-provider interfaces. XlsStaticMethods loads the module once per
 * process and binds its exports as delegates. XlsDataProvider opens a workbook handle on first
 * table access, builds one XlsTable per accepted sheet, and closes that handle on Dispose. Each
 * XlsTable fixes a half-open row range, and every XlsTableRow it yields reads that row's column
 * types, names and cell contents as soon as it is built. XlsTableColumn then turns each raw cell
 * string plus its numeric format into a .NET type, a field type and a converted value.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Globalization;
using System.Runtime.InteropServices;
using System.Runtime.Serialization;
using System.Text;

namespace evrilix.ListLabel23.DataProviders
{
    /// <summary>
    /// Serializable provider that holds only the file name, the header-row flag and the sheet
    /// filter; the native workbook handle and the table list are built lazily and are not
    /// serialized.
    /// </summary>
    [Serializable]
    public sealed class XlsDataProvider : IDataProvider, ISerializable, IDisposable, IFileList
    {
        /// <summary>
        /// Native workbook handle shared by every XlsTable and XlsTableRow this provider creates;
        /// it is valid only after InitTables has run and until Dispose closes it.
        /// </summary>
        private int _jobHandle;
        /// <summary>
        /// Guards InitTables so that the workbook is opened at most once; Dispose also reads it to
        /// decide whether there is a handle to close.
        /// </summary>
        private Boolean _initialized;
        private Boolean _disposed;
        private ReadOnlyCollection<ITable> _tables;

        public String FileName { get; private set; }
        public Boolean FirstRowContainsColumnNames { get; private set; }
        /// <summary>
        /// Optional filter on sheet names; an empty collection means every sheet is offered as a
        /// table.
        /// </summary>
        public ReadOnlyCollection<String> SheetNames { get; private set; }

        #region IDataProvider-Implementation

        /// <summary>
        /// Sheets are independent tables here, so there are no relations to look up, and the
        /// Relations property below returns null as well.
        /// </summary>
        ITableRelation IDataProvider.GetRelation(String relationName)
        {
            return null;
        }

        ReadOnlyCollection<ITableRelation> IDataProvider.Relations
        {
            get { return null; }
        }

        bool IDataProvider.SupportsAnyBaseTable
        {
            get { return true; }
        }

        /// <summary>
        /// Returns the workbook's sheet names, which the native call writes into the buffer as one
        /// tab-separated string.
        /// </summary>
        private String[] GetTableNames(Int32 hJob)
        {
            var txt = new StringBuilder(10000);
            // A positive result is taken as the buffer length the names need, so the call is
            // repeated with a buffer of exactly that capacity; zero is accepted as it stands.
            int res = XlsStaticMethods.GetTables(hJob, txt, txt.Capacity);
            if (res > 0)
            {
                txt = new StringBuilder(res);
                res = XlsStaticMethods.GetTables(hJob, txt, res);
            }
            // A negative result, from either the first call or the retry, is a native error code.
            if (res < 0)
                throw new ListLabelException($"Could not read table names from XLS. Error code: {res}");
            // Empty entries are dropped, so a trailing tab or two adjacent tabs add no blank sheet
            // name.
            return txt.ToString().Split(new char[] { '\t' }, StringSplitOptions.RemoveEmptyEntries);
        }

        /// <summary>
        /// The native module must already be loaded; touching XlsStaticMethods here runs its static
        /// constructor, and the check turns a failed load into a FileNotFoundException.
        /// </summary>
        public XlsDataProvider(String fileName, Boolean firstRowContainsColumnNames, ReadOnlyCollection<String> sheetNames)
        {
            if (!XlsStaticMethods.AreLoaded())
                throw new System.IO.FileNotFoundException(
                    "The required module for XLS file reading (c?ll??ex.llx) could not be found or loaded.");

            // A null filter becomes an empty list, so InitTables can test Count without a null
            // check.
            this.SheetNames = sheetNames ?? (new List<String>()).AsReadOnly();
            this.FileName = fileName;
            this.FirstRowContainsColumnNames = firstRowContainsColumnNames;
        }

        public XlsDataProvider(String fileName, Boolean firstRowContainsColumnNames)
            : this(fileName, firstRowContainsColumnNames, null)
        {
        }

        /// <summary>
        /// The table list is built on first read; later reads return the same collection.
        /// </summary>
        ReadOnlyCollection<ITable> IDataProvider.Tables
        {
            get
            {
                InitTables();
                return this._tables;
            }
        }

        /// <summary>
        /// Linear search using ordinal, case-sensitive string equality; returns null when no
        /// accepted sheet has that name.
        /// </summary>
        ITable IDataProvider.GetTable(String tableName)
        {
            InitTables();
            foreach (var item in ((IDataProvider)this).Tables)
                if (item.TableName == tableName)
                    return item;
            return null;
        }

        /// <summary>
        /// Uses its own short-lived workbook handle, separate from _jobHandle, so sheet names can
        /// be listed without building tables; the handle is closed before returning.
        /// </summary>
        public ReadOnlyCollection<string> GetSheetNames()
        {
            int hJob = XlsStaticMethods.OpenWorkBook(this.FileName, this.FirstRowContainsColumnNames);
            string[] sheets = GetTableNames(hJob);
            XlsStaticMethods.CloseWorkbook(hJob);
            return new List<String>(sheets).AsReadOnly();
        }

        /// <summary>
        /// Opens the workbook, lists its sheets, and keeps those that pass the SheetNames filter
        /// and have at least one data row.
        /// </summary>
        private void InitTables()
        {
            if (!this._initialized)
            {
                // The flag is set before opening, so the workbook is opened once per provider even
                // when this call throws.
                this._initialized = true;
                this._jobHandle = XlsStaticMethods.OpenWorkBook(FileName, FirstRowContainsColumnNames);
                if (_jobHandle < 0)
                    throw new ListLabelException($"Xls Workbook at {FileName} not found or not accessible.");

                String[] names = GetTableNames(_jobHandle);
                List<ITable> tables = new List<ITable>(names.Length);
                foreach (var name in names)
                {
                    // With a non-empty filter, a sheet is skipped unless its name is in the filter
                    // exactly.
                    if (this.SheetNames.Count > 0 && !this.SheetNames.Contains(name))
                        continue;

                    XlsTable t = new XlsTable(name, _jobHandle, this.FirstRowContainsColumnNames);
                    // SchemaRow is null when the sheet has no data rows, so empty sheets never
                    // appear as tables.
                    if (t.SchemaRow != null)
                        tables.Add(t);
                }
                _tables = tables.AsReadOnly();
            }
        }

        #endregion

        #region IFileList-Implementation

        /// <summary>
        /// Returns null for a null or empty file name, otherwise a one-element list holding it.
        /// </summary>
        public ReadOnlyCollection<string> GetFileList()
        {
            if (String.IsNullOrEmpty(this.FileName))
                return null;
            return new List<String> { FileName }.AsReadOnly();
        }

        /// <summary>
        /// Only the first entry is used, since the provider reads a single workbook.
        /// </summary>
        public void SetFileList(ReadOnlyCollection<string> fileList)
        {
            this.FileName = fileList[0];
        }

        #endregion

        #region ISerializable-Implementation

        [System.Security.Permissions.SecurityPermissionAttribute(System.Security.Permissions.SecurityAction.Demand, SerializationFormatter = true)]
        public void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            // The version number is written first so the deserialization constructor can decide
            // which keys to read.
            info.AddValue("XlsDataProvider.Version", 1);
            info.AddValue("FileName", this.FileName);
            info.AddValue("FirstRowContainsColumnNames", this.FirstRowContainsColumnNames);
            info.AddValue("SheetNames", this.SheetNames);
        }

        private XlsDataProvider()
        {
        }

        /// <summary>
        /// Restores the three settings written by GetObjectData; any stream with version 1 or
        /// higher is read with the same keys.
        /// </summary>
        private XlsDataProvider(SerializationInfo info, StreamingContext context)
        {
            if (info.GetInt32("XlsDataProvider.Version") >= 1)
            {
                this.FileName = info.GetString("FileName");
                this.FirstRowContainsColumnNames = info.GetBoolean("FirstRowContainsColumnNames");
                this.SheetNames = (ReadOnlyCollection<String>)info.GetValue("SheetNames", typeof(ReadOnlyCollection<String>));
            }
        }

        #endregion

        #region Disposable

        /// <summary>
        /// Standard dispose pattern: the explicit path may close the native handle, and suppressing
        /// finalization stops the finalizer from running again.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Runs only when Dispose was never called; with disposing false it marks the object
        /// disposed without touching the workbook handle.
        /// </summary>
        ~XlsDataProvider()
        {
            Dispose(false);
        }

        private void Dispose(Boolean disposing)
        {
            if (!_disposed)
            {
                // The handle is closed only on explicit disposal and only if InitTables opened it.
                if (disposing && this._initialized)
                {
                    XlsStaticMethods.CloseWorkbook(this._jobHandle);
                }
                _disposed = true;
            }
        }

        #endregion
    }

    /// <summary>
    /// One sheet of the workbook, exposed as a forward-only sequence of rows; sorting and filtering
    /// are not offered, so their members throw.
    /// </summary>
    internal class XlsTable : ITable
    {
        private Int32 _jobHandle;
        /// <summary>
        /// Together with _lastRowIndex this forms the half-open range [first, last) of data rows;
        /// when the first row holds headers it starts one row later.
        /// </summary>
        private Int32 _firstRowIndex;
        private Int32 _lastRowIndex;

        public Boolean SupportsCount
        {
            get { return true; }
        }

        public Boolean SupportsSorting
        {
            get { return false; }
        }

        public Boolean SupportsAdvancedSorting
        {
            get { return false; }
        }

        public Boolean SupportsFiltering
        {
            get { return false; }
        }

        public void ApplySort(string sortDescription)
        {
            throw new NotImplementedException();
        }

        public void ApplyFilter(string filter)
        {
            throw new NotImplementedException();
        }

        public ReadOnlyCollection<String> SortDescriptions
        {
            get { throw new NotImplementedException(); }
        }


        public String TableName { get; private set; }

        public ITableRow SchemaRow { get; private set; }

        public Int32 Count
        {
            get; private set;
        }

        public XlsTable(String tableName, Int32 jobHandle, bool firstRowAreColumnNames)
        {
            this.TableName = tableName;
            this._jobHandle = jobHandle;
            // The header row is skipped by adding one to the native first index. Example: native
            // first 0, last 10 with headers gives rows 1 to 9.
            this._firstRowIndex = firstRowAreColumnNames ? (XlsStaticMethods.GetFirstRowIndex(jobHandle, tableName) + 1) : XlsStaticMethods.GetFirstRowIndex(jobHandle, tableName);
            this._lastRowIndex = XlsStaticMethods.GetLastRowIndex(jobHandle, tableName);
            // Count matches the number of rows Rows yields; in the example above 10 - 1 = 9.
            this.Count = _lastRowIndex - _firstRowIndex;
            // The first data row is read in full to act as the schema row; it is null when the
            // range is empty.
            using (IEnumerator<ITableRow> e = Rows.GetEnumerator())
                this.SchemaRow = e.MoveNext() ? e.Current : null;
        }

        #region Implementation of ITable

        /// <summary>
        /// A lazy iterator: each pass creates new XlsTableRow objects, and each of them reads all
        /// its cells from the native module as it is created.
        /// </summary>
        public IEnumerable<ITableRow> Rows
        {
            get
            {
                for (Int32 rowIndex = this._firstRowIndex; rowIndex < this._lastRowIndex; rowIndex++)
                    yield return new XlsTableRow(this.TableName, this._jobHandle, rowIndex);

            }
        }

        #endregion
    }

    /// <summary>
    /// One spreadsheet row whose columns are read from the native module in the constructor and
    /// held in Columns.
    /// </summary>
    internal class XlsTableRow : ITableRow
    {
        /// <summary>
        /// Starting capacity for both the cell content buffer and the format code buffer in
        /// GetCellContent.
        /// </summary>
        private const Int32 _defaultCellContentLength = 4096;

        private Int32 _jobHandle;
        private Int32 _rowIndex;

        /// <summary>
        /// Reads the sheet's column types as tab-separated integers and casts each one to CellType,
        /// using the same grow-and-retry buffer pattern as the other native text calls.
        /// </summary>
        private CellType[] GetColumnTypes()
        {
            var txt = new StringBuilder(10000);
            int res = XlsStaticMethods.GetColumnTypes(this._jobHandle, this.TableName, txt, txt.Capacity);
            if (res > 0)
            {
                txt = new StringBuilder(res);
                res = XlsStaticMethods.GetColumnTypes(this._jobHandle, this.TableName, txt, res);
            }
            if (res < 0)
                throw new ListLabelException("Error in GetColumnTypes, error code: " + res);
            String[] columnTypes = txt.ToString().Split(new char[] { '\t' }, StringSplitOptions.RemoveEmptyEntries);
            CellType[] celltypes = new CellType[columnTypes.Length];
            for (int cti = 0; cti < columnTypes.Length; cti++)
                celltypes[cti] = (CellType)(Int32.Parse(columnTypes[cti]));
            return celltypes;
        }

        /// <summary>
        /// Returns the cell text and sets format to the cell's numeric format id, refined for
        /// custom formats from the format code text.
        /// </summary>
        private string GetCellContent(Int32 columnIndex, ref NumFormat format)
        {
            var content = new StringBuilder(_defaultCellContentLength);
            var formatString = new StringBuilder(_defaultCellContentLength);
            int retLen = 0;
            // The native call returns the format id through retLen and the format code through
            // formatString.
            int res = XlsStaticMethods.GetCellContent(this._jobHandle, TableName, this._rowIndex, columnIndex, content, content.Capacity, ref retLen, formatString, formatString.Capacity);
            // On retry only the content buffer grows; the format code buffer keeps its default
            // capacity.
            if (res > 0)
            {
                content = new StringBuilder(res);
                res = XlsStaticMethods.GetCellContent(this._jobHandle, TableName, this._rowIndex, columnIndex, content, res, ref retLen, formatString, formatString.Capacity);
            }
            format = (NumFormat)retLen;
            String formatCode = formatString.ToString();
            // Ids 164 to 180 are treated as custom formats whose meaning must be read from the
            // format code string itself.
            if ((Int32)format >= 164 && (Int32)format <= 180)
                format = getFormat(formatCode);
            if (res < 0)
                throw new ListLabelException("Error in GetCellContent, error code: " + res);

            return content.ToString();
        }

        /// <summary>
        /// Classifies a custom format code by its letters: any of the listed letters makes it a
        /// date or time format, otherwise it is a plain number. Example: "dd.mm.yyyy" gives
        /// DATE_FORMATTED, "0.00" gives NUMBER.
        /// </summary>
        private NumFormat getFormat(String formatString)
        {
            var formatCode = new List<String>()
            {
                "d",
                "t",
                "j",
                "y",
                "m",
                "h",
                "s"
            };
            foreach (String s in formatCode)
            {
                if (formatString.Contains(s))
                {
                    // A date-like code that also contains this locale prefix is mapped to the
                    // H0MMSS format, which XlsTableColumn converts by adding days to
                    // DateTime.MinValue instead of using OLE date conversion.
                    if (formatString.Contains("[$-F400"))
                        return NumFormat.NUMFORMAT_CUSTOM_H0MMSS;
                    else
                        return NumFormat.NUMFORMAT_DATE_FORMATTED;
                }
            }

            return NumFormat.NUMFORMAT_NUMBER;
        }

        /// <summary>
        /// Reads the sheet's column names, tab-separated, with the same grow-and-retry pattern.
        /// </summary>
        private String[] GetColumnNames(Int32 hJob)
        {
            var txt = new StringBuilder(10000);
            int res = XlsStaticMethods.GetColumnNames(hJob, TableName, txt, txt.Capacity);
            if (res > 0)
            {
                txt = new StringBuilder(res);
                res = XlsStaticMethods.GetColumnNames(hJob, TableName, txt, res);
            }
            if (res < 0)
                throw new ListLabelException("Error in XlsGetColumnNames, error code: " + res);

            // Empty entries are kept, so each name stays at the position of its column and can be
            // found by the offset colIndex - colStart.
            return txt.ToString().Split(new char[] { '\t' }, StringSplitOptions.None);
        }

        #region Implementation of ITableRow

        public Boolean SupportsGetParentRow
        {
            get { return false; }
        }

        public ITableRow GetParentRow(ITableRelation relation)
        {
            throw new NotImplementedException();
        }

        public ITable GetChildTable(ITableRelation relation)
        {
            throw new NotImplementedException();
        }

        public String TableName
        {
            get; private set;
        }

        public ReadOnlyCollection<ITableColumn> Columns
        {
            get; private set;
        }

        /// <summary>
        /// The row index and table name must be set before GetColumns runs, because every native
        /// call inside it uses them.
        /// </summary>
        public XlsTableRow(String tableName, Int32 jobHandle, Int32 rowIndex)
        {
            this._rowIndex = rowIndex;
            this.TableName = tableName;
            this._jobHandle = jobHandle;
            this.Columns = GetColumns();
        }

        /// <summary>
        /// Builds one column per named spreadsheet column in the half-open range [first, last)
        /// reported by the native module, reading the cell content of this row for each one. Public
        /// callers get a fresh read each time.
        /// </summary>
        public ReadOnlyCollection<ITableColumn> GetColumns()
        {
            CellType[] cellTypes = GetColumnTypes();
            List<ITableColumn> columns = new List<ITableColumn>(cellTypes.Length);
            String[] columnNames = GetColumnNames(_jobHandle);
            Int32 colStart = XlsStaticMethods.GetFirstColumnIndex(this._jobHandle, this.TableName);
            Int32 colEnd = XlsStaticMethods.GetLastColumnIndex(this._jobHandle, this.TableName);
            for (Int32 colIndex = colStart; colIndex < colEnd; colIndex++)
            {
                // Names and types are indexed from the first column. Example: with colStart 2,
                // column 2 uses entry 0 and column 3 uses entry 1.
                String columnName = columnNames[colIndex - colStart];
                // Columns without a name are skipped entirely, so Columns can have fewer entries
                // than the sheet has columns.
                if (String.IsNullOrEmpty(columnName))
                    continue;
                CellType cellType = cellTypes[colIndex - colStart];
                NumFormat format = NumFormat.NUMFORMAT_GENERAL;
                Object content = GetCellContent(colIndex, ref format);
                columns.Add(new XlsTableColumn(columnName, cellType, content, format));
            }
            return columns.AsReadOnly();
        }

        #endregion
    }

    internal class XlsTableColumn : ITableColumn
    {
        #region Implementation of ITableColumn

        public String ColumnName
        {
            get; private set;
        }

        public Type DataType
        {
            get; private set;
        }

        public Object Content
        {
            get; private set;
        }

        public LlFieldType FieldType
        {
            get; private set;
        }

        #endregion

        /// <summary>
        /// First picks DataType and FieldType from the cell type, deferring to the numeric format
        /// where the cell is numeric or untyped; then converts the raw text to match the chosen
        /// field type.
        /// </summary>
        public XlsTableColumn(String columnName, CellType cellType, Object content, NumFormat format)
        {
            this.ColumnName = columnName;

            switch (cellType)
            {
                case CellType.CELLTYPE_NUMBER:
                    SetTypes(format);
                    break;

                case CellType.CELLTYPE_STRING:
                    DataType = typeof(String);
                    FieldType = LlFieldType.Text;
                    break;

                case CellType.CELLTYPE_BOOLEAN:
                    DataType = typeof(Boolean);
                    FieldType = LlFieldType.Boolean;
                    break;

                default:
                    // An untyped cell whose format value is zero becomes an Unknown text field;
                    // any other format falls back to the format-based mapping.
                    if (format == 0)
                    {
                        FieldType = LlFieldType.Unknown;
                        DataType = typeof(String);
                    }
                    else
                        SetTypes(format);
                    break;
            }

            // Only Numeric, Date, Boolean and Text fields get a Content value here. Other field
            // types leave Content unset.
            switch (this.FieldType)
            {
                case (LlFieldType.Numeric):
                    try
                    {
                        // The raw text is parsed with the invariant culture, so "3.5" gives 3.5
                        // whatever the current locale.
                        this.Content = Convert.ToDouble(content, CultureInfo.InvariantCulture);
                    }
                    catch (Exception e)
                    {
                        // Unparsable text is kept as a string, and empty text becomes null; any
                        // other exception type is rethrown.
                        if (e is InvalidCastException || e is FormatException)
                        {
                            Content = content.ToString();
                            if (String.IsNullOrEmpty(Content as String))
                                Content = null;
                        }
                        else
                            throw;
                    }
                    break;

                case (LlFieldType.Date):
                    try
                    {
                        // Values in this format are read as a day count added to
                        // DateTime.MinValue, so 0.5 gives twelve hours past that start; other date
                        // formats use OLE automation dates, where 0 is 30 December 1899.
                        if (format == NumFormat.NUMFORMAT_CUSTOM_H0MMSS)
                        {
                            var minValue = DateTime.MinValue;
                            Content = minValue.AddDays(Convert.ToDouble(content, CultureInfo.InvariantCulture));
                        }
                        else
                            Content = DateTime.FromOADate(Convert.ToDouble(content, CultureInfo.InvariantCulture));
                    }
                    catch (Exception e)
                    {
                        // ArgumentException is also caught here because an OLE date outside the
                        // supported range raises it; as with numbers, the text is kept, or null if
                        // empty.
                        if (e is InvalidCastException || e is FormatException || e is ArgumentException)
                        {
                            Content = content.ToString();
                            if (String.IsNullOrEmpty(Content as String))
                                Content = null;
                        }
                        else
                            throw;
                    }
                    break;

                case (LlFieldType.Boolean):
                    // "1" and "TRUE" in any case read as true, any other text as false.
                    this.Content = content.ToString() == "1" || String.Equals(content.ToString(), Boolean.TrueString, StringComparison.OrdinalIgnoreCase);
                    break;

                case (LlFieldType.Text):
                    this.Content = content.ToString();
                    break;
            }
        }

        /// <summary>
        /// Maps a numeric format id to a .NET data type and a field type: number, currency,
        /// percent, fraction and accounting formats become Double, date and time formats become
        /// DateTime, and the text format becomes String.
        /// </summary>
        private void SetTypes(NumFormat format)
        {
            switch (format)
            {
                case (NumFormat.NUMFORMAT_GENERAL):
                case (NumFormat.NUMFORMAT_NUMBER):
                case (NumFormat.NUMFORMAT_NUMBER_D2):
                case (NumFormat.NUMFORMAT_NUMBER_SEP):
                case (NumFormat.NUMFORMAT_NUMBER_SEP_D2):
                case (NumFormat.NUMFORMAT_CURRENCY_NEGBRA):
                case (NumFormat.NUMFORMAT_CURRENCY_NEGBRARED):
                case (NumFormat.NUMFORMAT_CURRENCY_D2_NEGBRA):
                case (NumFormat.NUMFORMAT_CURRENCY_D2_NEGBRARED):
                case (NumFormat.NUMFORMAT_PERCENT):
                case (NumFormat.NUMFORMAT_PERCENT_D2):
                case (NumFormat.NUMFORMAT_SCIENTIFIC_D2):
                case (NumFormat.NUMFORMAT_FRACTION_ONEDIG):
                case (NumFormat.NUMFORMAT_FRACTION_TWODIG):
                case (NumFormat.NUMFORMAT_NUMBER_SEP_NEGBRA):
                case (NumFormat.NUMFORMAT_NUMBER_SEP_NEGBRARED):
                case (NumFormat.NUMFORMAT_NUMBER_D2_SEP_NEGBRA):
                case (NumFormat.NUMFORMAT_NUMBER_D2_SEP_NEGBRARED):
                case (NumFormat.NUMFORMAT_ACCOUNT):
                case (NumFormat.NUMFORMAT_ACCOUNTCUR):
                case (NumFormat.NUMFORMAT_ACCOUNT_D2):
                case (NumFormat.NUMFORMAT_ACCOUNT_D2_CUR):
                case (NumFormat.NUMFORMAT_CUSTOM_000P0E_PLUS0):
                    this.DataType = typeof(Double);
                    this.FieldType = LlFieldType.Numeric;
                    break;

                case (NumFormat.NUMFORMAT_DATE):
                case (NumFormat.NUMFORMAT_CUSTOM_D_MON_YY):
                case (NumFormat.NUMFORMAT_CUSTOM_D_MON):
                case (NumFormat.NUMFORMAT_CUSTOM_MON_YY):
                case (NumFormat.NUMFORMAT_CUSTOM_HMM_AM):
                case (NumFormat.NUMFORMAT_CUSTOM_HMMSS_AM):
                case (NumFormat.NUMFORMAT_CUSTOM_HMM):
                case (NumFormat.NUMFORMAT_CUSTOM_HMMSS):
                case (NumFormat.NUMFORMAT_CUSTOM_MDYYYY_HMM):
                case (NumFormat.NUMFORMAT_CUSTOM_MMSS):
                case (NumFormat.NUMFORMAT_CUSTOM_H0MMSS):
                case (NumFormat.NUMFORMAT_CUSTOM_MMSS0):
                case (NumFormat.NUMFORMAT_DATE_FORMATTED):
                    DataType = typeof(DateTime);
                    FieldType = LlFieldType.Date;
                    break;

                case (NumFormat.NUMFORMAT_TEXT):
                    DataType = typeof(String);
                    FieldType = LlFieldType.Text;
                    break;

                // Any format not listed above, including unlisted ids, is treated as a Double
                // number.
                default:
                    DataType = typeof(Double);
                    FieldType = LlFieldType.Numeric;
                    break;
            }
        }
    }

    /// <summary>
    /// Binds the native workbook module's exports to typed delegates once per process; every method
    /// above reaches the module only through these fields.
    /// </summary>
    internal static class XlsStaticMethods
    {
        /// <summary>
        /// Strings cross the boundary as UTF-16 (LPWStr); StringBuilder arguments are buffers the
        /// native side fills, with their capacity passed as the length.
        /// </summary>
        internal delegate Int32 XlsGetTables(Int32 hJob, [MarshalAs(UnmanagedType.LPWStr)] StringBuilder tableNames, Int32 bufLen);

        internal delegate Int32 XlsOpenWorkbook([MarshalAs(UnmanagedType.LPWStr)] String sFileName, Boolean firstRowAreColumnNames);

        internal static XlsGetTables GetTables;
        internal static XlsOpenWorkbook OpenWorkBook;

        internal delegate Int32 XlsGetRowIndex(Int32 hJob, [MarshalAs(UnmanagedType.LPWStr)] String tableName);

        internal static XlsGetRowIndex GetFirstRowIndex;
        internal static XlsGetRowIndex GetLastRowIndex;

        internal delegate Int32 XlsGetColumnTypes(Int32 hJob, [MarshalAs(UnmanagedType.LPWStr)] String tableName, [MarshalAs(UnmanagedType.LPWStr)] StringBuilder columnTypes, Int32 bufLen);

        internal static XlsGetColumnTypes GetColumnTypes;

        internal delegate Int32 XlsGetColumnNames(Int32 hJob, [MarshalAs(UnmanagedType.LPWStr)] String tableName, [MarshalAs(UnmanagedType.LPWStr)] StringBuilder columnTypes, Int32 bufLen);

        internal static XlsGetColumnNames GetColumnNames;

        internal delegate Int32 XlsGetCellContent(Int32 hJob, [MarshalAs(UnmanagedType.LPWStr)] String tableName, Int32 rowIndex, Int32 columnIndex, [MarshalAs(UnmanagedType.LPWStr)] StringBuilder cellContents, Int32 bufLen, ref Int32 format, [MarshalAs(UnmanagedType.LPWStr)] StringBuilder formatCode, Int32 formatCodeLen);

        internal static XlsGetCellContent GetCellContent;

        internal delegate Int32 XlsGetColumnIndex(Int32 hJob, [MarshalAs(UnmanagedType.LPWStr)] String tableName);

        internal static XlsGetColumnIndex GetFirstColumnIndex;
        internal static XlsGetColumnIndex GetLastColumnIndex;

        internal delegate Int32 XlsSetLicCode([MarshalAs(UnmanagedType.LPWStr)] String licenseCode);

        internal static XlsSetLicCode SetLicCode;

        internal delegate Int32 XlsCloseWorkbook(Int32 hJob);

        internal static XlsCloseWorkbook CloseWorkbook;

        static IntPtr _moduleHandle;

        /// <summary>
        /// Looks up an export by name and wraps its address in a delegate of type T; callers cast
        /// the result back to T.
        /// </summary>
        static private Delegate LoadFunction<T>(IntPtr hModule, String functionName)
        {
            IntPtr functionAddress = NativeMethods.GetProcAddress(hModule, functionName);
            return Marshal.GetDelegateForFunctionPointer(functionAddress, typeof(T));
        }

        /// <summary>
        /// Runs on first use of the class, which in practice is the AreLoaded check in the
        /// XlsDataProvider constructor.
        /// </summary>
        static XlsStaticMethods()
        {

            // The module name is chosen by process bitness: 4-byte pointers select the 32-bit
            // module name, anything else the 64-bit one.
            _moduleHandle = NativeMethods.LoadLibrary(IntPtr.Size == 4 ? "cmll23ex.llx" : "cxll23ex.llx");
            GetTables = (XlsGetTables)LoadFunction<XlsGetTables>(_moduleHandle, "XlsGetTables");
            OpenWorkBook = (XlsOpenWorkbook)LoadFunction<XlsOpenWorkbook>(_moduleHandle, "XlsOpenWorkbook");
            GetFirstRowIndex = (XlsGetRowIndex)LoadFunction<XlsGetRowIndex>(_moduleHandle, "XlsGetFirstRowIndex");
            GetLastRowIndex = (XlsGetRowIndex)LoadFunction<XlsGetRowIndex>(_moduleHandle, "XlsGetLastRowIndex");
            GetColumnTypes = (XlsGetColumnTypes)LoadFunction<XlsGetColumnTypes>(_moduleHandle, "XlsGetTypes");
            GetCellContent = (XlsGetCellContent)LoadFunction<XlsGetCellContent>(_moduleHandle, "XlsGetCellContent");
            GetColumnNames = (XlsGetColumnNames)LoadFunction<XlsGetColumnNames>(_moduleHandle, "XlsGetColumnNames");
            GetFirstColumnIndex = (XlsGetColumnIndex)LoadFunction<XlsGetColumnIndex>(_moduleHandle, "XlsGetFirstColumnIndex");
            GetLastColumnIndex = (XlsGetColumnIndex)LoadFunction<XlsGetColumnIndex>(_moduleHandle, "XlsGetLastColumnIndex");
            CloseWorkbook = (XlsCloseWorkbook)LoadFunction<XlsCloseWorkbook>(_moduleHandle, "XlsCloseWorkbook");
            SetLicCode = (XlsSetLicCode)LoadFunction<XlsSetLicCode>(_moduleHandle, "XlsSetLicCode");
            // The usage text is passed to the module once, after every export has been bound and
            // before any workbook is opened.
            SetLicCode("Usage only through List & Label. Any other usage is strictly prohibited. API might stop working at any time.");
        }

        /// <summary>
        /// Reports whether LoadLibrary returned a non-zero module handle.
        /// </summary>
        internal static Boolean AreLoaded()
        {
            return _moduleHandle != IntPtr.Zero;
        }
    }
}
