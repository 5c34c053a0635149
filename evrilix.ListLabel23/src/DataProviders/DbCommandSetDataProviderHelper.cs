using System;
using System.ComponentModel;
using System.Data;
using System.Text;
using System.Data.SqlClient; // because we try to cast explicitely to SqlParameter for udt support in SQL Server 2008.

namespace evrilix.ListLabel23.DataProviders
{
    internal class DbCommandSetDataProviderHelper
    {
        /// <summary>
        /// Applies all parameter settings for a user-defined type (UDT) parameter of SQL Server 2008.
        /// </summary>
        public static void HandleSqlServerUdtParameters(IDbDataParameter param, object value)
        {
            // DBNull leaves the parameter unchanged. Only a value whose runtime type is listed
            // gets UDT settings.
            if (value != DBNull.Value)
            {
                string typeName = value.GetType().FullName;
                string udtName;

                switch (typeName) // supported UDTs
                {
                    case "Microsoft.SqlServer.Types.SqlHierarchyId":
                        udtName = "HierarchyId";
                        break;

                    default:
                        udtName = string.Empty;
                        break;
                }

                // Precondition: param is an SqlParameter whenever value is a supported UDT.
                if (!string.IsNullOrEmpty(udtName))
                {
                    (param as SqlParameter).SqlDbType = SqlDbType.Udt;
                    (param as SqlParameter).UdtTypeName = udtName;
                }
            }
        }

	public static void SafeOpen( IDbConnection connection )
	{
		// Only Closed and Broken lead to Open; Open needs no action, and every other state throws.
		switch (connection.State)
		{
			case ConnectionState.Closed:
				// connection is closed, open it
				connection.Open();
				break;

			case ConnectionState.Open:
				// already open, nothing to do
				break;

            case ConnectionState.Broken: // not supported on .net CF
				// broken connection, close the connection and open it again for a
				// chance to establish a clean, new and working connection
				connection.Close();
				connection.Open();
				break;

			case ConnectionState.Connecting:
			case ConnectionState.Executing:
			case ConnectionState.Fetching:
			default:
				// if the connection is currently connection, cannot assume works well
				// data reader is open, transaction is active, etc.
				throw new LL_BadDatabaseStructure_Exception("Invalid connection state, the connection to the database cannot be opened. Check the properties of the passed Connection object.");
		}
    }

    /// <summary>
    /// Maps by type name. Example: typeof(Int32).Name is "Int32", giving DbType.Int32. typeof(int?)
    /// is named "Nullable`1" and falls back to DbType.Object, as does DBNull.
    /// </summary>
    public static DbType DbTypeFromType(Type t)
    {
        if (t == typeof(DBNull))
            return DbType.Object;

        try
        {
            return (DbType)Enum.Parse(typeof(DbType), t.Name);
        }
        catch (ArgumentNullException)
        {
            return DbType.Object;
        }
        catch (ArgumentException)
        {
            return DbType.Object;
        }
    }

    public static string StringValueOf(object value)
    {
        // Expects an enum value. Returns the member's DescriptionAttribute text if present,
        // otherwise its name.
        DescriptionAttribute[] attributes = (DescriptionAttribute[])value.GetType().GetField(value.ToString()).GetCustomAttributes(typeof(DescriptionAttribute), false);

        if (attributes.Length > 0)
        {
            return attributes[0].Description;
        }
        else
        {
            return value.ToString();
        }
    }


    /// <summary>
    /// Example: format "[{0}]", schema "dbo", table "Orders", column "Orders.ID", alias "OID" give
    /// "[dbo].[Orders].[ID] AS [OID]".
    /// </summary>
    public static string GetTableDotColumn(string identifierDelimiterFormat, string tableSchema, string tableName, string columnName, string alias, bool caseSensitive)
    {
        StringBuilder identifier = new StringBuilder();

        if (columnName == null) columnName = string.Empty;


        if (!string.IsNullOrEmpty(tableSchema)) // table+column identifier referenced - possibly complete schema+table+column reference
        {
            identifier.AppendFormat(identifierDelimiterFormat, tableSchema);
            // in case columnName is fully qualified
            if (columnName.StartsWith(tableSchema + ".", caseSensitive ? StringComparison.Ordinal : StringComparison.OrdinalIgnoreCase))
            {
                columnName = columnName.Substring(tableSchema.Length + 1);
            }
        }

        if (!string.IsNullOrEmpty(tableName))
        {
            if (identifier.Length > 0) identifier.Append(".");
            identifier.AppendFormat(identifierDelimiterFormat, tableName);
            // in case columnName is fully qualified
            if (columnName.StartsWith(tableName + ".", caseSensitive ? StringComparison.Ordinal : StringComparison.OrdinalIgnoreCase))
            {
                columnName = columnName.Substring(tableName.Length + 1);
            }
        }

        // With an empty column name only the schema and table part remains, e.g. "[dbo].[Orders]".
        if (!String.IsNullOrEmpty(columnName))
        {
            if (identifier.Length > 0) identifier.Append(".");
            identifier.AppendFormat(identifierDelimiterFormat, columnName);
        }

        if (!String.IsNullOrEmpty(alias))
        {
            identifier.AppendFormat(" AS " + identifierDelimiterFormat, alias);
        }

        return identifier.ToString();
    }

    }
}
