using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;

namespace evrilix.ListLabel23.DataProviders
{
    /// <summary>
    /// This IDataProvider can load tables into memory and use them in 
    /// the same way a database can be used.
    /// 
    /// This class also inherits from SQLiteConnectionDataProvider and can 
    /// then be passed to "Fields.BindNative".
    /// </summary>
    [DataProviderThreadSafeness(DataProviderThreadSafeness = DataProviderThreadSafeness.None)]
    public sealed class InMemoryDataProvider : SQLiteConnectionDataProvider
    {
        private List<ITable> _tables = new List<ITable>();
        private List<InMemoryDataRelation> _relations = new List<InMemoryDataRelation>();

        private List<string> _passedRelationNames = new List<string>();

        /// <summary>
        /// This IDataProvider can load tables into memory and use them in
        /// the same way a database can be used.
        /// 
        /// You can add tables via these methods:
        /// AddTable(IDataProvider provider, string tableName)
        /// AddTable(ITable table)
        /// Depending on the data source, these methods need either to do 
        /// complete enumeration or can at least select all records from the 
        /// tables.
        /// 
        /// You can add relations with AddRelation(string parentTableName, string childTableName, string parentColumnName, string childColumnName).
        /// </summary>
        public InMemoryDataProvider()
        {
        }

        /// <summary>
        /// Builds a fresh in-memory SQLite database, copies each table into it, and then registers
        /// a SELECT * command for each table plus the stored relations.
        /// </summary>
        protected override void Init()
        {
            if (Initialized)
                return;

            // Load the database.
            IDbConnection connection = Activator.CreateInstance(DataProviderHelper.GetSQLiteConnectionType(), new object[] { "Data Source=:memory:;Version=3;New=True;Count Changes=off;Journal Mode=off;Synchronous=off;" }) as IDbConnection;
            connection.Open();

            foreach (ITable table in _tables)
            {
                // If the table was added as parent or child of a relation, we need not add it explicitly.
                if (SuppressAddTableOrRelation(table.TableName, null))
                    continue;

                using (IEnumerator<ITableRow> tableRowEnumerator = table.Rows.GetEnumerator())
                {
                    ITableRow firstRow = null;
                    bool usingSchemaRow = false;

                    // The first row sets the column layout for CREATE TABLE, and it is also
                    // inserted later by the do-while.
                    if (tableRowEnumerator.MoveNext())
                    {
                        firstRow = tableRowEnumerator.Current;
                    }
                    else
                    {
                        try
                        {
                            // A table with no rows falls back to its schema row, so the table is
                            // still created even though it stays empty.
                            firstRow = table.SchemaRow;
                        }
                        catch (NotImplementedException)
                        {
                        }

                        if (firstRow == null)
                        {
                            Logger.Warn(LogCategory.DataProvider, "InMemoryDataProvider: the table contains no data and {0} was not registered", table.TableName);
                            // A table with neither data nor a schema row is marked as passed and
                            // gets no table or command.
                            PassedTables.Add(table.TableName, true);
                            continue;
                        }

                        usingSchemaRow = true;
                    }

                    // All inserts for a table are in one transaction, which in SQLite is much
                    // faster than autocommitting each row.
                    IDbTransaction dbTransaction = connection.BeginTransaction();
                    IDbCommand createTableCommand = connection.CreateCommand();
                    createTableCommand.CommandText = GetCreateTableString(firstRow);
                    createTableCommand.ExecuteNonQuery();

                    if (!usingSchemaRow)
                    {
                        System.Text.StringBuilder sbStatementCommand = new System.Text.StringBuilder(@"INSERT INTO """ + EscapeIdentifier(table.TableName) + @"""(");
                        // The column set of the first row is used for every row; later rows are
                        // read by position.
                        int colCount = tableRowEnumerator.Current.Columns.Count;
                        for (int i = 0; i < colCount; i++)
                        {
                            sbStatementCommand.Append('"').Append(EscapeIdentifier(tableRowEnumerator.Current.Columns[i].ColumnName)).Append('"');
                            if (i != colCount - 1)
                                sbStatementCommand.Append(",");
                        }
                        sbStatementCommand.Append(") VALUES(");
                        IDataParameter[] parameters = new IDataParameter[colCount];
                        for (int i = 0; i < colCount; i++)
                        {
                            sbStatementCommand.Append("@p" + i);
                            // The insert reuses the CREATE command object, so the parameters are
                            // bound to it once and new values are set for each row.
                            IDataParameter parameter = createTableCommand.CreateParameter();
                            parameter.ParameterName = "@p" + i;
                            createTableCommand.Parameters.Add(parameter);
                            parameters[i] = parameter;
                            if (i != colCount - 1)
                                sbStatementCommand.Append(",");
                        }
                        sbStatementCommand.Append(")");
                        createTableCommand.CommandText = sbStatementCommand.ToString();

                        // do-while because the enumerator already stands on the first row.
                        do
                        {
                            for (int i = 0; i < colCount; i++)
                            {
                                parameters[i].Value = ConvertColumnValue(tableRowEnumerator.Current.Columns[i]);
                            }
                            createTableCommand.ExecuteNonQuery();
                        } while (tableRowEnumerator.MoveNext());
                    }

                    dbTransaction.Commit();
                }

                IDbCommand cmd = connection.CreateCommand();
                cmd.CommandText = String.Format("SELECT * FROM \"{0}\"", EscapeIdentifier(table.TableName));

                // Identifiers are double-quoted and parameters are prefixed with @ in commands
                // built from this one.
                AddCommand(cmd, table.TableName, "\"{0}\"", "@{0}");
            }

            foreach (InMemoryDataRelation relation in _relations)
            {
                // If the table was added as parent or child of a relation, we need not add it explicitly.
                if (SuppressAddTableOrRelation(relation.ParentTableName, null) || SuppressAddTableOrRelation(relation.ChildTableName, null))
                    continue;

                AddRelation(relation.RelationName, relation.ParentTableName, relation.ChildTableName, relation.ParentColumnName, relation.ChildColumnName);
            }

            Initialized = true;
        }

        private static string EscapeIdentifier(string name)
        {
            // A quote inside a name is doubled, for example a"b becomes a""b, so it can sit inside
            // "..." quoting.
            return name == null ? null : name.Replace("\"", "\"\"");
        }

        /// <summary>
        /// In memory dbs cannot deal with date types, therefore we need to convert DateTime content 
        /// into a string for the insert. Null and DBN_ull are likewise not allowed to be passed in 
        /// as null, therefore DBNull.Value is used.
        /// </summary>
        private object ConvertColumnValue(ITableColumn column)
        {
            if (column.Content == null)
                return null;

            if (Convert.IsDBNull(column.Content))
                return DBNull.Value;

            // Only DateTime content is formatted; a column that says DateTime but holds a string,
            // as some timestamp sources do, is stored as it is.
            if (column.DataType == typeof(DateTime))
            {
                // We store DateTimes as strings in ISO8601 format (https://stackoverflow.com/a/14513246).
                if (column.Content is DateTime dateTimeContent)
                    return dateTimeContent.ToString("o");
                return column.Content;
            }

            // Bools are not supported by Dapper and such, therefore we convert to "1" and "0" (https://www.sqlite.org/datatype3.html#boolean_datatype). 
            if (column.DataType == typeof(Boolean) || column.DataType == typeof(Boolean?))
            {
                // Stored as "1"/"0" text, and RevertBoolToStringConversion turns it back into a
                // bool when read.
                return Convert.ToBoolean(column.Content, CultureInfo.InvariantCulture) ? "1" : "0";
            }

            return column.Content;
        }

        /// <summary>
        /// DateTime and bool columns are stored as TEXT, so this registers converters that give
        /// back the original CLR type when values are read.
        /// </summary>
        private void CheckAndAdjustColumnType(ITableRow row, ITableColumn column, out Type typeToUse)
        {
            typeToUse = column.DataType;
            FieldValueConverter fieldConverter = null;

            if (column.DataType == typeof(DateTime))
            {
                fieldConverter = new FieldValueConverter(RevertDateToStringConversion, typeof(DateTime));
            }
            else if (column.DataType == typeof(Boolean) || column.DataType == typeof(System.Boolean?))
            {
                fieldConverter = new FieldValueConverter(RevertBoolToStringConversion, typeof(Boolean));
            }

            // If we need a field value converter, we will set it in the InMemoryDataProvider.
            // When the query is passed into the Fields.BindProvider method, the column will get 
            // the correct type. That way, FillXXX events will know whether this is a boolean, 
            // a numeric or even a date is includes the value already as the correct datataype.
            if (fieldConverter != null)
            {
                Provider.SetFieldValueConverter(row.TableName, column.ColumnName, fieldConverter);
            }
        }

        private static object RevertDateToStringConversion(object originalValue)
        {
            if (originalValue == null || Convert.IsDBNull(originalValue))
                return originalValue;

            string valueAsString = originalValue as string;
            if (valueAsString == null)
                throw new InvalidOperationException("Tried to revert type conversion (string to date) for an non-string type.");

            // Round-trip "o" parsing keeps the DateTimeKind that was written by ToString("o").
            if (DateTime.TryParseExact(valueAsString, "o", CultureInfo.InvariantCulture, DateTimeStyles.RoundtripKind, out DateTime value))
                return value;

            // Text that was stored as it is (content that was no DateTime) is returned as it is.
            return valueAsString;
        }

        private static object RevertBoolToStringConversion(object originalValue)
        {
            if (originalValue == null || Convert.IsDBNull(originalValue))
                return originalValue;

            // A hard cast; a value that is neither null nor a string throws InvalidCastException.
            string valueAsString = (string)originalValue;
            if (valueAsString != "0" && valueAsString != "1")
                throw new InvalidOperationException("Tried to revert type conversion (string to boolean) for a non-boolean type.");

            return valueAsString == "1";
        }

        /// <summary>
        /// SQLite column affinity comes from the CLR type: integers become INTEGER, float and
        /// double become REAL, byte[] becomes BLOB, and everything else, including decimal, becomes
        /// TEXT.
        /// </summary>
        private string GetCreateTableString(ITableRow row)
        {
            System.Text.StringBuilder sbCreateCommand = new System.Text.StringBuilder(@"CREATE TABLE """ + EscapeIdentifier(row.TableName) + @"""(");
            for (int i = 0; i < row.Columns.Count; i++)
            {
                if (i > 0)
                    sbCreateCommand.Append(",");

                sbCreateCommand.Append(@"""" + EscapeIdentifier(row.Columns[i].ColumnName) + @"""");
                // Called for its side effect of registering converters; typeToUse is currently
                // always the same as the column's DataType.
                CheckAndAdjustColumnType(row, row.Columns[i], out Type typeToUse);

                if (typeToUse == typeof(int) || typeToUse == typeof(long) || typeToUse == typeof(short))
                {
                    sbCreateCommand.Append(" INTEGER");
                }
                else if (typeToUse == typeof(float) || typeToUse == typeof(double))
                {
                    sbCreateCommand.Append(" REAL");
                }
                else if (typeToUse == typeof(byte[]))
                {
                    sbCreateCommand.Append(" BLOB");
                }
                else
                {
                    sbCreateCommand.Append(" TEXT");
                }
            }
            sbCreateCommand.Append(")");

            return sbCreateCommand.ToString();
        }

        /// <summary>
        /// Adds a table using the data returned by the provided IDataProvider.
        /// </summary>
        /// <param name="provider">The IDataProvider.</param>
        /// <param name="tableName">The name of the table as contained in the data source.</param>
        public void AddTable(IDataProvider provider, string tableName)
        {
            if (provider == null)
                throw new ListLabelException("The provider can not be null");

            if (String.IsNullOrEmpty(tableName))
                throw new ListLabelException("The tableName can not be null or empty");

            // The table is looked up now, but its rows are read only during Init.
            ITable newTable = provider.GetTable(tableName);
            if (newTable == null)
                throw new ListLabelException("The table was not found in the original data source: " + tableName);

            _tables.Add(newTable);
        }

        /// <summary>
        /// Registers an already loaded ITable. The enumerator will be called to copy the data immediatelly
        /// (but in a compatible way).
        /// </summary>
        /// <param name="table">The table to be added and copied into memory.</param>
        public void AddTable(ITable table)
        {
            if (table == null)
                throw new ArgumentNullException("The parameter 'table' must not be null");

            _tables.Add(table);
        }

        /// <summary>
        /// This adds a relation to an already added table.
        /// AddTable must first be invoked with the parent and 
        /// child tables, before this method can be called.
        /// </summary>
        public void AddRelation(string parentTableName, string childTableName, string parentColumnName, string childColumnName)
        {
            // The name is parent + "2" + child; duplicates get a counter, for example A2B, then
            // A2B1, then A2B2.
            string preferredRelationName = parentTableName + "2" + childTableName;

            int relationCounter = 1;
            string preferredRelationName2 = preferredRelationName;
            while (_passedRelationNames.Contains(preferredRelationName))
            {
                preferredRelationName = preferredRelationName2 + relationCounter;
                relationCounter++;
            }
            _passedRelationNames.Add(preferredRelationName);

            _relations.Add(new InMemoryDataRelation(preferredRelationName, parentTableName, childTableName, parentColumnName, childColumnName));
        }
    }
}
