// The database providers: DbCommandSetDataProvider serves named commands as DbCommandWrapper tables with relations
// between them; DbConnectionDataProvider and its kin build such a set from a connection.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Data;
using System.Data.Common;
using System.Data.Odbc;
using System.Data.OleDb;
using System.Data.SqlClient;
using System.Linq;
using System.Runtime.Serialization;
using System.Text.RegularExpressions;
using evrilix.ListLabel23.DataProviders.SqlTokenizer;
using Irony.Parsing;

namespace evrilix.ListLabel23.DataProviders
{
	/// <summary>Turns a value read from the database into the value (and type) the report gets.</summary>
	public sealed class FieldValueConverter
	{
		/// <summary>
		/// SetFieldValueConverter stores instances under a "table.column" key, and
		/// GetFieldValueConverter looks them up by the same key.
		/// </summary>
		public FieldValueConverter(Func<object, object> handler, Type outputType)
		{
			Handler = handler;
			OutputType = outputType;
		}

		public Func<object, object> Handler { get; private set; }
		public Type OutputType { get; private set; }
	}

	/// <summary>A relation condition built once for a table's query (see DbCommandWrapper.BuildSql).</summary>
	internal sealed class CachedRelationQuery
	{
		/// <summary>
		/// GetRelatedTable keeps a clone of TokenizedSql here and hands each table another clone of
		/// it, so no table changes the cached token tree.
		/// </summary>
		public ITokenizedSqlQuery TokenizedSql { get; set; }
		public string CommandText { get; set; }
	}

	/// <summary>Lets a handler translate a filter expression part into SQL before the built-in rules do.</summary>
	public sealed class TranslateFilterSyntaxEventArgs : EventArgs
	{
		/// <summary>
		/// Name and Result are settable so that a handler can rename the part and supply its SQL.
		/// OnTranslateFilterSyntax copies both back to the caller only when Handled is set.
		/// </summary>
		internal TranslateFilterSyntaxEventArgs(LlExpressionPart part, int argumentCount, object name, object[] arguments)
		{
			Part = part;
			ArgumentCount = argumentCount;
			Name = name;
			Arguments = arguments;
		}

		public LlExpressionPart Part { get; private set; }
		public int ArgumentCount { get; private set; }
		public object[] Arguments { get; private set; }
		public object Name { get; set; }
		public object Result { get; set; }
		public bool Handled { get; set; }
	}

	/// <summary>Lets a handler change or replace a command just before it is executed.</summary>
	public sealed class ExecuteDbCommandEventArgs : EventArgs
	{
		/// <summary>
		/// The setter lets a handler swap in another command; OnExecuteDbCommand writes that
		/// command back through its ref parameter.
		/// </summary>
		internal ExecuteDbCommandEventArgs(IDbCommand command) { Command = command; }
		public IDbCommand Command { get; set; }
	}

	/// <summary>A column read from a data reader; OriginalDataType is the database's type name.</summary>
	internal sealed class DataReaderTableColumn : ISqlTableColumn
	{
		public DataReaderTableColumn(string columnName, Type dataType, object content, string originalDataType)
		{
			ColumnName = columnName;
			DataType = dataType;
			Content = content;
			OriginalDataType = originalDataType;
		}

		public string ColumnName { get; private set; }
		public Type DataType { get; private set; }
		public object Content { get; private set; }
		public string OriginalDataType { get; private set; }
		/// <summary>
		/// The type information comes from DataType and OriginalDataType; FieldType is always
		/// Unknown.
		/// </summary>
		public LlFieldType FieldType { get { return LlFieldType.Unknown; } }
	}

	/// <summary>A row of a DbCommandWrapper; child tables and parent rows are queried through the command set.</summary>
	internal sealed class DataReaderTableRow : ITableRow
	{
		private readonly DbCommandSetDataProvider _commandSet;

		/// <summary>
		/// AsReadOnly wraps the passed list without copying it, so later changes to that list show
		/// through Columns.
		/// </summary>
		public DataReaderTableRow(DbCommandSetDataProvider commandSet, string tableName, List<ITableColumn> columns, bool supportsGetParentRow)
		{
			_commandSet = commandSet;
			TableName = tableName;
			Columns = columns.AsReadOnly();
			SupportsGetParentRow = supportsGetParentRow;
		}

		public bool SupportsGetParentRow { get; private set; }
		public string TableName { get; private set; }
		public ReadOnlyCollection<ITableColumn> Columns { get; private set; }

		/// <summary>
		/// The returned table is a fresh wrapper bound to this row's key values, and the caller
		/// owns it.
		/// </summary>
		public ITable GetChildTable(ITableRelation relation)
		{
			return _commandSet.GetRelatedTable(relation, this, false);
		}

		/// <summary>
		/// The related query is disposed once the first row is read; the result is null when no
		/// parent row matches.
		/// </summary>
		public ITableRow GetParentRow(ITableRelation relation)
		{
			using (DbCommandWrapper table = _commandSet.GetRelatedTable(relation, this, true))
			{
				return table.Rows.FirstOrDefault();
			}
		}
	}

	/// <summary>A relation between two commands of a DbCommandSetDataProvider; columns of multi-field keys are tab-separated.</summary>
	internal sealed class DbCommandSetRelation : ITableRelation, ISchemaProvider
	{
		private readonly DbCommandSetDataProvider _commandSet;

		/// <summary>
		/// For multi-field keys, GetRelatedTable splits ParentColumnName and ChildColumnName on
		/// '\t' and pairs the columns by position.
		/// </summary>
		public DbCommandSetRelation(DbCommandSetDataProvider commandSet, string relationName, string parentTableName, string childTableName, string parentColumnName, string childColumnName)
		{
			_commandSet = commandSet;
			RelationName = relationName;
			ParentTableName = parentTableName;
			ChildTableName = childTableName;
			ParentColumnName = parentColumnName;
			ChildColumnName = childColumnName;
		}

		public string RelationName { get; private set; }
		public string ParentTableName { get; private set; }
		public string ChildTableName { get; private set; }
		public string ParentColumnName { get; private set; }
		public string ChildColumnName { get; private set; }

		/// <summary>
		/// These four lookups need the table names to be in LocalizedTableNames. AddCommand adds a
		/// name there only for commands that are not stored procedures; for any other name the
		/// dictionary indexer throws KeyNotFoundException.
		/// </summary>
		public string ParentTableSchema { get { return _commandSet.LocalizedTableNames[ParentTableName].Key; } }
		public string ChildTableSchema { get { return _commandSet.LocalizedTableNames[ChildTableName].Key; } }
		public string PhysicalParentTableName { get { return _commandSet.LocalizedTableNames[ParentTableName].Value; } }
		public string PhysicalChildTableName { get { return _commandSet.LocalizedTableNames[ChildTableName].Value; } }
	}

	/// <summary>
	/// A set of named database commands: each command is a table (a DbCommandWrapper that rewrites its SQL for
	/// used identifiers, sorting, filters and relations), and relations join them by their columns.
	/// </summary>
	public class DbCommandSetDataProvider : IDataProvider, ICanHandleUsedIdentifiers, ISupportsLogger, IDisposable
	{
		/// <summary>
		/// The SQL grammar data is static, so all instances share it; Tokenize builds it on first
		/// use under this lock.
		/// </summary>
		private static readonly object SqlLanguageLock = new object();
		private static LanguageData _sqlLanguage;

		/// <summary>
		/// These are the master wrappers, at most one per table name. Callers get clones of them,
		/// never the masters.
		/// </summary>
		private readonly List<DbCommandWrapper> _tables = new List<DbCommandWrapper>();
		/// <summary>
		/// Tables registered through AddTempTable; Dispose disposes whatever is still listed.
		/// </summary>
		private readonly List<DbCommandWrapper> _tempTables = new List<DbCommandWrapper>();
		private readonly List<ITableRelation> _relations = new List<ITableRelation>();
		private readonly Dictionary<string, Dictionary<string, string>> _userDefinedAliases = new Dictionary<string, Dictionary<string, string>>();
		private readonly Dictionary<string, FieldValueConverter> _fieldValueConverters = new Dictionary<string, FieldValueConverter>();
		/// <summary>
		/// The key is the relation name, the direction and the table's SQL, and the value is the
		/// query BuildSql produced for that key.
		/// </summary>
		private readonly Dictionary<string, CachedRelationQuery> _relationQueryCache = new Dictionary<string, CachedRelationQuery>();
		private ILlLogger _logger;

		/// <summary>
		/// UseJoinsForParentRow, PrefixTableNameWithSchema, UseMsAccessSqlSyntax and CaseSensitive
		/// start out false.
		/// </summary>
		public DbCommandSetDataProvider()
		{
			MinimalSelect = true;
			SupportGetParentRow = true;
			SupportGetCount = true;
			SupportSorting = true;
			ColumnCaching = true;
			CancelBeforeClose = true;
		}

		#region Settings

		/// <summary>Selects only the columns the report uses, and lets filters, counts and aggregates run as SQL.</summary>
		public bool MinimalSelect { get; set; }
		/// <summary>
		/// GetMasterTable copies these three values onto the master table every time it fetches it,
		/// so a change affects tables fetched after it.
		/// </summary>
		public bool SupportGetParentRow { get; set; }
		public bool SupportGetCount { get; set; }
		public bool SupportSorting { get; set; }
		/// <summary>Reuses the column objects of the first row for the following ones.</summary>
		public bool ColumnCaching { get; set; }
		/// <summary>Cancels a command before its reader is closed, so that unread rows are not fetched.</summary>
		public bool CancelBeforeClose { get; set; }
		/// <summary>Reads fields of parent rows (1:1 relations) through LEFT JOINs in the table's own query.</summary>
		public bool UseJoinsForParentRow { get; set; }
		public bool PrefixTableNameWithSchema { get; set; }
		/// <summary>
		/// AddCommand also switches this on for Access commands, and nothing in this class switches
		/// it back off.
		/// </summary>
		public bool UseMsAccessSqlSyntax { get; set; }
		/// <summary>
		/// Decides whether GetRelatedTable matches key column names ordinally or ignoring case.
		/// </summary>
		public bool CaseSensitive { get; set; }

		public event EventHandler<TranslateFilterSyntaxEventArgs> TranslateFilterSyntax;
		public event EventHandler<ExecuteDbCommandEventArgs> ExecuteDbCommand;

		#endregion

		#region State shared with the tables

		/// <summary>
		/// Indexed by table name; a later AddCommand for the same name replaces the earlier entry.
		/// </summary>
		internal Dictionary<string, IDbCommand> CommandMap { get; } = new Dictionary<string, IDbCommand>();
		/// <summary>Table name -> (schema, physical table name) of the command's FROM.</summary>
		internal Dictionary<string, KeyValuePair<string, string>> LocalizedTableNames { get; } = new Dictionary<string, KeyValuePair<string, string>>();
		/// <summary>Physical table name -> schema.</summary>
		internal Dictionary<string, string> TableSchemas { get; } = new Dictionary<string, string>();
		/// <summary>Generated column alias -> identifier of a parent-row field.</summary>
		internal Dictionary<string, string> ColumnAliases { get; } = new Dictionary<string, string>();
		/// <summary>Connection type -> format of a named parameter, e.g. "@{0}".</summary>
		internal Dictionary<Type, string> ParameterFormatMap { get; } = new Dictionary<Type, string>
		{
			{ typeof(SqlConnection), "@{0}" },
			{ typeof(OleDbConnection), "?" },
			{ typeof(OdbcConnection), "?" },
		};
		/// <summary>
		/// This cache is shared with the tables and guarded by SchemaRowCacheLock rather than by
		/// locking the dictionary itself.
		/// </summary>
		internal Dictionary<string, ITableRow> SchemaRowCache { get; } = new Dictionary<string, ITableRow>();
		internal object SchemaRowCacheLock { get; } = new object();

		internal ILlLogger Logger
		{
			// Falls back to the core debug-output logger until SetLogger supplies one.
			get { return _logger ?? LoggingHelper.LlCoreDebugOutputLogger; }
		}

		#endregion

		#region Commands and relations

		public void AddCommand(IDbCommand command, string tableName)
		{
			// Passing null for both formats lets the connection type choose them.
			AddCommand(command, tableName, null, null);
		}

		public void AddCommand(IDbCommand command, string tableName, string identifierDelimiterFormat)
		{
			AddCommand(command, tableName, identifierDelimiterFormat, null);
		}

		/// <summary>
		/// Adds a command as table tableName. identifierDelimiterFormat quotes names (e.g. "[{0}]"), parameterFormat
		/// names parameters for the command's connection type (e.g. "@{0}"); null takes the defaults of the connection.
		/// </summary>
		public void AddCommand(IDbCommand command, string tableName, string identifierDelimiterFormat, string parameterFormat)
		{
			// command.Connection must already be set, because its type drives both formats and a
			// null connection throws here.
			Type connectionType = command.Connection.GetType();
			string typeName = connectionType.Name;
			// When no format is given, SqlClient, OleDb and Odbc connections get "[{0}]", a type
			// named MySqlConnection gets "`{0}`", and every other type gets "\"{0}\"".
			identifierDelimiterFormat = identifierDelimiterFormat ?? (command.Connection is SqlConnection || command.Connection is OleDbConnection || command.Connection is OdbcConnection ? "[{0}]" : typeName == "MySqlConnection" ? "`{0}`" : "\"{0}\"");
			// An explicit parameterFormat always overrides the map entry. Otherwise a known
			// connection type gets an entry only if it has none yet, with ":{0}" for
			// OracleConnection and "@{0}" for the others, e.g. NpgsqlConnection becomes "@{0}".
			if (parameterFormat != null)
			{
				ParameterFormatMap[connectionType] = parameterFormat;
			}
			else if (!ParameterFormatMap.ContainsKey(connectionType) && Regex.IsMatch(typeName, "^(Sqlite|SQLite|Npgsql|MySql|Oracle)Connection$"))
			{
				ParameterFormatMap[connectionType] = typeName == "OracleConnection" ? ":{0}" : "@{0}";
			}

			DbCommandType dbCommandType = GetCommandType(command);
			// Detecting one Access command is enough to switch the whole provider to Access SQL
			// syntax.
			if (dbCommandType == DbCommandType.AccessCommand)
			{
				UseMsAccessSqlSyntax = true;
			}

			ITokenizedSqlQuery tokens = null;
			var aliases = new Dictionary<string, string>();
			// Stored procedures are not tokenized, so their wrapper gets null tokens and they get
			// no LocalizedTableNames or TableSchemas entry.
			if (command.CommandType != CommandType.StoredProcedure)
			{
				tokens = Tokenize(command.CommandText, identifierDelimiterFormat);
				if (tokens != null)
				{
					tokens.ExtractUserDefinedAliasesTo(aliases);
				}
				// Gives e.g. ("dbo", "Orders"), or (null, tableName) when no name can be read from
				// FROM. TableSchemas is keyed by physical name, so if two tables read the same
				// physical table, the last schema wins.
				KeyValuePair<string, string> physicalName = GetPhysicalTableName(tableName, tokens, identifierDelimiterFormat);
				LocalizedTableNames[tableName] = physicalName;
				TableSchemas[physicalName.Value] = physicalName.Key;
			}

			CommandMap[tableName] = command;
			_userDefinedAliases[tableName] = aliases;
			// Adding a name again replaces its master wrapper instead of adding a second one.
			_tables.RemoveAll(t => t.TableName == tableName);
			// IsMasterInstance marks the wrapper that is kept in _tables; GetTable and
			// GetRelatedTable hand out Clone() copies of it.
			_tables.Add(new DbCommandWrapper(this, command, tokens, tableName, identifierDelimiterFormat, dbCommandType, aliases)
			{
				IsMasterInstance = true,
			});
		}

		/// <summary>
		/// Relations are not checked against the tables and may repeat; GetRelation returns the
		/// first one with a matching name.
		/// </summary>
		public void AddRelation(string relationName, string parentTableName, string childTableName, string parentColumnName, string childColumnName)
		{
			_relations.Add(new DbCommandSetRelation(this, relationName, parentTableName, childTableName, parentColumnName, childColumnName));
		}

		private static ITokenizedSqlQuery Tokenize(string sql, string identifierDelimiterFormat)
		{
			// The lock covers only creating the shared LanguageData; tokenizing itself runs
			// outside it.
			lock (SqlLanguageLock)
			{
				if (_sqlLanguage == null)
				{
					_sqlLanguage = new LanguageData(new SqlGrammar());
				}
			}

			ITokenizedSqlQuery tokens = null;
			try
			{
				// Only NullReferenceException, InvalidOperationException and ArgumentException are
				// caught here; any other exception propagates to AddCommand's caller.
				tokens = new SqlGrammarTokenizer(sql, _sqlLanguage).GetTokenizedQuery();
			}
			catch (Exception ex) when (ex is NullReferenceException || ex is InvalidOperationException || ex is ArgumentException)
			{
				// The grammar covers plain SELECTs only; anything else is left to the regex tokenizer.
			}
			// The regex tokenizer runs when the grammar tokenizer threw one of those exceptions or
			// returned null.
			return tokens ?? new SqlRegexTokenizer(sql, GetIdentifierPattern(identifierDelimiterFormat)).GetTokenizedQuery();
		}

		/// <summary>The schema and name of the first table in FROM, e.g. ("dbo", "Orders") for "[dbo].[Orders] o".</summary>
		private static KeyValuePair<string, string> GetPhysicalTableName(string tableName, ITokenizedSqlQuery tokens, string identifierDelimiterFormat)
		{
			// With "{0}" only bare words count as name parts. Otherwise a part is either a
			// delimited name or a bare word; for "[{0}]" this gives \[(.+?)]|[\w$#]+.
			string part = identifierDelimiterFormat == "{0}" ? @"[\w$#]+" : GetIdentifierPattern(identifierDelimiterFormat).Trim('^', '$') + @"|[\w$#]+";
			// The dotted name must begin the FROM text, after optional white space; unparsed
			// tokens or no FROM give Match.Empty and so the fallback below.
			Match match = tokens == null || !tokens.SuccessfullyParsed ? Match.Empty : Regex.Match(tokens.From ?? string.Empty, @"^\s*((?:" + part + @")(?:\.(?:" + part + @"))*)");
			if (!match.Success)
			{
				return new KeyValuePair<string, string>(null, tableName);
			}
			// Each dotted piece gives its captured bare name when delimited, otherwise the whole
			// word. "[dbo].[Orders]" gives ["dbo","Orders"], and "a.b.c" gives ["a","b","c"] and
			// then ("b","c").
			string[] names = Regex.Matches(match.Groups[1].Value, part).Cast<Match>().Select(m => m.Groups.Count > 1 && m.Groups[1].Success ? m.Groups[1].Value : m.Value).ToArray();
			return new KeyValuePair<string, string>(names.Length > 1 ? names[names.Length - 2] : null, names[names.Length - 1]);
		}

		/// <summary>A pattern for a delimited identifier whose first group is the bare name, e.g. ^\[(.+?)]$ for "[{0}]".</summary>
		internal static string GetIdentifierPattern(string identifierDelimiterFormat)
		{
			// The format must contain "{0}"; otherwise IndexOf returns -1 and Substring throws
			// ArgumentOutOfRangeException. For "\"{0}\"" the result is ^"(.+?)"$.
			int index = identifierDelimiterFormat.IndexOf("{0}", StringComparison.Ordinal);
			return "^" + Regex.Escape(identifierDelimiterFormat.Substring(0, index)) + "(.+?)" + Regex.Escape(identifierDelimiterFormat.Substring(index + 3)) + "$";
		}

		internal static DbCommandType GetCommandType(IDbCommand command)
		{
			// A null connection or connection string becomes an empty string, which only the OleDb
			// and Odbc branch reads.
			string connectionString = command.Connection == null ? string.Empty : command.Connection.ConnectionString ?? string.Empty;
			// Matching on the type name needs no reference to the provider assemblies, but derived
			// command types with other names fall to Generic.
			switch (command.GetType().Name)
			{
				case "SqlCommand":
					return DbCommandType.SqlCommand;
				case "OleDbCommand":
				case "OdbcCommand":
					// An OleDb or Odbc command counts as Access when its connection string names
					// the Jet or ACE provider or an Access driver, or contains .mdb or .accdb,
					// e.g. "Data Source=sales.accdb".
					return Regex.IsMatch(connectionString, @"Microsoft\.(Jet|ACE)|Access Driver|\.mdb|\.accdb", RegexOptions.IgnoreCase) ? DbCommandType.AccessCommand : DbCommandType.Generic;
				case "AdomdCommand":
					return DbCommandType.AdomdCommand;
				case "NpgsqlCommand":
					return DbCommandType.PostgresSQLCommand;
				case "OracleCommand":
					return DbCommandType.OracleCommand;
				case "MySqlCommand":
					return DbCommandType.MySqlCommand;
				default:
					return DbCommandType.Generic;
			}
		}

		#endregion

		#region Services for the tables

		[Obsolete("Aliases of the own table are passed to each DbCommandWrapper; this is for the tables of joined relations.")]
		internal Dictionary<string, string> GetUserDefinedAliases(string tableName)
		{
			Dictionary<string, string> aliases;
			// An unknown table name gets a new empty dictionary, which is not stored.
			return _userDefinedAliases.TryGetValue(tableName, out aliases) ? aliases : new Dictionary<string, string>();
		}

		public void SetFieldValueConverter(string tableName, string columnName, FieldValueConverter converter)
		{
			// The key joins table and column with a dot, e.g. "Orders.Total"; setting a converter
			// again for the same pair replaces the old one.
			_fieldValueConverters[tableName + "." + columnName] = converter;
		}

		internal FieldValueConverter GetFieldValueConverter(string tableName, string columnName)
		{
			FieldValueConverter converter;
			return _fieldValueConverters.TryGetValue(tableName + "." + columnName, out converter) ? converter : null;
		}

		internal void AddTempTable(DbCommandWrapper table)
		{
			// The list is guarded by locking itself, the same lock Dispose takes to copy it.
			lock (_tempTables)
				_tempTables.Add(table);
		}

		internal void RemoveTempTable(DbCommandWrapper table)
		{
			lock (_tempTables)
				_tempTables.Remove(table);
		}

		/// <summary>In-memory databases live in their connection, so their commands keep it instead of a copy.</summary>
		internal bool IsInMemoryDatabase(IDbConnection connection)
		{
			// Matches the SQLite ":memory:" data source and "Mode=Memory" in the connection
			// string, ignoring case.
			return Regex.IsMatch(connection.ConnectionString ?? string.Empty, @":memory:|Mode\s*=\s*Memory", RegexOptions.IgnoreCase);
		}

		internal IDbConnection CloneConnection(IDbConnection connection)
		{
			// ICloneable connections clone themselves. Any other connection type needs a public
			// parameterless constructor for Activator, and only ConnectionString is copied to the
			// new instance.
			var cloneable = connection as ICloneable;
			if (cloneable != null)
			{
				return (IDbConnection)cloneable.Clone();
			}
			var clone = (IDbConnection)Activator.CreateInstance(connection.GetType());
			clone.ConnectionString = connection.ConnectionString;
			return clone;
		}

		/// <summary>A copy of the command with its parameters, on a connection of its own (except for in-memory databases).</summary>
		internal IDbCommand CloneCommand(IDbCommand command)
		{
			IDbCommand clone;
			// The manual copy takes the text, command type, timeout and each parameter's name,
			// DbType, Direction and Value; no other parameter properties are copied.
			var cloneable = command as ICloneable;
			if (cloneable != null)
			{
				clone = (IDbCommand)cloneable.Clone();
			}
			else
			{
				clone = command.Connection.CreateCommand();
				clone.CommandText = command.CommandText;
				clone.CommandType = command.CommandType;
				clone.CommandTimeout = command.CommandTimeout;
				foreach (IDbDataParameter parameter in command.Parameters)
				{
					IDbDataParameter copy = clone.CreateParameter();
					copy.ParameterName = parameter.ParameterName;
					copy.DbType = parameter.DbType;
					copy.Direction = parameter.Direction;
					copy.Value = parameter.Value;
					clone.Parameters.Add(copy);
				}
			}
			// The connection is reassigned after cloning, so even an ICloneable clone ends up on a
			// new connection unless the database is in memory.
			clone.Connection = IsInMemoryDatabase(command.Connection) ? command.Connection : CloneConnection(command.Connection);
			return clone;
		}

		internal void OnExecuteDbCommand(ref IDbCommand command)
		{
			// The handler is read into a local once, so that the null check and the call use the
			// same delegate.
			EventHandler<ExecuteDbCommandEventArgs> handler = ExecuteDbCommand;
			if (handler != null)
			{
				var e = new ExecuteDbCommandEventArgs(command);
				handler(this, e);
				// Whatever the handler left in e.Command, null included, becomes the caller's
				// command.
				command = e.Command;
			}
		}

		internal void LogExecutedCommand(IDbCommand command)
		{
			// Checking WantOutput first means the parameters are only enumerated when debug output
			// for the data provider is wanted.
			if (Logger.WantOutput(LogLevels.Debug, LogCategory.DataProvider))
			{
				Logger.Debug(LogCategory.DataProvider, "Executing: {0}", command.CommandText);
				foreach (IDataParameter parameter in command.Parameters)
				{
					Logger.Debug(LogCategory.DataProvider, "  {0} = {1}", parameter.ParameterName, parameter.Value);
				}
			}
		}

		/// <summary>Returns true when a TranslateFilterSyntax handler translated the part (into result).</summary>
		internal bool OnTranslateFilterSyntax(LlExpressionPart part, int argumentCount, ref object name, object[] arguments, ref object result)
		{
			// With no handler attached the method returns false and leaves name and result
			// untouched.
			EventHandler<TranslateFilterSyntaxEventArgs> handler = TranslateFilterSyntax;
			if (handler == null)
			{
				return false;
			}
			var e = new TranslateFilterSyntaxEventArgs(part, argumentCount, name, arguments);
			handler(this, e);
			// A handler that changes Name or Result without setting Handled has no effect on the
			// caller.
			if (e.Handled)
			{
				name = e.Name;
				result = e.Result;
			}
			return e.Handled;
		}

		internal string GetSqlAggregateFunctionName(NativeAggregateFunction function)
		{
			switch (function)
			{
				case NativeAggregateFunction.Avg: return "AVG";
				case NativeAggregateFunction.Count: return "COUNT";
				case NativeAggregateFunction.Max: return "MAX";
				case NativeAggregateFunction.Min: return "MIN";
				case NativeAggregateFunction.Sum: return "SUM";
				// Functions with no SQL counterpart give null, which callers must handle.
				default: return null;
			}
		}

		/// <summary>
		/// The child table of a parent row (targetParent false) or the query for a child row's parent row: a copy of
		/// the table whose query gets the relation condition (built once per relation and query), bound to the row's
		/// key values.
		/// </summary>
		internal DbCommandWrapper GetRelatedTable(ITableRelation relation, DataReaderTableRow row, bool targetParent)
		{
			// GetMasterTable throws LL_BadDatabaseStructure_Exception for an unknown table name;
			// the clone keeps the master unchanged.
			DbCommandWrapper table = GetMasterTable(targetParent ? relation.ParentTableName : relation.ChildTableName).Clone();
			// The key combines relation, direction and the table's current SQL, e.g.
			// "CustOrders|parent|SELECT …", so the same relation over different SQL gets its own
			// cache entry.
			string key = relation.RelationName + (targetParent ? "|parent|" : "|child|") + (table.SqlTokens == null ? table.Command.CommandText : table.SqlTokens.ToSql(table._dbCommandType));
			CachedRelationQuery query;
			// BuildSql runs inside the lock, so concurrent first requests for one key build the
			// query only once.
			lock (_relationQueryCache)
			{
				if (!_relationQueryCache.TryGetValue(key, out query))
				{
					query = table.BuildSql(relation, targetParent);
					// The cached tokens are cloned on the way in, and each table gets a further
					// clone, so later changes to a table's tokens never reach the cache.
					query.TokenizedSql = query.TokenizedSql.Clone();
					_relationQueryCache[key] = query;
				}
			}
			// If parsing failed, the clone keeps its own tokens, but the command text is always
			// replaced with the cached query.
			if (query.TokenizedSql.SuccessfullyParsed)
			{
				table.SqlTokens = query.TokenizedSql.Clone();
			}
			table.Command.CommandText = query.CommandText;

			// A parent lookup reads the key from the child's columns and a child lookup from the
			// parent's. With parent Customers.ID and child Orders.CustomerID, an Orders row
			// looking for its parent reads "CustomerID".
			string[] keyColumns = (targetParent ? relation.ChildColumnName : relation.ParentColumnName).Split('\t');
			for (int i = 0; i < keyColumns.Length; i++)
			{
				ITableColumn column = row.Columns.FirstOrDefault(c => string.Equals(c.ColumnName, keyColumns[i], CaseSensitive ? StringComparison.Ordinal : StringComparison.OrdinalIgnoreCase));
				if (column == null)
				{
					// A key column missing from the row is a structural error, not an empty
					// result.
					throw new LL_BadDatabaseStructure_Exception(string.Format("The field '{0}' of relation '{1}' is not part of table '{2}'.", keyColumns[i], relation.RelationName, row.TableName));
				}
				IDbDataParameter parameter = table.Command.CreateParameter();
				// Parameters are named LLKeyVal0, LLKeyVal1, … in the order of the key columns.
				parameter.ParameterName = string.Format("LLKeyVal{0}", i);
				// A null value becomes DBNull.Value, so value.GetType() below always has an object
				// to work on.
				object value = column.Content ?? DBNull.Value;
				if (table.Command is OdbcCommand || table.Command is OleDbCommand)
				{
					// For ODBC and OLE DB commands the DbType is set explicitly from the value's
					// CLR type.
					parameter.DbType = DbCommandSetDataProviderHelper.DbTypeFromType(value.GetType());
				}
				parameter.Value = value;
				if (table.Command is SqlCommand)
				{
					DbCommandSetDataProviderHelper.HandleSqlServerUdtParameters(parameter, value);
				}
				table.Command.Parameters.Add(parameter);
			}
			return table;
		}

		private DbCommandWrapper GetMasterTable(string tableName)
		{
			// The lookup is by exact, case-sensitive table name and takes the first match.
			DbCommandWrapper table = _tables.FirstOrDefault(t => t.TableName == tableName);
			if (table == null)
			{
				throw new LL_BadDatabaseStructure_Exception("The table '" + tableName + "' could not be found. Please check the data source.");
			}
			// Provider settings are copied onto the master on every fetch, so clones made
			// afterwards inherit the current values.
			table.MinimalSelect = MinimalSelect;
			table.SupportGetParentRow = SupportGetParentRow;
			table.SupportsCount = SupportGetCount;
			table.SupportsSorting = SupportSorting;
			return table;
		}

		#endregion

		#region IDataProvider

		public bool SupportsAnyBaseTable
		{
			// Only the registered commands are tables; no other base table is offered.
			get { return false; }
		}

		public ReadOnlyCollection<ITable> Tables
		{
			// Each call builds a new list, so the caller gets a snapshot of the tables at that
			// moment.
			get { return _tables.Cast<ITable>().ToList().AsReadOnly(); }
		}

		public ReadOnlyCollection<ITableRelation> Relations
		{
			get { return _relations.AsReadOnly(); }
		}

		/// <summary>Each call returns a copy of the table, so that sorting and filters of one print stay in it.</summary>
		public ITable GetTable(string tableName)
		{
			// An unknown name returns null here, rather than the exception GetMasterTable would
			// throw.
			return _tables.Any(t => t.TableName == tableName) ? GetMasterTable(tableName).Clone() : null;
		}

		public ITableRelation GetRelation(string relationName)
		{
			return _relations.FirstOrDefault(r => r.RelationName == relationName);
		}

		#endregion

		public void SetUsedIdentifiers(ReadOnlyCollection<string> identifiers)
		{
			var helper = new UsedIdentifierHelper(identifiers);
			foreach (DbCommandWrapper table in _tables)
			{
				ReadOnlyCollection<string> tableIdentifiers = helper.GetIdentifiersForTable(this, table.TableName, false);
				// Only tables with at least one used identifier are updated; the others keep their
				// earlier column selection.
				if (tableIdentifiers.Count > 0)
				{
					table.MinimalSelect = MinimalSelect;
					table.SetUsedIdentifiers(tableIdentifiers);
				}
			}
		}

		public void SetLogger(ILlLogger logger, bool overrideExisting)
		{
			// The first logger set stays in place unless overrideExisting is true.
			if (_logger == null || overrideExisting)
			{
				_logger = logger;
			}
		}

		public void Dispose()
		{
			DbCommandWrapper[] tempTables;
			// The temp tables are copied under the lock and disposed outside it, so a table's
			// Dispose can change _tempTables without breaking the loop. Master tables in _tables
			// are not disposed here.
			lock (_tempTables)
				tempTables = _tempTables.ToArray();
			foreach (DbCommandWrapper table in tempTables)
			{
				table.Dispose();
			}
		}
	}

	/// <summary>
	/// The tables (and views) of a database connection, each read as "SELECT * FROM table" through a
	/// DbCommandSetDataProvider (Provider). Init enumerates them on first use.
	/// </summary>
	[Serializable]
	public abstract class DbConnectionDataProvider : IDataProvider, ICanHandleUsedIdentifiers, ISupportsLogger, ISerializable, IDisposable
	{
		protected DbConnectionDataProvider()
		{
			// The inner provider's TranslateFilterSyntax event is re-raised by this class with
			// this object as the sender.
			Provider = new DbCommandSetDataProvider();
			Provider.TranslateFilterSyntax += OnTranslateFilterSyntax;
			PassedTables = new Dictionary<string, bool>();
			// These defaults hold until a constructor or subclass overrides them; the two-argument
			// constructor replaces the delimiter format.
			IdentifierDelimiterFormat = "[{0}]";
			SupportedElementTypes = DbConnectionElementTypes.Table | DbConnectionElementTypes.View;
			SupportsAdvancedFiltering = true;
		}

		protected DbConnectionDataProvider(IDbConnection connection, string identifierDelimiterFormat)
			: this()
		{
			Connection = connection;
			IdentifierDelimiterFormat = identifierDelimiterFormat;
		}

		protected DbConnectionDataProvider(SerializationInfo info, StreamingContext context)
			: this()
		{
			// A stored version of 1 or more restores the three settings; otherwise the defaults
			// from this() remain. Connection is not part of the serialized data.
			if (info.GetInt32("DbConnectionDataProvider.Version") >= 1)
			{
				IdentifierDelimiterFormat = info.GetString("IdentifierDelimiterFormat");
				MinimalSelect = info.GetBoolean("MinimalSelect");
				SupportSorting = info.GetBoolean("SupportSorting");
			}
		}

		[System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityAction.Demand, SerializationFormatter = true)]
		public virtual void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			// The version is written first, so a reader can tell which values follow.
			info.AddValue("DbConnectionDataProvider.Version", 1);
			info.AddValue("IdentifierDelimiterFormat", IdentifierDelimiterFormat);
			info.AddValue("MinimalSelect", MinimalSelect);
			info.AddValue("SupportSorting", SupportSorting);
		}

		internal DbCommandSetDataProvider Provider { get; private set; }

		public IDbConnection Connection { get; protected set; }

		/// <summary>Format that quotes table and column names, e.g. "[{0}]".</summary>
		public string IdentifierDelimiterFormat { get; protected set; }

		/// <summary>Which elements of the database Init takes as tables; None takes tables and views.</summary>
		public DbConnectionElementTypes SupportedElementTypes { get; set; }

		public virtual bool SupportsAdvancedFiltering { get; set; }

		public bool MinimalSelect
		{
			// These settings live only on Provider, so getting and setting them here reads and
			// changes the inner provider.
			get { return Provider.MinimalSelect; }
			set { Provider.MinimalSelect = value; }
		}

		public bool SupportSorting
		{
			get { return Provider.SupportSorting; }
			set { Provider.SupportSorting = value; }
		}

		public bool ColumnCaching
		{
			get { return Provider.ColumnCaching; }
			set { Provider.ColumnCaching = value; }
		}

		public event EventHandler<TranslateFilterSyntaxEventArgs> TranslateFilterSyntax;

		protected virtual void OnTranslateFilterSyntax(object sender, TranslateFilterSyntaxEventArgs e)
		{
			// The same args object is passed on, so Handled, Name and Result set by this handler
			// reach the inner provider.
			EventHandler<TranslateFilterSyntaxEventArgs> handler = TranslateFilterSyntax;
			if (handler != null)
			{
				handler(this, e);
			}
		}

		protected bool Initialized { get; set; }

		/// <summary>Tables left out (e.g. for having no data); they and their relations are not added.</summary>
		protected Dictionary<string, bool> PassedTables { get; private set; }

		protected ILlLogger Logger
		{
			get { return Provider.Logger; }
		}

		protected bool SuppressAddTableOrRelation(string tableName, string relationName)
		{
			// Only the keys are checked; the bool stored with a name has no effect here.
			return (tableName != null && PassedTables.ContainsKey(tableName)) || (relationName != null && PassedTables.ContainsKey(relationName));
		}

		protected void AddCommand(IDbCommand command, string tableName, string identifierDelimiterFormat)
		{
			Provider.AddCommand(command, tableName, identifierDelimiterFormat);
		}

		protected void AddCommand(IDbCommand command, string tableName, string identifierDelimiterFormat, string parameterFormat)
		{
			Provider.AddCommand(command, tableName, identifierDelimiterFormat, parameterFormat);
		}

		public void AddRelation(string relationName, string parentTableName, string childTableName, string parentColumnName, string childColumnName)
		{
			Provider.AddRelation(relationName, parentTableName, childTableName, parentColumnName, childColumnName);
		}

		/// <summary>Adds a command for each table and view of the connection's schema that SupportedElementTypes asks for.</summary>
		protected virtual void Init()
		{
			// Tables are enumerated at most once per instance.
			if (Initialized)
				return;

			DbCommandSetDataProviderHelper.SafeOpen(Connection);
			try
			{
				// The connection must derive from DbConnection, and "Tables" is the standard
				// ADO.NET schema collection of tables and views.
				DataTable tables = ((DbConnection)Connection).GetSchema("Tables");
				DataProviderHelper.LogDataTableStructure(Logger, tables);
				// None is treated as Table | View.
				DbConnectionElementTypes elementTypes = SupportedElementTypes == DbConnectionElementTypes.None ? DbConnectionElementTypes.Table | DbConnectionElementTypes.View : SupportedElementTypes;
				foreach (DataRow row in tables.Rows)
				{
					string tableName = row["TABLE_NAME"].ToString();
					// Without a TABLE_TYPE column every row counts as a table. Upper-casing lets
					// "view" match, and e.g. "SYSTEM TABLE" is skipped while "BASE TABLE" is kept
					// as a table.
					string tableType = tables.Columns.Contains("TABLE_TYPE") ? row["TABLE_TYPE"].ToString().ToUpperInvariant() : "TABLE";
					if (tableType.Contains("SYSTEM") || SuppressAddTableOrRelation(tableName, null)
						|| 0 == (elementTypes & (tableType.Contains("VIEW") ? DbConnectionElementTypes.View : DbConnectionElementTypes.Table)))
						continue;

					// The schema is null when the column is missing or the value is not a string,
					// such as DBNull.
					string schema = tables.Columns.Contains("TABLE_SCHEMA") ? row["TABLE_SCHEMA"] as string : null;
					IDbCommand command = Connection.CreateCommand();
					command.CommandText = "SELECT * FROM " + DbCommandSetDataProviderHelper.GetTableDotColumn(IdentifierDelimiterFormat, schema, tableName, null, null, true);
					AddCommand(command, tableName, IdentifierDelimiterFormat);
				}
			}
			finally
			{
				// The connection is closed and Initialized is set even when enumeration throws, so
				// a failed Init is not retried and any tables added before the failure remain.
				Connection.Close();
				Initialized = true;
			}
		}

		public bool SupportsAnyBaseTable
		{
			get { return false; }
		}

		public ReadOnlyCollection<ITable> Tables
		{
			// Each member that reads tables or relations runs Init first; Init returns at once
			// after the first call.
			get { Init(); return Provider.Tables; }
		}

		public ReadOnlyCollection<ITableRelation> Relations
		{
			get { Init(); return Provider.Relations; }
		}

		public ITable GetTable(string tableName)
		{
			Init();
			return Provider.GetTable(tableName);
		}

		public ITableRelation GetRelation(string relationName)
		{
			Init();
			return Provider.GetRelation(relationName);
		}

		public void SetUsedIdentifiers(ReadOnlyCollection<string> identifiers)
		{
			Init();
			Provider.SetUsedIdentifiers(identifiers);
		}

		public void SetLogger(ILlLogger logger, bool overrideExisting)
		{
			// Setting the logger does not trigger Init.
			Provider.SetLogger(logger, overrideExisting);
		}

		public void Dispose()
		{
			// Only the inner provider's temp tables are disposed; Connection is left to its owner.
			Provider.Dispose();
		}
	}

	public sealed class SqlConnectionDataProvider : DbConnectionDataProvider
	{
		/// <summary>
		/// SQL Server names are quoted with square brackets.
		/// </summary>
		public SqlConnectionDataProvider(SqlConnection connection) : base(connection, "[{0}]") { }
	}

	public sealed class OleDbConnectionDataProvider : DbConnectionDataProvider
	{
		/// <summary>
		/// The single-argument constructors default to "[{0}]"; the second overload lets the caller
		/// choose another delimiter format.
		/// </summary>
		public OleDbConnectionDataProvider(OleDbConnection connection) : this(connection, "[{0}]") { }
		public OleDbConnectionDataProvider(OleDbConnection connection, string identifierDelimiterFormat) : base(connection, identifierDelimiterFormat) { }
	}

	public sealed class OdbcConnectionDataProvider : DbConnectionDataProvider
	{
		public OdbcConnectionDataProvider(OdbcConnection connection) : this(connection, "[{0}]") { }
		public OdbcConnectionDataProvider(OdbcConnection connection, string identifierDelimiterFormat) : base(connection, identifierDelimiterFormat) { }
	}

	/// <summary>Oracle connections come from the framework's registered Oracle client factory, by connection string.</summary>
	public sealed class OracleConnectionDataProvider : DbConnectionDataProvider
	{
		/// <summary>
		/// The connection comes from the factory registered under "System.Data.OracleClient", and
		/// GetFactory throws if that factory is not registered. Names are quoted with double
		/// quotes, and the connection string is applied after the base constructor runs.
		/// </summary>
		public OracleConnectionDataProvider(string connectionString)
			: base(DbProviderFactories.GetFactory("System.Data.OracleClient").CreateConnection(), "\"{0}\"")
		{
			Connection.ConnectionString = connectionString;
		}
	}

	/// <summary>Base of the providers over a SQLite database (InMemoryDataProvider).</summary>
	public abstract class SQLiteConnectionDataProvider : DbConnectionDataProvider
	{
		/// <summary>
		/// Runs the parameterless base constructor, so Connection stays unset here; only the
		/// double-quote delimiter format is set.
		/// </summary>
		protected SQLiteConnectionDataProvider()
		{
			IdentifierDelimiterFormat = "\"{0}\"";
		}
	}
}
