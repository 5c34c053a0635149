/*
 * Connects to databases named in the application's configuration through each entry's provider
 * factory, and reads or inserts table rows. Calls must go in order: getConnections loads the
 * configured entries, and getParamObject picks one, creates its factory and connection-string
 * builder, and returns a ConParams describing which parts can be edited. After that,
 * testConnection, writeData, readData or execStoredProcedure each copy that ConParams into the
 * shared builder via initConnection, open a fresh connection and close it in finally. Failures are
 * caught and turned into false or null, with the text kept for getErrorMessage.
 */
using System;
using System.Configuration;
using System.Data;
using System.Data.Common;
using System.Collections.Generic;
using System.Globalization;
using System.Resources;
using System.Security.Cryptography;
using System.Text;
using Microsoft.VisualBasic;


namespace GenericDB
{
    public class DBConnection
    {
        /// <summary>
        /// Filled by getConnections and read by getParamObject, so getConnections must run first.
        /// </summary>
        private ConnectionStringSettingsCollection connectionStrings;
        /// <summary>
        /// The selected entry's connection string with any CustomInfo tail cut off; containsKey
        /// searches this text and not the builder, so it keeps reflecting the configured string
        /// after initConnection edits the builder.
        /// </summary>
        private string inputConnectioString;
        private ConnectionStringSettings configConnectionString;
        /// <summary>
        /// providerFactory and connStringBuilder are set by getParamObject and shared by every
        /// later call; initConnection changes the builder in place, so its edits stay for the next
        /// call.
        /// </summary>
        private DbProviderFactory providerFactory;
        private DbConnectionStringBuilder connStringBuilder;
        /// <summary>
        /// Replaced by a new connection on each database call and closed in that call's finally
        /// block.
        /// </summary>
        private DbConnection connection;
        /// <summary>
        /// Last failure text; testConnection, writeData and readData clear it once the connection
        /// opens, but execStoredProcedure does not.
        /// </summary>
        private string errorMessage;
        /// <summary>
        /// Everything from CustomInfo= to the end of the connection string, or null when it is
        /// absent.
        /// </summary>
        private string extendedDBInfo;

        // https://datadirect.oracle.com/public/ddcentral/documents/ProductDocuments/ODBCp80/DataDirect%20Connect%20ODBC%208.0/Microsoft_Command_and_Driver_Manager_Attribute_Summary.html
        private const string SERVER = "Server";
        /// <summary>
        /// Key names searched for in the connection string; several are alternatives for one
        /// setting, such as UID, User ID and User for the user name.
        /// </summary>
        private const string DATASOURCE = "Data Source";
        private const string UID = "UID";
        private const string USERID = "User ID";
        private const string USER = "User";
        private const string PWD = "PWD";
        private const string PASSWORD = "Password";
        private const string DATABASE = "Database";
        private const string INITIALCATALOG = "Initial Catalog";
        private const string INTEGRATEDSEC = "Integrated Security";
        private const string TRUSTED = "Trusted_Connection";
        public DBConnection()
        {
            connectionStrings = null;
            inputConnectioString = null;
        }
        /// <summary>
        /// Returns an empty string rather than null when no error is recorded.
        /// </summary>
        public string getErrorMessage
        {
            get
            {
                if (errorMessage != null)
                {
                    return errorMessage;
                }
                else
                {
                    return "";
                }
            }

        }
        /// <summary>
        /// Lists the names of all configured connection strings in configuration order; these names
        /// are what getParamObject accepts.
        /// </summary>
        public string[] getConnections()
        {
            connectionStrings = ConfigurationManager.ConnectionStrings;


            string[] connectionstrings = new string[connectionStrings.Count];
            // The 1-based counter is shifted back by one, so for three entries it reads indexes 0,
            // 1 and 2.
            for (int i = 1; i <= connectionStrings.Count; i++)
            {
                connectionstrings[i - 1] = connectionStrings[i - 1].Name;
            }

            return connectionstrings;
        }
        /// <summary>
        /// Selects the configured entry named dbType, loads its provider factory and builder, and
        /// reports which parts its connection string has; the name must exist in the configuration.
        /// </summary>
        public ConParams getParamObject(string dbType)
        {
            configConnectionString = connectionStrings[dbType];
            providerFactory = DbProviderFactories.GetFactory(configConnectionString.ProviderName);
            inputConnectioString = connectionStrings[dbType].ConnectionString;
            // check for optional information
            int infoPos = inputConnectioString.LastIndexOf(@"CustomInfo=");
            if (infoPos != -1)
            {
                extendedDBInfo = inputConnectioString.Substring(infoPos);
                // remove this information
                inputConnectioString = inputConnectioString.Substring(0, infoPos);
            }
            else { 
                extendedDBInfo = null;
            }
                // build builder
                connStringBuilder = providerFactory.CreateConnectionStringBuilder();
            connStringBuilder.ConnectionString = inputConnectioString;
            // create object
           bool server = containsKey(SERVER);
            bool dataSource = containsKey(DATASOURCE);
            bool userName = containsKey(UID) || containsKey(USERID) || containsKey(USER);
            bool password = containsKey(PWD) || containsKey(PASSWORD);
            bool databaseName = containsKey(DATABASE) || containsKey(INITIALCATALOG);
            // Integrated Security counts when merely present, whatever its value, while
            // Trusted_Connection counts only when the builder reads its value as true in any
            // casing.
            bool intergratedSecurity = containsKey(INTEGRATEDSEC) || (containsKey(TRUSTED) && string.Equals(Convert.ToString(connStringBuilder[TRUSTED]), "true", StringComparison.OrdinalIgnoreCase));

            // Server becomes the server flag and Data Source the file flag, so a Data Source
            // connection is treated as file-based.
            ConParams cp = new ConParams(server, dataSource, userName, password, databaseName, intergratedSecurity);
            if (extendedDBInfo != null)
            {
                string value;
                // structure: [keyWord][doublepoint][value][;] 
                // example:  ...;storedProcedure:true;queryPreview:true;...
                Int32 start = extendedDBInfo.IndexOf("storedProcedure");
                int end;
                if (start != -1)
                {              // + 1 for double point                             
                    value = extendedDBInfo.Substring(start + "storedProcesure:".Length);
                    end = value.IndexOf(";");
                    value = value.Substring(0, end);
                    // Boolean.Parse accepts only true or false, in any casing and with surrounding
                    // spaces; anything else throws.
                    cp.CanStoredProcedure = Boolean.Parse(value);
                }
                start = extendedDBInfo.IndexOf("SQLdelimiter");
                if (start != -1)
                { // + 1 for double point                             
                    value = extendedDBInfo.Substring(start + "SQLdelimiter:".Length);
                    end = value.IndexOf(";");
                    value = value.Substring(0, end);
                    // The delimiter is kept verbatim, e.g. SQLdelimiter:'; yields a single quote,
                    // which writeData later uses to wrap string and date values in literal
                    // inserts.
                    cp.SQLDelmiter = value;
                }
                start = extendedDBInfo.IndexOf("parameters");
                if (start != -1)
                { // + 1 for double point                             
                    value = extendedDBInfo.Substring(start + "parameters:".Length);
                    end = value.IndexOf(";");
                    value = value.Substring(0, end);
                    // Turns on parameterised inserts in writeData.
                    cp.CanParameters = Boolean.Parse(value);
                }

            }
            return cp;

        }
        /// <summary>
        /// Applies cp to the shared builder, then opens and closes a connection; true means the
        /// open succeeded and clears the previous error, and false stores the exception message.
        /// </summary>
        public Boolean testConnection(ref ConParams cp)
        {
            // write variables to connection string
            initConnection(ref cp);
            // create object

            connection = providerFactory.CreateConnection();
            try
            {
                // set connection string
                connection.ConnectionString = connStringBuilder.ConnectionString;
                // open connection
                connection.Open();
                errorMessage = null;
                return true;
            }
            catch (Exception ex)
            {
                errorMessage = ex.Message;
                return false;
            }
            finally
            {
                connection.Close();
            }

        }
        /// <summary>
        /// Ordinal, case-sensitive substring search of the stored connection text, not of the
        /// builder's keys.
        /// </summary>
        private Boolean containsKey(String key)
        {
            if (inputConnectioString.Contains(key))
            {
                return true;
            }
            else
            {
                return false;
            }
        }
        /// <summary>
        /// Maps a DataTable column type to the DbType given to insert parameters; only string,
        /// Int32 and DateTime are mapped, and any other type keeps the enum's default,
        /// DbType.AnsiString.
        /// </summary>
        private DbType getDBType(Type typ)
        {
            DbType dbType = new DbType();
            if (typ == typeof(string))
            {
                dbType = DbType.String;
            }
            else if (typ == typeof(Int32))
            {
                dbType = DbType.Int32;
            }
            else if (typ == typeof(DateTime))
            {
                dbType = DbType.DateTime;
            }
            return dbType;
        }
        /// <summary>
        /// Copies the ConParams values into the builder. Server and Data Source exclude each other:
        /// with UseServerAdress a non-null address replaces both keys with Server, otherwise a
        /// non-null FilePath replaces both with Data Source. User name, password and database only
        /// overwrite a key the builder already has, trying the listed alternatives in order, and
        /// are not added when none is present.
        /// </summary>
        private void initConnection(ref ConParams cp)
        {
            // sets all variables from ConParams cp after connecting to a db using the information 

            // server
            if (cp.UseServerAdress && cp.ServerAdress != null)
            {
                // remove datasource
                if (containsKey(DATASOURCE))
                {
                    connStringBuilder.Remove(DATASOURCE);
                }
                // remove server 
                if (containsKey(SERVER))
                {
                    connStringBuilder.Remove(SERVER);
                }
                // add string
                connStringBuilder.Add(SERVER, cp.ServerAdress);
            }
            // A non-empty port is set under the key Port, which the indexer adds if absent.
            if (!string.IsNullOrEmpty(cp.ServerPort))
            {
                connStringBuilder["Port"] = cp.ServerPort;
            }
            // datasource
            if (!cp.UseServerAdress && cp.FilePath != null)
            {
                // remove server 
                if (containsKey(SERVER))
                {
                    connStringBuilder.Remove(SERVER);
                }
                // remove datasource
                if (containsKey(DATASOURCE))
                {
                    connStringBuilder.Remove(DATASOURCE);
                }

                // add string
                connStringBuilder.Add(DATASOURCE, cp.FilePath);

            }
            // user data
            // username
            if (cp.UserName != null)
            {
                if (connStringBuilder.ContainsKey(UID))
                {
                    connStringBuilder[UID] = cp.UserName;
                }
                else if (connStringBuilder.ContainsKey(USERID))
                {
                    connStringBuilder[USERID] = cp.UserName;
                }
                else if (connStringBuilder.ContainsKey(USER))
                {
                    connStringBuilder[USER] = cp.UserName;
                }

            }
            // password
            if (cp.UserPassword != null)
            {
                if (connStringBuilder.ContainsKey(PASSWORD))
                {
                    connStringBuilder[PASSWORD] = cp.UserPassword;

                }
                else if (connStringBuilder.ContainsKey(PWD))
                {
                    connStringBuilder[PWD] = cp.UserPassword;
                }
            }
            // database name
            if (cp.DatabaseName != null)
            {
                if (connStringBuilder.ContainsKey(DATABASE))
                {
                    connStringBuilder[DATABASE] = cp.DatabaseName;
                }
                else if (connStringBuilder.ContainsKey(INITIALCATALOG))
                {
                    connStringBuilder[INITIALCATALOG] = cp.DatabaseName;
                }
            }
            // integrated security
            if (cp.UseIntergratedSec)
            {
                if (connStringBuilder.ContainsKey(USERID))
                {
                    connStringBuilder.Remove(USERID);
                }
                if (connStringBuilder.ContainsKey(UID))
                {
                    connStringBuilder.Remove(UID);
                }
                if (connStringBuilder.ContainsKey(USER))
                {
                    connStringBuilder.Remove(USER);
                }
                if (connStringBuilder.ContainsKey(PASSWORD))
                {
                    connStringBuilder.Remove(PASSWORD);
                }
                if (connStringBuilder.ContainsKey(PWD))
                {
                    connStringBuilder.Remove(PWD);
                }
            }
            else
            {
                if (connStringBuilder.ContainsKey(INTEGRATEDSEC))
                {
                    connStringBuilder.Remove(INTEGRATEDSEC);
                }
                if (connStringBuilder.ContainsKey(TRUSTED))
                {
                    connStringBuilder.Remove(TRUSTED);
                }
            }


        }
        /// <summary>
        /// Inserts every row of sDatensatz into dbTable over one connection, one INSERT per row,
        /// using the DataTable's column names as table columns. With CanParameters a single
        /// parameterised command is reused for all rows; otherwise each row's values are written
        /// into the SQL text. The rows are not wrapped in a transaction, so rows written before a
        /// failure stay in the table. On any failure it returns false, and getErrorMessage then
        /// holds the exception message plus lastQuery.
        /// </summary>
        public Boolean writeData(string dbTable, ref DataTable sDatensatz, ref ConParams connectionParams)
        {
            // write variables to connection string
            String lastQuery = "";
            initConnection(ref connectionParams);

            // create object
            connection = providerFactory.CreateConnection();
            try
            {
                // set connection string
                connection.ConnectionString = connStringBuilder.ConnectionString;
                // open connection
                connection.Open();
                errorMessage = null;
                // create insert statement
                StringBuilder strInsertStmt = new StringBuilder();
                // replace columns and their values with parameters and their values
                if (connectionParams.CanParameters)
                {
                    List<DbParameter> dbParams = new List<DbParameter>();
                    StringBuilder strStmt = strInsertStmt;

                    strStmt.Append("INSERT INTO ");
                    strStmt.Append(dbTable);
                    strStmt.Append(" (");
                    for (int i = 0; i <= sDatensatz.Columns.Count - 1; i++)
                    {
                        strStmt.Append(sDatensatz.Columns[i].ColumnName);
                        strStmt.Append(", ");
                    }
                    // Cuts the trailing ", " after the last column, e.g. "INSERT INTO t (Id, Name,
                    // " becomes "INSERT INTO t (Id, Name".
                    strStmt.Remove(strInsertStmt.Length - 2, 2);
                    strStmt.Append(") VALUES (");
                    DbParameter dbParam;
                    // The placeholder style depends on the configured provider name: @name for
                    // Npgsql, MySqlConnector and System.Data.SqlClient, :name for
                    // System.Data.OracleClient, and positional ? for OleDb and Odbc, whose
                    // parameters are unnamed and bound by their order.
                    switch (configConnectionString.ProviderName)
                    {
                        case "Npgsql":
                        case "MySqlConnector":
                        case "System.Data.SqlClient":
                            {
                                for (int i = 0; i <= sDatensatz.Columns.Count - 1; i++)
                                {
                                    strStmt.Append("@");
                                    strStmt.Append(sDatensatz.Columns[i].ColumnName);
                                    strStmt.Append(", ");
                                    dbParam = providerFactory.CreateParameter();
                                    dbParam.ParameterName = "@" + sDatensatz.Columns[i].ColumnName;
                                    dbParams.Add(dbParam);
                                }

                                break;
                            }

                        case "System.Data.OracleClient":
                            {
                                for (int i = 0; i <= sDatensatz.Columns.Count - 1; i++)
                                {
                                    strStmt.Append(":");
                                    strStmt.Append(sDatensatz.Columns[i].ColumnName);
                                    strStmt.Append(", ");
                                    dbParam = providerFactory.CreateParameter();
                                    dbParam.ParameterName = ":" + sDatensatz.Columns[i].ColumnName;
                                    dbParams.Add(dbParam);
                                }
                                break;
                            }
                        case "System.Data.OleDb":
                            {
                                for (int i = 0; i <= sDatensatz.Columns.Count - 1; i++)
                                {
                                    strStmt.Append("?");
                                    strStmt.Append(", ");

                                    dbParam = providerFactory.CreateParameter();
                                    dbParams.Add(dbParam);
                                }
                                break;
                            }
                        case "System.Data.Odbc":
                            {
                                for (int i = 0; i <= sDatensatz.Columns.Count - 1; i++)
                                {
                                    strStmt.Append("?");
                                    strStmt.Append(", ");

                                    dbParam = providerFactory.CreateParameter();
                                    dbParams.Add(dbParam);
                                }
                                break;
                            }
                    }
                    strStmt.Remove(strInsertStmt.Length - 2, 2);
                    strStmt.Append(")");
                    strStmt = null;
                    // create command
                    DbCommand comm = providerFactory.CreateCommand();
                    comm.CommandText = strInsertStmt.ToString();
                    comm.Connection = connection;
                    // write and replace params
                    lastQuery = comm.CommandText + "\r\n";
                    // Parameters are added in column order, which the positional ? providers rely
                    // on.
                    for (Int32 i = 0; i <= sDatensatz.Columns.Count - 1; i++)
                    {
                        comm.Parameters.Add(dbParams[i]);
                    }

                    // The same command and parameter objects are reused for every row, with only
                    // values and types changing; e.g. columns Id and Name with rows (1,a) and
                    // (2,b) run the statement twice, and lastQuery gains @Id=1, @Name=a, @Id=2,
                    // @Name=b.
                    for (Int32 j = 0; j <= sDatensatz.Rows.Count - 1; j++)
                    {
                        for (Int32 i = 0; i <= sDatensatz.Columns.Count - 1; i++)
                        {
                            comm.Parameters[i].Value = sDatensatz.Rows[j][i];
                            comm.Parameters[i].DbType = getDBType(sDatensatz.Columns[i].DataType);


                            lastQuery = lastQuery + comm.Parameters[i].ParameterName + "=" + comm.Parameters[i].Value + "\r\n";
                        }
                        // A row reported as not inserted stops the loop through the catch block.
                        if (comm.ExecuteNonQuery() < 1)
                            throw new DataException("Error DBConnection1\r\n" + comm.CommandText);

                    }
                }
                else
                {
                    StringBuilder strStmt = strInsertStmt;
                    strStmt.Append("INSERT INTO ");
                    strStmt.Append(dbTable);
                    strStmt.Append(" (");
                    for (Int32 i = 0; i <= sDatensatz.Columns.Count - 1; i++)
                    {
                        strStmt.Append(sDatensatz.Columns[i].ColumnName);
                        strStmt.Append(", ");

                    }
                    strStmt.Remove(strInsertStmt.Length - 2, 2);
                    strStmt.Append(") VALUES (");
                    strStmt = null;


                    for (Int32 j = 0; j <= sDatensatz.Rows.Count - 1; j++)
                    {
                        // Each row starts from a fresh copy of the shared "INSERT INTO t (...)
                        // VALUES (" prefix.
                        StringBuilder myStatement = new StringBuilder(strInsertStmt.ToString());
                        for (Int32 i = 0; i <= sDatensatz.Columns.Count - 1; i++)
                        {
                            // DBNull gets no delimiter so that it is written as a bare NULL,
                            // string and DateTime columns get the configured delimiter, and other
                            // types get none. E.g. with delimiter ' a Name of O'Brien becomes
                            // 'O''Brien', a double 3.5 becomes 3.5 through the invariant culture,
                            // and a DateTime uses the current culture's ToString.
                            string delimiter = Convert.IsDBNull(sDatensatz.Rows[j][i]) ? "" : getSQLDelimiter(sDatensatz.Columns[i].DataType, ref connectionParams);
                            myStatement.Append(delimiter);
                            if(sDatensatz.Rows[j][i]!=null && !Convert.IsDBNull(sDatensatz.Rows[j][i]))
                            myStatement.Append(escapeValue(sDatensatz.Rows[j][i] is DateTime ? sDatensatz.Rows[j][i].ToString() : Convert.ToString(sDatensatz.Rows[j][i], CultureInfo.InvariantCulture), delimiter));
                            else myStatement.Append("NULL");
                            myStatement.Append(delimiter);
                            myStatement.Append(", ");
                        }
                        myStatement.Remove(myStatement.Length - 2, 2);
                        myStatement.Append(")");

                        // create command
                        DbCommand comm = providerFactory.CreateCommand();
                        comm.CommandText = myStatement.ToString();
                        comm.Connection = connection;
                        // write and replace params
                        lastQuery = comm.CommandText;
                        if (comm.ExecuteNonQuery() < 1)
                            throw new DataException("Error DBConnection1\r\n" + comm.CommandText);
                    }
                }

                // After all rows, the configured stored-procedure text runs on the same connection
                // when CustomInfo enabled storedProcedure and a text is set. Only a count of
                // exactly 0 fails; a negative count, which some providers return for statements
                // other than INSERT, UPDATE and DELETE, passes.
                if (connectionParams.NeedsStoredProcedure && !string.IsNullOrEmpty(connectionParams.StoredProcedure))
                {
                    DbCommand comm = providerFactory.CreateCommand();
                    comm.CommandText = connectionParams.StoredProcedure;
                    comm.Connection = connection;
                    lastQuery = comm.CommandText;
                    if (comm.ExecuteNonQuery() == 0)
                        throw new DataException("Error DBConnection2");
                }

                return true;

            }
            catch (Exception ex)
            {
                errorMessage = ex.Message + "\r\n" + lastQuery;
                return false;
            }
            finally
            {
                connection.Close();
            }
        }

        // runs one SQL call (e.g. "CALL proc('x')"); success leaves getErrorMessage as it was, so after a loop of calls it still tells of a failed one
        public Boolean execStoredProcedure(string storedProcedure, ref ConParams connectionParams)
        {
            initConnection(ref connectionParams);
            connection = providerFactory.CreateConnection();
            try
            {
                connection.ConnectionString = connStringBuilder.ConnectionString;
                connection.Open();
                DbCommand comm = providerFactory.CreateCommand();
                comm.CommandText = storedProcedure;
                comm.Connection = connection;
                // The affected-row count is ignored, so only an exception makes this call fail.
                comm.ExecuteNonQuery();
                return true;
            }
            catch (Exception ex)
            {
                // The SQL text is appended to the message so that the failing call can be
                // identified.
                errorMessage = ex.Message + "\r\n" + storedProcedure;
                return false;
            }
            finally
            {
                connection.Close();
            }
        }

        /// <summary>
        /// Returns the sFields columns of the dbTable rows whose sKey column equals sValue, as a
        /// DataTable whose columns are all typed string. It returns null both when nothing matches
        /// and on failure; after a null, an empty getErrorMessage means no match, since the error
        /// is cleared once the connection opens. Only sValue is quoted and escaped, while sFields,
        /// dbTable and sKey go into the SQL as given.
        /// </summary>
        public DataTable readData(string dbTable, ref ConParams connectionParams, string sKey, string sValue, string sFields)
        {
            // write variables to connection string
            initConnection(ref connectionParams);
            // create object
            connection = providerFactory.CreateConnection();
            try
            {
                // set connection string
                connection.ConnectionString = connStringBuilder.ConnectionString;
                // open connection
                connection.Open();
                errorMessage = null;
                // create query statement
                StringBuilder strQueryStmt = new StringBuilder();
                StringBuilder strStmt = strQueryStmt;
                strStmt.Append("SELECT " + sFields + " FROM ");
                strStmt.Append(dbTable);
                strStmt.Append(" WHERE ");
                // Doubles single quotes, e.g. O'Brien becomes 'O''Brien', and treats a null value
                // as an empty string.
                strStmt.Append(sKey + " = '" + (sValue ?? "").Replace("'", "''") + "'");
                // create command
                DbCommand comm = providerFactory.CreateCommand();
                comm.CommandText = strQueryStmt.ToString();
                comm.Connection = connection;
                DbDataReader reader;
                try
                {
                    reader = comm.ExecuteReader();
                }
                catch (Exception)
                {
                    // If the quoted comparison throws and sValue reads as an invariant-culture
                    // number, the query is retried without quotes; e.g. sValue " 42 " first runs
                    // WHERE id = ' 42 ' and then WHERE id = 42. A non-numeric value rethrows the
                    // original error to the outer catch.
                    decimal numericValue;
                    if (sValue == null || !decimal.TryParse(sValue, NumberStyles.Float, CultureInfo.InvariantCulture, out numericValue))
                        throw;
                    comm.CommandText = "SELECT " + sFields + " FROM " + dbTable + " WHERE " + sKey + " = " + sValue.Trim();
                    reader = comm.ExecuteReader();
                }
                // read data
                if (reader.HasRows)
                {
                    // return dataTable
                    DataTable retTable = new DataTable();
                    while (reader.Read())
                    {
                        DataRow dbRow = retTable.NewRow();
                        for (int i = 0; i <= reader.FieldCount - 1; i++)
                        {
                            // Columns are created while reading the first row and are named after
                            // the reader's fields.
                            if (retTable.Columns.Count - 1 < i)
                                retTable.Columns.Add(reader.GetName(i), typeof(string));
                            dbRow[i] = reader[i];
                        }
                        retTable.Rows.Add(dbRow);
                    }
                    reader.Close();
                    return retTable;
                }
                else
                {
                    // no return table
                    return null;
                }
            }
            catch (Exception ex)
            {
                errorMessage = ex.Message;
                return null;
            }
            finally
            {
                connection.Close();
            }
        }

        /// <summary>
        /// Doubles each occurrence of the delimiter inside the value; a null or empty delimiter
        /// leaves the value as it is.
        /// </summary>
        private static string escapeValue(string value, string delimiter)
        {
            if (string.IsNullOrEmpty(delimiter))
                return value;
            return value.Replace(delimiter, delimiter + delimiter);
        }

        /// <summary>
        /// Returns the configured delimiter for string and DateTime columns and an empty string for
        /// all other types; if no SQLdelimiter was configured the result is null, and writeData
        /// then writes those values unwrapped and unescaped.
        /// </summary>
        public string getSQLDelimiter(Type typ, ref ConParams connectionParams)
        {
            if (typ == typeof(string))
            {
                return connectionParams.SQLDelmiter;
            }
            else if (typ == typeof(DateTime))
            {
                return connectionParams.SQLDelmiter;
            }
            else
            {
                return "";
            }
        }
    }
}
