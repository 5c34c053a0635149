/*
 * Wraps one database command as a report table and keeps its SQL as tokens that are rewritten in
 * place. Callers narrow the select list and add parent joins with SetUsedIdentifiers, and add
 * relation, drilldown and advanced filters, sorting and distinct or limit options; most of these
 * regenerate Command.CommandText through ToSql on the tokens. Rows, Count and SchemaRow then
 * execute that SQL, with Count and SchemaRow working on cloned commands. TranslateFilterSyntax
 * turns report expression parts into SQL fragments, and ApplyAdvancedFilter wraps the current
 * query in an outer SELECT over a derived table that applies them. Column aliases, the schema row
 * cache, parameter formats and temporary tables live in the owning DbCommandSetDataProvider and
 * are shared with other wrappers, so the order of calls matters.
 */
#region Using directives

using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Data;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Text.RegularExpressions;
using evrilix.ListLabel23.DataProviders.SqlTokenizer;

#endregion

namespace evrilix.ListLabel23.DataProviders
{
	/// <summary>
	/// One instance wraps the command registered for one logical table name. Clones are registered
	/// with the command set as temporary tables, and Dispose removes them again.
	/// </summary>
	[TableSetUsedIdentifierDelayedMode]
	[SchemaRowUsageMode(SchemaRowUsageMode.Print)]
	[System.Diagnostics.DebuggerDisplay("TableName: {TableName}; PhysicalTableName: {_physicalTableName}; TableSchema: {_tableSchema}; Count: {Count}, MasterInstance: {IsMasterInstance}")]
	internal class DbCommandWrapper : ITable, IAdvancedFiltering, IDisposable, ISupportNativeAggregateFunctions, ICanHandleUsedIdentifiers, ISupportTableOptions
	{
		#region Fields

		/// <summary>
		/// Identifiers recorded by SetUsedIdentifiers, without duplicates, when MinimalSelect is on
		/// and the command is not a stored procedure. Identifiers containing '@' are kept only when
		/// UseJoinsForParentRow is set. ApplyAdvancedFilter builds the outer SELECT list from them.
		/// </summary>
		private readonly List<string> _identifiersThisTable = new List<string>();
		/// <summary>
		/// Delimited column names that TranslateFilterSyntax produced for Field parts.
		/// ApplyAdvancedFilter adds any that are missing from the inner SELECT, so the outer WHERE
		/// can reference them on the derived table.
		/// </summary>
		private readonly List<string> _advancedFilterColumns = new List<string>();
		/// <summary>
		/// The setters of the three support flags below force false for stored procedures, whatever
		/// value is assigned.
		/// </summary>
		private bool _supportGetParentRow;
		private bool _supportSorting = true;
		private bool _supportGetCount = true;
		private bool _disposed;
		/// <summary>
		/// Cached by the ConcatOperator property on first use.
		/// </summary>
		private string _concatOperator;
		/// <summary>
		/// Taken from LocalizedTableNames in the constructor (Value is the physical name, Key is
		/// the schema). Both stay null for stored procedures.
		/// </summary>
		private string _physicalTableName;
		private string _tableSchema;

		/// <summary>
		/// Advanced filter parameters are numbered from 1, for example "LLAdvancedFilterKeyVal1".
		/// TranslateFilterSyntax, ApplyAdvancedFilter and ExecuteNativeAggregateFunction all use
		/// this format, so placeholders and bound parameters share the same names.
		/// </summary>
		private const string _advancedFilterParamFormat = "LLAdvancedFilterKeyVal{0}";

		/// <summary>
		/// Built lazily by SortDescriptions from SchemaRow and then reused.
		/// </summary>
		private List<string> _sortOrders;
		private DbCommandSetDataProvider _commandSet;
		/// <summary>
		/// The tokenized query that the sort, filter, join and option overrides are written into.
		/// ToSql renders it back into command text. Rows and Clone allow it to be null.
		/// </summary>
		private ITokenizedSqlQuery _sqlTokens;
		internal DbCommandType _dbCommandType;
		/// <summary>
		/// Schema cache key of the form "TableName|ident1,ident2". It stays null until
		/// SetUsedIdentifiers gets a non-empty list; SchemaRow then falls back to the "TableName|*"
		/// key.
		/// </summary>
		private string _joinedUsedIdentifiers;

		#endregion

		#region Properties

		/// <summary>
		/// The live command. Its CommandText is overwritten whenever the tokens change, and Dispose
		/// disposes it.
		/// </summary>
		internal IDbCommand Command { get; private set; }

		/// <summary>
		/// Composite format with one {0} placeholder, used to quote identifiers. For example
		/// "[{0}]" turns Name into [Name].
		/// </summary>
		internal string IdentifierDelimiterFormat { get; private set; }

		/// <summary>
		/// Maps alias names (keys) to column names (values). TryReplaceUserDefinedAliases and
		/// ApplySort swap keys for values.
		/// </summary>
		internal Dictionary<string, string> UserDefinedAliases { get; private set; }

		/// <summary>
		/// Logical table name. It is the key into LocalizedTableNames, CommandMap, field value
		/// converters and the schema cache.
		/// </summary>
		public string TableName { get; private set; }

		public bool SupportsAdvancedSorting { get; private set; }

		public bool SupportsFiltering { get; private set; }

		/// <summary>
		/// When true, SetUsedIdentifiers rewrites the SELECT list, ApplySort qualifies sort fields
		/// with the table name, TranslateFilterSyntax translates, and the SupportsCount setter may
		/// keep a true value.
		/// </summary>
		public bool MinimalSelect { get; set; }

		internal bool IsMasterInstance { get; set; }

		#endregion

		#region Constructors

		/// <summary>
		/// For commands that are not stored procedures, the localized table entry for tableName is
		/// read here, so the table must already be known to the command set. Filtering and advanced
		/// sorting are enabled only for commands that are not stored procedures.
		/// </summary>
		internal DbCommandWrapper(DbCommandSetDataProvider commandSet, IDbCommand command, ITokenizedSqlQuery tokenizedQuery, string tableName, string identifierDelimiterFormat, DbCommandType dbCommandType, Dictionary<string, string> userDefinedAliases)
		{
			Command = command;
			TableName = tableName;

			if (command.CommandType != CommandType.StoredProcedure)
			{
				_physicalTableName = commandSet.LocalizedTableNames[tableName].Value;
				_tableSchema = commandSet.LocalizedTableNames[tableName].Key;
			}

			_sqlTokens = tokenizedQuery;
			_commandSet = commandSet;
			IdentifierDelimiterFormat = identifierDelimiterFormat;
			_dbCommandType = dbCommandType;

			UserDefinedAliases = userDefinedAliases;

			SupportsAdvancedSorting = SupportsFiltering = Command.CommandType != CommandType.StoredProcedure;
		}

		// public for cloning
		public DbCommandWrapper Clone()
		{
			// The tokens are cloned so overrides set on the copy do not change this instance. The
			// command is cloned from the command set's CommandMap entry rather than from this
			// wrapper's current Command, so the copy's SQL comes from its cloned tokens. The copy
			// is registered through AddTempTable before it is returned.
			ITokenizedSqlQuery tokens = _sqlTokens == null ? null : _sqlTokens.Clone();
			var result = new DbCommandWrapper(_commandSet, _commandSet.CloneCommand(_commandSet.CommandMap[TableName]), tokens, TableName, this.IdentifierDelimiterFormat, _dbCommandType, this.UserDefinedAliases);
			result.SupportGetParentRow = this.SupportGetParentRow;
			result.SupportsCount = this.SupportsCount;
			result.SupportsSorting = this.SupportsSorting;
			result.MinimalSelect = this.MinimalSelect;
			_commandSet.AddTempTable(result);
			return result;
		}

		/// <summary>
		/// Logging goes through the command set's logger.
		/// </summary>
		private ILlLogger Logger
		{
			get { return _commandSet.Logger; }
		}

		/// <summary>
		/// Replaces in place each entry that is a key in the alias dictionary of tableName, using
		/// this wrapper's own aliases when tableName is this table. For example {"A","B"} with
		/// aliases {"A":"ColA"} becomes {"ColA","B"}. Entries without an alias stay as they are.
		/// </summary>
		private void TryReplaceUserDefinedAliases(string[] aliasArray, string tableName)
		{
			Dictionary<string, string> aliasDictionary = UserDefinedAliases;
			if (tableName != TableName)
			{
#pragma warning disable 618
				aliasDictionary = _commandSet.GetUserDefinedAliases(tableName);
#pragma warning restore 618
			}

			for (int i = 0; i < aliasArray.Length; ++i)
			{
				if (aliasDictionary.TryGetValue(aliasArray[i], out var value))
				{
					aliasArray[i] = value;
				}
			}
		}

		/// <summary>
		/// Returns the mapped column for alias from the alias dictionary of tableName. If no
		/// dictionary exists or the alias is not a key, the input is returned unchanged.
		/// </summary>
		private string TryReplaceUserDefinedAliases(string alias, string tableName)
		{
			Dictionary<string, string> aliasDictionary = UserDefinedAliases;
			if (tableName != TableName)
			{
#pragma warning disable 618
				aliasDictionary = _commandSet.GetUserDefinedAliases(tableName);
#pragma warning restore 618
			}

			if (aliasDictionary != null && (aliasDictionary.TryGetValue(alias, out var value)))
			{
				return value;
			}

			return alias;
		}

		/// <summary>
		/// Combines the command with the given relation.
		/// </summary>
		internal CachedRelationQuery BuildSql(ITableRelation relation, bool targetParent)
		{
			// Key values are bound as named parameters built from the connection type's parameter
			// format, so connections without an entry in ParameterFormatMap are rejected before
			// any SQL is built.
			if (!_commandSet.ParameterFormatMap.ContainsKey(Command.Connection.GetType()))
			{
				throw new LL_BadDatabaseStructure_Exception("Only DbConnection descendants can be used as subitem in a report container.");
			}

			Logger.Debug(LogCategory.DataProvider, "BuildSql({0},{1},{2},{3})", Command.CommandText, relation.RelationName, targetParent, this.IdentifierDelimiterFormat);

			if (Command.CommandType != CommandType.StoredProcedure)
			{
				string paramPrefix = _commandSet.ParameterFormatMap[Command.Connection.GetType()];
				string relationAppendixAndOpt = string.Empty;

				// Multi-column relations separate their column names with tabs. targetParent
				// selects the parent side's columns and aliases, otherwise the child side's.
				string[] colArray = targetParent ? relation.ParentColumnName.Split('\t') : relation.ChildColumnName.Split('\t');
				TryReplaceUserDefinedAliases(colArray, targetParent ? relation.ParentTableName : relation.ChildTableName);

				int keyColumnIndex = 0;
				foreach (string col in colArray)
				{
					if (keyColumnIndex > 0)
						relationAppendixAndOpt += " AND ";

					// paramPrefix is a format string. With "@{0}", two key columns give
					// "@LLKeyVal0" and "@LLKeyVal1", in column order, so the caller must bind key
					// values in that same order.
					string paramname = string.Format(paramPrefix, string.Format("LLKeyVal{0}", keyColumnIndex));

					ISchemaProvider schema = relation as ISchemaProvider;
					// When the query was parsed and the command set uses minimal select, each key
					// column is qualified with the schema and physical table of the relation side.
					// Otherwise only the delimited column name is used.
					if (_sqlTokens.SuccessfullyParsed && _commandSet.MinimalSelect)
					{
						if (targetParent)
						{
							relationAppendixAndOpt += DbCommandSetDataProviderHelper.GetTableDotColumn(IdentifierDelimiterFormat, schema.ParentTableSchema, schema.PhysicalParentTableName, col, null, _commandSet.CaseSensitive);
						}
						else
						{
							relationAppendixAndOpt += DbCommandSetDataProviderHelper.GetTableDotColumn(IdentifierDelimiterFormat, schema.ChildTableSchema, schema.PhysicalChildTableName, col, null, _commandSet.CaseSensitive);
						}
					}
					else
					{
						relationAppendixAndOpt += string.Format(IdentifierDelimiterFormat, col);
					}
					// Two columns give something like "colA=@LLKeyVal0 AND colB=@LLKeyVal1".
					relationAppendixAndOpt += string.Format("={0}", paramname);

					keyColumnIndex++;
				}

				string sql;
				// A parsed query gets the condition as AndWhere on this wrapper's own tokens, so
				// later ToSql calls from Rows or Count include it as well. Command.CommandText is
				// not changed here; the SQL is returned in the result.
				if (_sqlTokens.SuccessfullyParsed)
				{
					_sqlTokens.AndWhere = relationAppendixAndOpt;
					sql = _sqlTokens.ToSql(_dbCommandType);
				}
				else
				{
					// For a query that could not be parsed, the regex tokenizer's QueryUntilWhere
					// and Where pieces are used to splice the condition into the text.
					var rexTok = _sqlTokens as RegexTokenizedSqlQuery;
					// A new WHERE is inserted when the query has none, or when the command text
					// matches a select containing a parenthesized part with a WHERE. The SQL
					// becomes the text before the WHERE, then " WHERE " plus the condition, then
					// the rest of the original SQL after that prefix.
					if (string.IsNullOrEmpty(_sqlTokens.Where) || Regex.IsMatch(Command.CommandText, @"select.*?\(.*?where.*?\)", RegexOptions.IgnoreCase)
					    /* for ACE 12.0 in combination with ODBC, we cannot append the relation in the middle of the ORDER BY, because WHERE is after ORDER BY */)
					{
						/* unfortunately, we have to modify the query anyway; this will fail in some special cases, where already fields have been added to
						 * the inner select clause that are NOT included in the where condition:
						 * SELECT * FROM (SELECT f1, f2, f3 FROM tab1 WHERE f1=1) has been changed to
						 * SELECT * FROM (SELECT f1, f2, f3 FROM tab1 WHERE tab1.f2 = @param)
						 * which will fail, because the field "tab1.f2" is not known in the context of the outer select.
						 */
						sql = rexTok.QueryUntilWhere;
						sql = sql + " WHERE " + relationAppendixAndOpt;
						if (rexTok.QueryUntilWhere.Length < _sqlTokens.OriginalSql.Length)
						{
							sql += _sqlTokens.OriginalSql.Substring(rexTok.QueryUntilWhere.Length);
						}
					}
					else
					{
						// Otherwise every occurrence of the existing WHERE text in the command is
						// followed by " AND (condition) ".
						sql = Command.CommandText.Replace(_sqlTokens.Where, _sqlTokens.Where + " AND (" + relationAppendixAndOpt + ") ");
					}
				}

				Logger.Debug(LogCategory.DataProvider, " ->{0}", sql);

				// The tokens object returned is this wrapper's own instance, not a copy.
				return new CachedRelationQuery() { TokenizedSql = this._sqlTokens, CommandText = sql };
			}
			else
			{
				Logger.Error(LogCategory.DataProvider, "relation used for stored procedure");
				throw new LL_BadDatabaseStructure_Exception("Stored procedures cannot be used with relations. Use a view instead where possible.");
			}
		}

		/// <summary>
		/// The schema cache key is set before any early return, so SchemaRow caches per identifier
		/// set even when MinimalSelect is off or the command is a stored procedure.
		/// </summary>
		public void SetUsedIdentifiers(ReadOnlyCollection<string> identifiers)
		{
			if (identifiers.Count > 0)
			{
				_joinedUsedIdentifiers = TableName + "|" + string.Join(",", identifiers.ToArrayVersionIndependent());
			}

			if (!MinimalSelect)
			{
				return;
			}

			if (Command.CommandType == CommandType.StoredProcedure)
			{
				return;
			}

			if (identifiers.Count == 0)
			{
				return;
			}

			foreach (var ident in identifiers)
			{
				// An identifier containing '@' refers to a field reached through a parent
				// relation. It is recorded only when parent fields are fetched by joins, because
				// otherwise this query cannot supply it.
				if (!ident.Contains("@") || _commandSet.UseJoinsForParentRow)
				{
					if (!_identifiersThisTable.Contains(ident))
					{
						_identifiersThisTable.Add(ident);
					}
				}
			}

			// Identifiers have already been recorded for ApplyAdvancedFilter at this point; only
			// the rewrite of the SELECT list is skipped.
			if (_sqlTokens.Distinct /* A DISTINCT select would try to SELECT DISTINCT * */)
			{
				return;
			}

			string select = string.Empty;
			string join = string.Empty;
			// a counts the joins created. It numbers the join aliases VL_TA1, VL_TA2 and so on,
			// and gives the number of '(' placed before FROM for Access syntax.
			int a = 0;
			string joinTableAlias = null;
			// Maps a relation prefix (the identifier up to its last ':') to the join alias already
			// created for it, so several fields from the same parent share one join.
			var joinTableDict = new Dictionary<string, string>();

			for (int i = 0; i < identifiers.Count; i++)
			{
				string ident = identifiers[i];
				// A plain column is qualified with schema and physical table after alias
				// replacement, and is selected AS the report identifier. If the identifier already
				// matches the delimited identifier pattern it is used as is, otherwise it is
				// delimited first. The result column therefore keeps the identifier's name even
				// when an alias changed the physical column.
				if (!ident.Contains("@"))/* no parent row -> sql select normally */
				{
					if (!string.IsNullOrEmpty(select)) select += ",";
					select += DbCommandSetDataProviderHelper.GetTableDotColumn(IdentifierDelimiterFormat, _tableSchema, _physicalTableName, TryReplaceUserDefinedAliases(ident, TableName), null, _commandSet.CaseSensitive);

					if (Regex.IsMatch(ident, DbCommandSetDataProvider.GetIdentifierPattern(IdentifierDelimiterFormat)))
					{
						select += " AS " + ident;
					}
					else
					{
						select += " AS " + string.Format(IdentifierDelimiterFormat, ident);
					}
				}
				else if (_commandSet.UseJoinsForParentRow)
				{
					var identSplitted = (_physicalTableName + "." + ident).Split(':');
					string physColumn = identSplitted[identSplitted.Length - 1];
					string fullPhysColumn, aliasedTable, tableSchema;
					string lastSchema = _tableSchema;
					string lastPhysTable = _physicalTableName;
					string onRelation;

					var aliasDictionaryLocal = new Dictionary<string, string>();

					for (int j = 0; j < identSplitted.Length - 1; ++j)
					{
						string relationIdent = ident.Substring(0, ident.LastIndexOf(':'));
						bool alreadyJoined = false;
						// An earlier identifier with the same relation prefix means the join
						// already exists, and its alias from joinTableDict is reused instead of
						// adding a second LEFT JOIN.
						for (int k = 0; k < i; ++k)
						{
							int lastAtInOtherIdent = identifiers[k].LastIndexOf(':');
							if (lastAtInOtherIdent != -1 && identifiers[k].Substring(0, lastAtInOtherIdent) == relationIdent)
							{
								alreadyJoined = true;
								if (!joinTableDict.ContainsKey(relationIdent))
								{
									break;
								}
								joinTableAlias = joinTableDict[relationIdent];
								break;
							}
						}

						if (!alreadyJoined)
						{
							a++;
							joinTableAlias = "VL_TA" + a;

							var partsSplittedByParent = identSplitted[j].Split('@');
							string[] parentParts = partsSplittedByParent[0].Split('.');
							string leftRelationColumn, rightRelationColumn;

							// Two parts name this side as table.column. The schema is then either
							// this wrapper's schema (when PrefixTableNameWithSchema is set) or a
							// lookup in TableSchemas, which leaves it null if the table is not
							// listed. Three parts carry the schema explicitly.
							if (parentParts.Length == 2) // table.column
							{
								aliasedTable = parentParts[0];
								rightRelationColumn = parentParts[1];
								if (_commandSet.PrefixTableNameWithSchema)
								{
									tableSchema = _tableSchema;
								}
								else
								{
									_commandSet.TableSchemas.TryGetValue(aliasedTable, out tableSchema);
								}
							}
							else // tableschema.table.column
							{
								tableSchema = parentParts[0];
								aliasedTable = parentParts[1];
								rightRelationColumn = parentParts[2];
							}
							rightRelationColumn = TryReplaceUserDefinedAliases(rightRelationColumn, TableName);

							// The part after '@' names the parent. With two parts, the logical
							// table name is resolved through LocalizedTableNames, and a missing
							// table is reported by name as a ListLabelException. With three parts,
							// the schema and table are used as written.
							var split = partsSplittedByParent[1].Split('.');
							if (split.Length == 2) // table.column
							{
								try
								{
									physColumn = TryReplaceUserDefinedAliases(physColumn, split[0]);
									lastPhysTable = _commandSet.LocalizedTableNames[split[0]].Value;
									lastSchema = _commandSet.LocalizedTableNames[split[0]].Key;
									fullPhysColumn = split[1];
									leftRelationColumn = TryReplaceUserDefinedAliases(fullPhysColumn, split[0]);
								}
								catch (KeyNotFoundException ex)
								{
									throw new ListLabelException("The table '" + split[0] + "' could not be found. Please check the data source.", ex);
								}
							}
							else // tableschema.table.column
							{
								physColumn = TryReplaceUserDefinedAliases(physColumn, split[1]);
								lastSchema = split[0];
								lastPhysTable = split[1];
								fullPhysColumn = split[2];
								leftRelationColumn = TryReplaceUserDefinedAliases(fullPhysColumn, split[1]);
							}

							// leftDotAliasRightDot is the qualified parent table being joined.
							// rightDotAliasRightDot is the qualified table on this side of the
							// relation; both are built without a column.
							string leftDotAliasRightDot = DbCommandSetDataProviderHelper.GetTableDotColumn(IdentifierDelimiterFormat, lastSchema, lastPhysTable, null, null, _commandSet.CaseSensitive);
							string rightDotAliasRightDot = DbCommandSetDataProviderHelper.GetTableDotColumn(IdentifierDelimiterFormat, tableSchema, aliasedTable, null, null, _commandSet.CaseSensitive);
							joinTableDict[relationIdent] = joinTableAlias;
							string alreadyJoinedTable = null;

							// aliasDictionaryLocal is new for each identifier. If this side's
							// table was joined earlier for the same identifier, the ON clause
							// refers to that join alias instead of the table name.
							foreach (var pair in aliasDictionaryLocal)
							{
								if (pair.Value == rightDotAliasRightDot)
								{
									alreadyJoinedTable = pair.Key;
								}
							}
							aliasDictionaryLocal.Add(joinTableAlias, leftDotAliasRightDot);

							// In the example this produces roughly "LEFT JOIN Customers VL_TA1 ON
							// (Orders.CustomerID = VL_TA1.CustomerID) ", with the delimiters of
							// IdentifierDelimiterFormat.
							onRelation = "\nLEFT JOIN " + leftDotAliasRightDot + " " + string.Format(IdentifierDelimiterFormat, joinTableAlias) + " ON (";
							if (alreadyJoinedTable == null)
							{
								onRelation += DbCommandSetDataProviderHelper.GetTableDotColumn(IdentifierDelimiterFormat, tableSchema, aliasedTable, rightRelationColumn, null, _commandSet.CaseSensitive);
							}
							else
							{
								onRelation += DbCommandSetDataProviderHelper.GetTableDotColumn(IdentifierDelimiterFormat, null, alreadyJoinedTable, rightRelationColumn, null, _commandSet.CaseSensitive);
							}
							onRelation += " = ";
							onRelation += DbCommandSetDataProviderHelper.GetTableDotColumn(IdentifierDelimiterFormat, null, joinTableAlias, leftRelationColumn, null, _commandSet.CaseSensitive);
							onRelation += ") ";
							// For Access syntax each join gets a closing ')', which pairs with one
							// of the a opening parentheses placed before FROM further down.
							if (_commandSet.UseMsAccessSqlSyntax)
							{
								onRelation += ")";
							}

							/* this is a MDB hack for supporting *also underscores in field name
							 * exact correct condition: if the "from part" at the beginning contains a "LEFT JOIN" and if rightRelationColumn contains an underscore
							 * check is there to avoid the join if _commandSet is used by another report, which is not the drilldown parent
							 * this could be done better by using a list in _commandSet of task stack relations.
							 */
							if (rightRelationColumn.Contains("_"))
							{
								// Looks for a multi-column relation whose parent and child column
								// lists, joined with '_', equal the two relation columns. For
								// example parent "A\tB" matches "A_B". If one is found, the ON
								// clause is rebuilt with one equality per column pair, joined by
								// AND.
								ITableRelation newRelation = null;
								foreach (var relation in ((IDataProvider)_commandSet).Relations)
								{
									if ((relation.ParentColumnName.Contains("\t")) /* never drilldown on multi field relations! */
										&& ((relation.ParentColumnName.Replace("\t", "_")) == leftRelationColumn) && (relation.ChildColumnName.Replace("\t", "_") == rightRelationColumn))
									{
										newRelation = relation;
										break;
									}
								}

								if (newRelation != null)
								{
									string[] childCols = newRelation.ChildColumnName.Split('\t');
									string[] parentCols = newRelation.ParentColumnName.Split('\t');
									onRelation = "\nLEFT JOIN " + leftDotAliasRightDot + " " + joinTableAlias + " ON (";
									for (int kk = 0; kk < childCols.Length; kk++)
									{
										if (kk > 0)
											onRelation += " AND ";
										if (alreadyJoinedTable == null)
										{
											onRelation += DbCommandSetDataProviderHelper.GetTableDotColumn(IdentifierDelimiterFormat, tableSchema, aliasedTable, childCols[kk], null, _commandSet.CaseSensitive);
										}
										else
										{
											onRelation += DbCommandSetDataProviderHelper.GetTableDotColumn(IdentifierDelimiterFormat, null, alreadyJoinedTable, childCols[kk], null, _commandSet.CaseSensitive);
										}
										onRelation += " = ";
										onRelation += DbCommandSetDataProviderHelper.GetTableDotColumn(IdentifierDelimiterFormat, null, joinTableAlias, parentCols[kk], null, _commandSet.CaseSensitive);
									}
									onRelation += ") ";
								}
							}

							join += onRelation;
						}
					}

					if (!string.IsNullOrEmpty(select))
						select += ",";
					// Each joined parent field is selected under a generated alias: "VL__"
					// followed by 15 upper-case hex digits of a new GUID. If ColumnAliases already
					// maps some alias to this identifier, that alias is reused (the last match
					// wins); otherwise the new alias is registered. Rows later uses the mapping to
					// rename result columns back to the identifier.
					string alias = "VL__" + Guid.NewGuid().ToString("N").Substring(0, 15).ToUpperInvariant();
					if (_commandSet.ColumnAliases.ContainsValue(ident))
					{
						foreach (var pair in _commandSet.ColumnAliases)
						{
							if (pair.Value == ident)
							{
								alias = pair.Key;
							}
						}
					}
					else
					{
						_commandSet.ColumnAliases.Add(alias, ident);
					}
					select += DbCommandSetDataProviderHelper.GetTableDotColumn(IdentifierDelimiterFormat, null, joinTableAlias, physColumn, alias, _commandSet.CaseSensitive);

					// we cannot return the parent rows when using joins
					SupportGetParentRow = false;
				}
			}

			// The select list, joins and FROM are written as overrides, and the SQL is regenerated
			// below. For Access syntax, FROM is prefixed with a '(' for each join; two joins give
			// "((" before the original FROM.
			_sqlTokens.SelectOverride = select;
			_sqlTokens.JoinOverride = join;
			if (_commandSet.UseMsAccessSqlSyntax)
			{
				_sqlTokens.FromOverride = new string('(', a) + _sqlTokens.From;
			}
			else
			{
				_sqlTokens.FromOverride = _sqlTokens.From;
			}

			Command.CommandText = _sqlTokens.ToSql(_dbCommandType);
		}

		/// <summary>
		/// OnExecuteDbCommand receives the command by ref and may substitute it before it is logged
		/// and executed.
		/// </summary>
		private IDataReader GetDataReader(IDbCommand cmd)
		{
			_commandSet.OnExecuteDbCommand(ref cmd);
			_commandSet.LogExecutedCommand(cmd);

			bool isInMemoryDatabase = _commandSet.IsInMemoryDatabase(cmd.Connection);

			// A reader is only created for a closed connection or for an in-memory database. An
			// already open ordinary connection makes this method throw.
			if (cmd.Connection.State == ConnectionState.Closed || /* we have to clone the connection in the case of an in memory database */ isInMemoryDatabase)
			{
				DbCommandSetDataProviderHelper.SafeOpen(cmd.Connection);

				try
				{
					if (isInMemoryDatabase)
					{
						// For an in-memory database, a cloned command is executed on the opened
						// connection, and the reader is not told to close it.
						return _commandSet.CloneCommand(cmd).ExecuteReader();
					}
					else
					{
						// CloseConnection ties the connection's lifetime to the reader, so closing
						// the reader in Rows also closes the connection opened here.
						return cmd.ExecuteReader(CommandBehavior.CloseConnection);
					}
				}
				catch (Exception ex)
				{
					LoggingHelper.LogExceptionDetails(ex, Logger);

					throw;
				}
			}
			else
			{
				throw new ListLabelException("Can't create DataReader");
			}
		}

		#endregion

		#region Protected Properties

		internal bool SupportGetParentRow
		{
			get { return _supportGetParentRow; }
			set { _supportGetParentRow = Command.CommandType == CommandType.StoredProcedure ? false : value; }
		}

		#endregion

		#region Public Properties

		public bool SupportsCount
		{
			get { return _supportGetCount; }
			// The value is kept only if MinimalSelect is already true when it is assigned, so
			// setting MinimalSelect after SupportsCount leaves the count disabled.
			set { _supportGetCount = Command.CommandType == CommandType.StoredProcedure || !MinimalSelect ? false : value; }
		}

		public bool SupportsSorting
		{
			get { return _supportSorting; }
			set { _supportSorting = Command.CommandType == CommandType.StoredProcedure ? false : value; }
		}

		/// <summary>
		/// Comma-joined sort fields with ASC and DESC removed. ApplyAdvancedFilter adds these to
		/// the inner SELECT so the outer ORDER BY can use them.
		/// </summary>
		string _orderByFields = string.Empty;

		/// <summary>
		/// sortDescription lists entries separated by tabs, each like the middle part of a
		/// SortDescriptions entry, for example "[Name] ASC". Empty or null input leaves the query
		/// unchanged.
		/// </summary>
		public void ApplySort(string sortDescription)
		{
			if (string.IsNullOrEmpty(sortDescription))
			{
				return;
			}

			string[] sortFields = sortDescription.Split('\t');

			if (_sqlTokens.SuccessfullyParsed)
			{
				for (int i = 0; i < sortFields.Length; ++i)
				{
					string sortDir = string.Empty;
					string sortFieldName = sortFields[i];
					// The first " ASC" or " DESC" match (case-insensitive, including its leading
					// space) is taken as the direction, and every occurrence of that exact text is
					// removed from the field. With format "[{0}]" and aliases
					// {"Cust":"CustomerName"}, "[Cust] DESC" becomes "CustomerName DESC".
					Match match = Regex.Match(sortFieldName, " ASC| DESC", RegexOptions.IgnoreCase);
					if (match.Success)
					{
						sortDir = match.Value;
						sortFieldName = sortFieldName.Replace(sortDir, string.Empty).Trim();
					}
					// table alias replacement for report containers
					foreach (var pair in UserDefinedAliases)
					{
						if (string.Format(IdentifierDelimiterFormat, pair.Key) == sortFieldName)
						{
							sortFields[i] = pair.Value + sortDir;
							break;
						}
					}
				}
			}

			// if minimal select is active, then all sort fields must be prefixed with the table names
			// whereas sortfields from ISupportAdvancedSorting are missing the table names
			if (MinimalSelect)
			{
				// With format "[{0}]", physical table T and schema S, "[Name] ASC" becomes
				// "[S].[T].[Name] ASC". Without a schema it becomes "[T].[Name] ASC".
				for (int i = 0; i < sortFields.Length; ++i)
				{
					sortFields[i] = string.Format(IdentifierDelimiterFormat, _physicalTableName) + "." + sortFields[i];
					if (!string.IsNullOrEmpty(this._tableSchema))
					{
						sortFields[i] = string.Format(IdentifierDelimiterFormat, this._tableSchema) + "." + sortFields[i];
					}
				}
			}

			// The SQL ORDER BY is comma-separated, while the incoming list was tab-separated.
			sortDescription = string.Join(",", sortFields);
			_orderByFields = Regex.Replace(sortDescription, " ASC| DESC", string.Empty, RegexOptions.IgnoreCase);

			_sqlTokens.OrderByOverride = sortDescription;
			Command.CommandText = _sqlTokens.ToSql(_dbCommandType);
		}

		/// <summary>
		/// The filter has the form "field1\tfield2=value1\tvalue2": names before '=', values after
		/// it, both split on tabs and matched by position.
		/// </summary>
		public void ApplyFilter(string filter)
		{
			if (string.IsNullOrEmpty(filter))
			{
				return;
			}

			int i = 0;
			string[] filterDrilldown = filter.Split('=');

			// Drilldown values are bound as named parameters, so the connection type must have a
			// parameter format.
			string[] filterValues = filterDrilldown[1].Split('\t');
			if (!_commandSet.ParameterFormatMap.ContainsKey(Command.Connection.GetType()))
			{
				throw new LL_BadDatabaseStructure_Exception("Only DbConnection descendants can be used for drilldown reports.");
			}
			string paramPrefix = _commandSet.ParameterFormatMap[Command.Connection.GetType()];
			string drilldownAppendixWithParams = string.Empty;

			string[] filterFields = filterDrilldown[0].Split('\t');
			TryReplaceUserDefinedAliases(filterFields, TableName);

			foreach (string field in filterFields)
			{
				if (i > 0)
				{
					drilldownAppendixWithParams += " AND ";
				}

				string paramname = string.Format(paramPrefix, string.Format("LLDrillDownVal{0}", i));

				// Each field is qualified and compared with a parameter numbered from 0. With
				// format "@{0}", this gives something like "T.f1=@LLDrillDownVal0 AND
				// T.f2=@LLDrillDownVal1".
				drilldownAppendixWithParams += DbCommandSetDataProviderHelper.GetTableDotColumn(IdentifierDelimiterFormat, _tableSchema, _physicalTableName, field, null, _commandSet.CaseSensitive);
				drilldownAppendixWithParams += string.Format("={0}", paramname);
				i++;
			}

			// An existing AndWhere, such as a relation condition, is kept, and the drilldown
			// condition is added to it in parentheses.
			if (string.IsNullOrEmpty(this._sqlTokens.AndWhere))
			{
				this._sqlTokens.AndWhere = drilldownAppendixWithParams;
			}
			else
			{
				this._sqlTokens.AndWhere = this._sqlTokens.AndWhere + " AND (" + drilldownAppendixWithParams + ")";
			}

			i = 0;
			foreach (string filterValue in filterValues)
			{
				// Parameters are looked up and added under the name without prefix. An existing
				// parameter only gets its value updated, so calling this again rebinds the values
				// instead of duplicating them.
				string paramname = string.Format("LLDrillDownVal{0}", i);

				if (!Command.Parameters.Contains(paramname))
				{
					IDbDataParameter param = Command.CreateParameter();
					param.ParameterName = paramname;

					// Access special
					if (Command is System.Data.Odbc.OdbcCommand || Command is System.Data.OleDb.OleDbCommand)
					{
						// The values come from splitting a string, so for ODBC and OleDb commands
						// the DbType is derived from the string type.
						param.DbType = DbCommandSetDataProviderHelper.DbTypeFromType(filterValue.GetType());
					}

					param.Value = filterValue;
					Command.Parameters.Add(param);
				}
				else
				{
					var param = (Command.Parameters[paramname] as IDbDataParameter);
					param.Value = filterValue;
				}

				i++;
			}

			Command.CommandText = this._sqlTokens.ToSql(_dbCommandType);
		}

		/// <summary>
		/// Executes a count over the current tokens rather than over Command.CommandText. The
		/// connection is opened and the cloned command is disposed here, and any failure is logged
		/// and rethrown.
		/// </summary>
		public int Count
		{
			get
			{
				// clone the command first, otherwise the like for library filtering will be messed up

				var clonedCommand = _commandSet.CloneCommand(Command);
				if (_sqlTokens.Distinct)
				{
					/* because you cannot create "SELECT DISTINCT | SELECT COUNT(*) FROM ..." we have to surround the query to get correct results in the case of DISTINCT */
					clonedCommand.CommandText = string.Format("SELECT COUNT(1) FROM ({0}) t", this._sqlTokens.ToSql(_dbCommandType));
				}
				else
				{
					// Without DISTINCT, a clone of the tokens replaces the select list with
					// COUNT(*) and drops ORDER BY, so this wrapper's own tokens are not changed.
					ITokenizedSqlQuery tokenizedQuery = this._sqlTokens.Clone();
					tokenizedQuery.SelectOverride = "COUNT(*)";
					tokenizedQuery.OrderByOverride = "";
					clonedCommand.CommandText = tokenizedQuery.ToSql(_dbCommandType);
				}

				DbCommandSetDataProviderHelper.SafeOpen(clonedCommand.Connection);

				_commandSet.LogExecutedCommand(clonedCommand);

				bool isInMemDb = this._commandSet.IsInMemoryDatabase(clonedCommand.Connection);
				IDataReader reader = null;

				try
				{
					// CloseConnection is skipped for in-memory databases, so their connection
					// stays open after the reader closes.
					reader = clonedCommand.ExecuteReader(isInMemDb ? CommandBehavior.Default : CommandBehavior.CloseConnection);

					int count;

					// The first column of the first row is converted with Convert.ToInt32. A
					// result with no rows raises an exception that includes the attempted SQL.
					if (reader.Read())
					{
						count = Convert.ToInt32(reader[0]);
					}
					else
					{
						throw new ListLabelException(string.Format("Count failed. Attempted query: {0}", clonedCommand.CommandText));
					}

					return count;
				}
				catch (Exception ex)
				{
					LoggingHelper.LogExceptionDetails(ex, Logger);

					throw;
				}
				finally
				{
					if (this._commandSet.CancelBeforeClose)
					{
						clonedCommand.SafeCancel();
					}

					if (reader != null)
					{
						reader.Close();
					}
					clonedCommand.Dispose();
				}
			}
		}

		/// <summary>
		/// An iterator: nothing executes until enumeration begins. The reader is closed and
		/// disposed when enumeration finishes or the enumerator is disposed early.
		/// </summary>
		public IEnumerable<ITableRow> Rows
		{
			get
			{
				// The text is regenerated from the tokens so overrides set since the last rewrite
				// take effect.
				if (_sqlTokens != null && _sqlTokens.SuccessfullyParsed)
				{
					Command.CommandText = _sqlTokens.ToSql(_dbCommandType);
				}

				IDataReader reader = GetDataReader(Command);

				try
				{
					try
					{
						List<ITableColumn> columns = null;

						while (reader.Read())
						{
							// Column wrappers are built from the first row, and on every row when
							// ColumnCaching is off. With caching on, later rows only replace the
							// Content of the same wrapper objects, and the same column list
							// instance is passed to every yielded row.
							if (columns == null || !_commandSet.ColumnCaching) // first run or no column caching
							{
								columns = new List<ITableColumn>();

								string columnName = "<error>";
								Type concreteFieldType;
								object value;

								for (int i = 0; i < reader.FieldCount; ++i)
								{
									string name = reader.GetName(i);
									columnName = FormatColumnName(name);

									concreteFieldType = reader.GetFieldType(i);
									value = ReadFieldValue(reader, i, columnName, ref concreteFieldType);

									// Generated VL__ aliases from SetUsedIdentifiers are mapped
									// back to their report identifiers here.
									if (_commandSet.ColumnAliases.TryGetValue(columnName, out var value2))
									{
										columns.Add(new DataColumnWrapper(value2, concreteFieldType, value));
									}
									else
									{
										columns.Add(new DataColumnWrapper(columnName, concreteFieldType, value));
									}
								}
							}
							else // column caching
							{
								for (int i = 0; i < reader.FieldCount; ++i)
								{
									// The field type starts as null on cached rows. A converter
									// may set it, but the cached column's type is not updated.
									Type concreteFieldType = null;
									object value = ReadFieldValue(reader, i, columns[i].ColumnName, ref concreteFieldType);
									(columns[i] as DataColumnWrapper).Content = value;
								}
							}

							yield return new DataReaderTableRow(_commandSet, TableName, columns, this.SupportGetParentRow); // yield return must be outside of try-catch block
						}

						columns = null;
					}
					finally
					{
						if (_commandSet.CancelBeforeClose)
						{
							Command.SafeCancel();
						}

						reader.Close();
					}
				}
				finally
				{
					reader.Dispose();
				}
			}
		}

		/// <summary>
		/// Example for the AdomdCommand branch: "[Sales Person].[Sales].[Sales
		/// Territory].MEMBER_CAPTION" becomes "Sales Person.Sales.Sales Territory". In the other
		/// branch, "dbo.Orders.ID" becomes "ID", and a name without a dot is kept whole because
		/// LastIndexOf returns -1.
		/// </summary>
		private string FormatColumnName(string physicalColumnName)
		{
			string colname;
			if (_dbCommandType == DbCommandType.AdomdCommand)
			{
				// [Sales Person].[Sales].[Sales Territory].MEMBER_CAPTION
				colname = physicalColumnName.Replace("[", string.Empty).Replace("]", string.Empty).Replace(".MEMBER_CAPTION", string.Empty);
			}
			else
			{
				// we don't want the schema in the field names
				colname = physicalColumnName.Substring(physicalColumnName.LastIndexOf('.') + 1);
			}
			return colname;
		}

		/// <summary>
		/// Reads column i of the current row. If the reader raises InvalidOperationException for
		/// the field, it is logged and replaced by "&lt;error&gt;" when the field type is string,
		/// or by null otherwise. Any other exception propagates. A converter registered for this
		/// table and field then transforms the value and replaces the reported type.
		/// </summary>
		private object ReadFieldValue(IDataReader reader, int i, string fieldName, ref Type concreteFieldType)
		{
			object value = null;
			try
			{
				value = reader[i];
			}
			catch (InvalidOperationException ex)
			{
				Logger.Warn(LogCategory.DataProvider, "Field '{0}' raised exception: {1}.", fieldName, ex.ToString());
				LoggingHelper.LogExceptionDetails(ex, Logger);

				if (concreteFieldType == typeof(string))
				{
					value = "<error>";
				}
				else
				{
					value = null;
				}
			}
			catch (Exception)
			{
				throw;
			}

			FieldValueConverter converter = _commandSet.GetFieldValueConverter(TableName, fieldName);
			if (converter != null)
			{
				value = converter.Handler(value);
				concreteFieldType = converter.OutputType;
			}

			return value;
		}

		/// <summary>
		/// Assigning replaces the tokens without regenerating Command.CommandText; the next Rows
		/// call or rewrite does that.
		/// </summary>
		internal ITokenizedSqlQuery SqlTokens
		{
			get { return _sqlTokens; }
			set { _sqlTokens = value; }
		}

		#endregion

		#region ISupportAdvancedSorting Members

		/// <summary>
		/// Two entries per schema column, separated by '|': display name, SQL fragment, and
		/// qualified field. With format "[{0}]", column ID in table Orders gives "ID [+]|[ID]
		/// ASC|Orders.ID" and "ID [-]|[ID] DESC|Orders.ID". The first access reads SchemaRow, which
		/// may run a query.
		/// </summary>
		public ReadOnlyCollection<string> SortDescriptions
		{
			get
			{
				if (_sortOrders == null)
				{
					_sortOrders = new List<string>();

					// logical +/- sorting
					foreach (var column in this.SchemaRow.Columns)
					{
						_sortOrders.Add(column.ColumnName + " [+]|" + string.Format(IdentifierDelimiterFormat, column.ColumnName) + " ASC|" + string.Format("{0}.{1}", TableName, column.ColumnName));
						_sortOrders.Add(column.ColumnName + " [-]|" + string.Format(IdentifierDelimiterFormat, column.ColumnName) + " DESC|" + string.Format("{0}.{1}", TableName, column.ColumnName));
					}
				}

				return _sortOrders.AsReadOnly();
			}
		}

		#endregion

		#region ITable Members
		/// <summary>
		/// Executes the command with CommandBehavior.SchemaOnly set to determine the resultset's column names.
		/// </summary>
		public ITableRow SchemaRow
		{
			// The cache is checked first under the shared lock, keyed by the used identifiers when
			// SetUsedIdentifiers supplied any, otherwise by "TableName|*". The query itself runs
			// outside the lock, so concurrent misses may each run it, and the last write replaces
			// the entry.
			get
			{
				ITableRow schemaRow;

				string schemaRowCacheKeyIfWildCard = TableName + "|*";
				lock (_commandSet.SchemaRowCacheLock)
				{
					if (_joinedUsedIdentifiers == null)
					{
						if (_commandSet.SchemaRowCache.TryGetValue(schemaRowCacheKeyIfWildCard, out schemaRow))
							return schemaRow;
					}
					else if (_commandSet.SchemaRowCache.TryGetValue(_joinedUsedIdentifiers, out schemaRow))
					{
						return schemaRow;
					}
				}

				IDbCommand cmd = Command;
				bool cmdCloned = false;

				/* we have to clone the connection if the connection is already open (e.g. because of the schema detection queries for advanced filtering) */
				if (cmd.Connection.State == ConnectionState.Open)
				{
					cmd = _commandSet.CloneCommand(cmd);
					cmdCloned = true;
				}

				// For DbCommandType.PostgresSQLCommand, a clone runs the query wrapped as a
				// derived table with "WHERE 1=0", so the schema comes from a query that returns no
				// rows.
				if (DbCommandSetDataProvider.GetCommandType(cmd) == DbCommandType.PostgresSQLCommand)
				{
					// "SELECT * FROM X WHERE 1=0" is really slow in PostgreSQL
					cmd = _commandSet.CloneCommand(cmd);
					cmdCloned = true;
					string commandText = cmd.CommandText;
					commandText = "SELECT * FROM (" + commandText + ") AS selratecTempSchemaTable WHERE 1=0";
					cmd.CommandText = commandText;
				}

				DbCommandSetDataProviderHelper.SafeOpen(cmd.Connection);

				IDataReader reader = null;
				try
				{
					Logger.Debug(LogCategory.DataProvider, "Query SchemaRow for table '{0}'.", this.TableName);

					reader = cmd.ExecuteReader(CommandBehavior.SchemaOnly);

					DataTable table;
					try
					{
						table = reader.GetSchemaTable();
					}
					catch (IndexOutOfRangeException)
					{
						throw new LL_BadDatabaseStructure_Exception("The Oracle driver threw a IndexOutOfRangeException. This is a known bug when new columns are added to a table and may be solved by restarting the application.");
					}

					List<ITableColumn> columns = new List<ITableColumn>();
					List<string> columnNames = new List<string>();
					List<string> duplicateNames = new List<string>();

					// A column name that appears more than once is dropped entirely. For example,
					// a join that returns two "ID" columns yields no ID column in the schema row.
					foreach (DataRow row in table.Rows)
					{
						string name = row["ColumnName"].ToString();

						if (!columnNames.Contains(name))
						{
							columnNames.Add(name);
						}
						else
						{
							duplicateNames.Add(name);
						}
					}

					foreach (string dupe in duplicateNames)
					{
						columnNames.Remove(dupe);
					}

					foreach (DataRow col in table.Rows)
					{
						string name = col["ColumnName"].ToString();

						if (columnNames.Contains(name))
						{
							// A column whose DataType is null is logged but still added with a
							// null type, unless a converter supplies an output type.
							Type columnType = col["DataType"] as Type;

							if (columnType == null)
							{
								Logger.Warn(LogCategory.DataProvider, "Field type of '{0}.{1}' is null!", this.TableName, name);
							}

							FieldValueConverter converter = _commandSet.GetFieldValueConverter(TableName, name);
							if (converter != null)
							{
								columnType = converter.OutputType;
							}

							// DataTypeName is only read when the provider's schema table has that
							// column; otherwise it is empty.
							string dbTypeName = col.Table.Columns.Contains("DataTypeName") ? col["DataTypeName"].ToString() : string.Empty; // e.g. "datetime"

							columns.Add(new DataReaderTableColumn(FormatColumnName(name), columnType, DBNull.Value, dbTypeName));
						}
					}

					// The parent-row flag of the schema row comes from the command set, not from
					// this wrapper's SupportGetParentRow.
					schemaRow = new DataReaderTableRow(_commandSet, TableName, columns, this._commandSet.SupportGetParentRow);
					lock (_commandSet.SchemaRowCacheLock)
					{
						_commandSet.SchemaRowCache[_joinedUsedIdentifiers == null ? schemaRowCacheKeyIfWildCard : _joinedUsedIdentifiers] = schemaRow;
					}
					return schemaRow;
				}
				catch (Exception ex)
				{
					LoggingHelper.LogExceptionDetails(ex, Logger);

					throw;
				}
				finally
				{
					Logger.Debug(LogCategory.DataProvider, "Closing SchemaRow query.");
					if (this._commandSet.CancelBeforeClose)
					{
						cmd.SafeCancel();
					}

					if (reader != null)
					{
						reader.Close();
					}

					// For in-memory databases the connection stays open and a cloned command is
					// not disposed here.
					if (!this._commandSet.IsInMemoryDatabase(cmd.Connection))
					{
						cmd.Connection.Close();
						if (cmdCloned)
						{
							cmd.Dispose(); // free temporary cloned Connection and Transaction
						}
					}
				}
			}
		}
		#endregion

		#region IAdvancedFiltering Members

		/// <summary>
		/// The filter is SQL produced by TranslateFilterSyntax, and parameters hold the values for
		/// its LLAdvancedFilterKeyVal placeholders in order, starting at 1. Each call wraps the
		/// current query as a derived table and replaces this wrapper's tokens with the wrapping
		/// query.
		/// </summary>
		[SuppressMessage("Microsoft.Security", "CA2100:Review SQL queries for security vulnerabilities")]
		public void ApplyAdvancedFilter(string filter, object[] parameters)
		{
			if (string.IsNullOrEmpty(filter))
			{
				return;
			}

			// a filter of "(1=0)" (no rows) can probably be transformed in .ToSql() to an error; to avoid that, we check if our filter is always "false"
			string filter1Stripped = filter.TrimStart('(').TrimEnd(')');
			object ctx1 = null;
			// The Boolean case of TranslateFilterSyntax gives "0" or "1" unless an event handler
			// translates it. With all outer parentheses trimmed, a filter of "((0))" is recognized
			// as constant false and becomes "(1=0)".
			string filterExpressionAlwaysFalse = this.TranslateFilterSyntax(LlExpressionPart.Boolean, ref ctx1, 0, new object[] { false, null, null, null }).ToString();
			if (filter1Stripped == filterExpressionAlwaysFalse)
			{
				filter = "(1=0)";
			}

			// the same for a filter that is always "true"
			string filterExpressionAlwaysTrue = this.TranslateFilterSyntax(LlExpressionPart.Boolean, ref ctx1, 0, new object[] { true, null, null, null }).ToString();
			if (filter1Stripped == filterExpressionAlwaysTrue)
			{
				filter = "(1=1)";
			}

			if (!_commandSet.ParameterFormatMap.ContainsKey(Command.Connection.GetType()))
			{
				throw new LL_BadDatabaseStructure_Exception("Only DbConnection descendants can be used for drilldown reports.");
			}

			// Only the presence of a parameter format for the connection type is checked; the
			// value is not used here.
			_ = _commandSet.ParameterFormatMap[Command.Connection.GetType()];

			// The inner select list is extended with filter columns and sort fields that do not
			// already appear in it as text. A "*" select is left alone because it already exposes
			// every column.
			string joinedSelectFields = _sqlTokens.SelectOverride ?? _sqlTokens.Select;

			foreach (string advFilterFld in _advancedFilterColumns)
			{
				if (joinedSelectFields != "*" && !joinedSelectFields.Contains(advFilterFld))
				{
					joinedSelectFields = joinedSelectFields + ", " + advFilterFld;
				}
			}

			if (joinedSelectFields != "*")
			{
				string[] orderFlds = _orderByFields.Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries); /* _orderByFields can be empty for child reports by relation */

				foreach (string orderFld in orderFlds)
				{
					if (!joinedSelectFields.Contains(orderFld))
					{
						joinedSelectFields = joinedSelectFields + ", " + orderFld;
					}
				}
			}

			// The outer select list is built from the recorded identifiers, delimited. Parent-row
			// identifiers are replaced by their generated alias, because the derived table exposes
			// them only under that name. With no recorded identifiers, the outer query selects
			// "*".
			string[] identifiersThisTable = new string[this._identifiersThisTable.Count];
			_identifiersThisTable.CopyTo(identifiersThisTable, 0);
			for (int i = 0; i < identifiersThisTable.Length; i++)
			{
				if (identifiersThisTable[i].Contains("@"))
				{
					foreach (var pair in _commandSet.ColumnAliases)
					{
						if (pair.Value == identifiersThisTable[i])
						{
							identifiersThisTable[i] = pair.Key;
						}
					}
				}

				identifiersThisTable[i] = string.Format(IdentifierDelimiterFormat, identifiersThisTable[i]);
			}

			// create inner sql query (without relation or "ADVFILTER" and where clause)
			ITokenizedSqlQuery innerSql = this._sqlTokens.Clone();
			innerSql.SelectOverride = joinedSelectFields;
			innerSql.OrderByOverride = ""; // not needed, we're on AS __t no need to order;

			// create outer sql query (that will take care of the advanced filter)
			ITokenizedSqlQuery outerSql = this._sqlTokens.Clone();
			outerSql.SelectOverride = identifiersThisTable.Length == 0 ? "*" : string.Join(",", identifiersThisTable);
			outerSql.FromOverride = "(" + innerSql.ToSql(this._dbCommandType) + ") " + string.Format(IdentifierDelimiterFormat, "__t");
			outerSql.AndWhere = null;
			outerSql.JoinOverride = null;

			outerSql.WhereOverride = filter;

			// Qualifiers are stripped from the order fields because the outer query only sees
			// __t's columns. For example "[S].[T].[ID] ASC" becomes "[ID] ASC".
			string orderBy = _sqlTokens.OrderByOverride ?? _sqlTokens.OrderBy;
			if (!string.IsNullOrEmpty(orderBy))
			{
				string[] orderByFields = orderBy.Split(',');
				for (int i = 0; i < orderByFields.Length; i++)
				{
					orderByFields[i] = orderByFields[i].Substring(orderByFields[i].LastIndexOf('.') + 1);
				}
				outerSql.OrderByOverride = string.Join(", ", orderByFields);
			}

			// Through the setter, counting stays enabled only when no column aliases exist,
			// MinimalSelect is on, and the command is not a stored procedure.
			SupportsCount = _commandSet.ColumnAliases.Count == 0; /* can't provide count while aliases are used */

			// Values are bound as LLAdvancedFilterKeyVal1 and onward, without prefix. An existing
			// parameter of that name is reused and only its value is replaced.
			if (parameters != null)
			{
				int k = 1;
				foreach (object param in parameters)
				{
					string paramname = string.Format(_advancedFilterParamFormat, k);

					if (!Command.Parameters.Contains(paramname))
					{
						IDbDataParameter idbparam = Command.CreateParameter();
						idbparam.ParameterName = paramname;

						// Access special
						if (Command is System.Data.Odbc.OdbcCommand || Command is System.Data.OleDb.OleDbCommand)
						{
							idbparam.DbType = DbCommandSetDataProviderHelper.DbTypeFromType(param.GetType());
						}

						idbparam.Value = param;
						Command.Parameters.Add(idbparam);
					}
					else
					{
						var param2 = (Command.Parameters[paramname] as IDbDataParameter);
						param2.Value = param;
					}

					k++;
				}
			}

			// Later calls to Rows, Count or this method build on the wrapped query, so a second
			// advanced filter nests another derived table.
			Command.CommandText = outerSql.ToSql(_dbCommandType);
			_sqlTokens = outerSql;
		}

		/// <summary>
		/// Null, or a value whose text is empty, becomes the SQL literal NULL. Comparing with ""
		/// therefore renders "= NULL".
		/// </summary>
		private static object NullSafeSqlValue(object input)
		{
			return input == null || string.IsNullOrEmpty(input.ToString()) ? "NULL" : input;
		}

		/// <summary>
		/// Returns "+" for DbCommandType.SqlCommand, "&amp;" for AccessCommand and "||" for every
		/// other type, computed once and cached.
		/// </summary>
		private string ConcatOperator
		{
			get
			{
				if (string.IsNullOrEmpty(_concatOperator))
				{
					switch (_dbCommandType)
					{
						case DbCommandType.SqlCommand:
							_concatOperator = "+";
							break;
						case DbCommandType.AccessCommand:
							_concatOperator = "&";
							break;
						default:
							_concatOperator = "||";
							break;
					}
				}
				return _concatOperator;
			}
		}

		/// <summary>
		/// Returns NULL if the filter can't be used!
		/// </summary>
		public object TranslateFilterSyntax(LlExpressionPart part, ref object name, int argumentCount, object[] arguments)
		{
			// Returns null when MinimalSelect is off or there are no tokens, meaning the
			// expression part cannot be translated. A handler registered on the command set is
			// tried before the built-in switch. Composite results wrap each part in parentheses so
			// nested fragments keep their grouping.
			object result = null;

			if (!(MinimalSelect && _sqlTokens != null))
			{
				return result;
			}

			if (_commandSet.OnTranslateFilterSyntax(part, argumentCount, ref name, arguments, ref result))
				/* event handler could translate it! */
			{
				return result;
			}

			switch (part)
			{
				case LlExpressionPart.Unknown:
					return null;

				case LlExpressionPart.Boolean:
					if (arguments[0] != null)
					{
						return (bool)arguments[0] == false ? "0" : "1";
					}
					return "NULL";

				case LlExpressionPart.Text:
					if (arguments[0] != null)
					{
						// For text, name arrives as the parameter index and leaves as the prefixed
						// placeholder. With format "@{0}" and index 2, that is
						// "@LLAdvancedFilterKeyVal2". The raw value is returned beside it.
						name = string.Format(_commandSet.ParameterFormatMap[Command.Connection.GetType()], string.Format(_advancedFilterParamFormat, Convert.ToInt32(name)));
						return arguments[0];
					}
					return "NULL";

				case LlExpressionPart.Number:
					if (arguments[0] != null)
					{
						// Numbers are rendered with the invariant culture, so 1.5 becomes "1.5"
						// regardless of the current culture.
						return (arguments[0] as IConvertible).ToString(CultureInfo.InvariantCulture);
					}
					return "NULL";

				case LlExpressionPart.Date:
					if (arguments[0] != null)
					{
						name = string.Format(_commandSet.ParameterFormatMap[Command.Connection.GetType()], string.Format(_advancedFilterParamFormat, Convert.ToInt32(name)));
						return arguments[0];
					}
					return "NULL";

				case LlExpressionPart.UnaryOperatorSign:
					// -(x): -(arguments[0])
					return string.Format("(-({0}))", arguments[0]);

				case LlExpressionPart.UnaryOperatorNegation:
					// NOT(x): NOT(arguments[0])
					return string.Format("(NOT ({0}))", arguments[0]);

				case LlExpressionPart.BinaryOperatorAdd:
					// x+x: arguments[0] + arguments[1]
					return string.Format("({0}+{1})", arguments[0], arguments[1]);

				case LlExpressionPart.BinaryOperatorAppend:
					// x&x: arguments[0] ConcatOperator arguments[1]
					return string.Format("({0}" + this.ConcatOperator + "{1})", arguments[0], arguments[1]);

				case LlExpressionPart.BinaryOperatorAddDateTime:
					return null;

				case LlExpressionPart.BinaryOperatorSubtract:
					// x-x: arguments[0] - arguments[1]
					return string.Format("({0}-{1})", arguments[0], arguments[1]);

				case LlExpressionPart.BinaryOperatorMultiply:
					// x*x: arguments[0] * arguments[1]
					return string.Format("({0}*{1})", arguments[0], arguments[1]);

				case LlExpressionPart.BinaryOperatorDivide:
					// x/x: arguments[0] / arguments[1]
					return string.Format("({0}/{1})", arguments[0], arguments[1]);

				case LlExpressionPart.BinaryOperatorModulo:
					// x%x: arguments[0] % arguments[1]
					return string.Format("({0}%{1})", arguments[0], arguments[1]);

				case LlExpressionPart.RelationXor:
					// x xor x: (arguments[0] AND NOT arguments[1]) OR (NOT arguments[0] AND arguments[1])
					return string.Format("(({0} AND NOT {1}) OR (NOT {0} AND {1}))", arguments[0], arguments[1]);

				case LlExpressionPart.RelationOr:
					// x or x: arguments[0] OR arguments[1]
					return string.Format("({0} OR {1})", arguments[0], arguments[1]);

				case LlExpressionPart.RelationAnd:
					// x and x: arguments[0] AND arguments[1]
					return string.Format("({0} AND {1})", arguments[0], arguments[1]);

				case LlExpressionPart.RelationEqual:
					// The name "@ARG:MULTIVALUE" marks a list comparison that renders as IN. An
					// empty list matches nothing for equality ("(1=0)") and everything for
					// inequality ("(1=1)"). In that branch arguments[1] is cast to string.
					if (!name.ToString().Equals("@ARG:MULTIVALUE", StringComparison.Ordinal))
					{
						// x==x: arguments[0] = arguments[1]
						return string.Format("({0} = {1})", arguments[0], NullSafeSqlValue(arguments[1]));
					}
					else
					{
						if ((string)arguments[1] != string.Empty)
							return string.Format("({0} IN ({1}))", arguments[0], NullSafeSqlValue(arguments[1]));
						else
							return "(1=0)";
					}

				case LlExpressionPart.RelationNotEqual:
					if (!name.ToString().Equals("@ARG:MULTIVALUE", StringComparison.Ordinal))
					{
						// x!=x: arguments[0] != arguments[1]
						return string.Format("({0} != {1})", arguments[0], NullSafeSqlValue(arguments[1]));
					}
					else
					{
						if ((string)arguments[1] != string.Empty)
							return string.Format("(NOT ({0} IN ({1})))", arguments[0], NullSafeSqlValue(arguments[1]));
						else
							return "(1=1)";
					}

				case LlExpressionPart.RelationGreaterThan:
					// x>x: arguments[0] > arguments[1]
					return string.Format("({0} > {1})", arguments[0], arguments[1]);

				case LlExpressionPart.RelationGreaterThanOrEqual:
					// x>=x: arguments[0] >= arguments[1]
					return string.Format("({0} >= {1})", arguments[0], arguments[1]);

				case LlExpressionPart.RelationLessThan:
					// x<x: arguments[0] < arguments[1]
					return string.Format("({0} < {1})", arguments[0], arguments[1]);

				case LlExpressionPart.RelationLessThanOrEqual:
					// x<=x: arguments[0] <= arguments[1]
					return string.Format("({0} <= {1})", arguments[0], arguments[1]);

				case LlExpressionPart.Function:
					// Function names are compared in upper case, and the empty name stands for
					// plain parentheses. A function not listed below returns null.
					switch (name.ToString().ToUpper())
					{
						// (x): arguments[0]
						case "":
							return string.Format("({0})", arguments[0]);

						// IsNull(x): arguments[0] IS NULL
						case "ISNULL":
							return string.Format("({0} IS NULL)", arguments[0]);

						// StartsWith("substring", x): arguments[1] ConcatOperator '%'
						case "STARTSWITH":
							return string.Format("({0} LIKE {1}" + this.ConcatOperator + "'%')", arguments[0], arguments[1]);

						// EndsWith("substring", x): '%' ConcatOperator arguments[1]
						case "ENDSWITH":
							return string.Format("({0} LIKE '%'" + this.ConcatOperator + "{1})", arguments[0], arguments[1]);

						// Contains("substring", x): '%' ConcatOperator arguments[1] ConcatOperator '%'
						case "CONTAINS":
							return string.Format("({0} LIKE '%'" + this.ConcatOperator + "{1}" + this.ConcatOperator + "'%')", arguments[0], arguments[1]);

						// Year(x): YEAR(arguments[0])
						case "YEAR":
							return string.Format("(YEAR({0}))", arguments[0]);

						// Month(x): MONTH(arguments[0])
						case "MONTH":
							return string.Format("(MONTH({0}))", arguments[0]);

						// Day(x): DAY(arguments[0])
						case "DAY":
							return string.Format("(DAY({0}))", arguments[0]);

						// Upper(x): UPPER(arguments[0])
						case "UPPER$":
							return string.Format("(UPPER({0}))", arguments[0]);

						// Lower(x): LOWER(arguments[0])
						case "LOWER$":
							return string.Format("(LOWER({0}))", arguments[0]);

						// Mid(x,1): SUBSTRING(arguments[0],arguments[1])
						// Mid(x,1,2): SUBSTRING(arguments[0],arguments[1],arguments[2])
						case "MID$":
							if (argumentCount == 2)
							{
								// The start index has "+1" appended as text. Arguments "x" and "3"
								// give "(SUBSTRING(x,3+1))".
								return string.Format("(SUBSTRING({0},{1}))", arguments[0], arguments[1].ToString() + "+1"); // LL 0-based, SQL 1-based
							}
							else
							{
								return string.Format("(SUBSTRING({0},{1},{2}))", arguments[0], arguments[1].ToString() + "+1", arguments[2]); // LL 0-based, SQL 1-based
							}

						// Left(x,1): SUBSTRING(arguments[0],1,arguments[1])
						case "LEFT$":
							return string.Format("(SUBSTRING({0},1,{1}))", arguments[0], arguments[1]);

						// Right(x,1): Right(arguments[0],arguments[1])
						case "RIGHT$":
							return string.Format("(RIGHT({0},{1}))", arguments[0], arguments[1]);

						// Len(x): LEN(arguments[0])
						case "LEN":
							return string.Format("(LEN({0}))", arguments[0]);

						// Empty(x[ ,bool]): Len(LTrim(RTrim(x))) = 0
						case "EMPTY":
							// With one argument, only the length is tested. With a second argument
							// that is true, the value is trimmed on both sides first.
							if (argumentCount == 1)
							{
								return string.Format("(LEN({0}) = 0)", arguments[0]);
							}
							else
							{
								// only respect spaces if explicitely demanded
								return (bool)arguments[1] ? string.Format("(LEN(LTRIM(RTRIM({0}))) = 0)", arguments[0]) : string.Format("(LEN({0}) = 0)", arguments[0]);
							}

						// round(x,1): round(arguments[0],arguments[1])
						case "ROUND":
							// Without a precision argument, the function rounds to 0 decimals.
							return string.Format("(ROUND({0},{1}))", arguments[0], (argumentCount == 2 ? arguments[1] : "0"));

						// between(x,'a','z'): arguments[0] >= arguments[1] AND arguments[0] <= arguments[2]
						case "DATEINRANGE":
							return string.Format("(({0} >= {1}) AND ({0} <= {2}))", arguments[0], arguments[1], arguments[2]);

						case "NUMINRANGE":
							return string.Format("(({0} >= {1}) AND ({0} <= {2}))", arguments[0], arguments[1], arguments[2]);

						// Trim$(x): LTRIM(RTRIM(arguments[0]))
						case "ATRIM$":
							return string.Format("(LTRIM(RTRIM({0})))", arguments[0]);

						// LTrim$(x): LTRIM(arguments[0])
						case "LTRIM$":
							return string.Format("(LTRIM({0}))", arguments[0]);

						// RTrim$(x): RTRIM(arguments[0])
						case "RTRIM$":
							return string.Format("(RTRIM({0}))", arguments[0]);

						// AddDays(x, y): DateAdd(d, y, x)
						case "ADDDAYS":
							// The date arithmetic functions below are translated only for
							// DbCommandType.SqlCommand; for every other command type they return
							// null.
							return this._dbCommandType != DbCommandType.SqlCommand ? null : string.Format("(DATEADD(d,{1},{0}))", arguments[0], arguments[1]);

						// AddMonths(x, y): DateAdd(m, y, x)
						case "ADDMONTHS":
							return this._dbCommandType != DbCommandType.SqlCommand ? null : string.Format("(DATEADD(m,{1},{0}))", arguments[0], arguments[1]);

						// AddYears(x, y): DateAdd(yy, y, x)
						case "ADDYEARS":
							return this._dbCommandType != DbCommandType.SqlCommand ? null : string.Format("(DATEADD(yy,{1},{0}))", arguments[0], arguments[1]);

						// AddHours(x, y): DateAdd(hh, y, x)
						case "ADDHOURS":
							return this._dbCommandType != DbCommandType.SqlCommand ? null : string.Format("(DATEADD(hh,{1},{0}))", arguments[0], arguments[1]);

						// AddMinutes(x, y): DateAdd(mi, y, x)
						case "ADDMINUTES":
							return this._dbCommandType != DbCommandType.SqlCommand ? null : string.Format("(DATEADD(mi,{1},{0}))", arguments[0], arguments[1]);

						// AddSeconds(x, y): DateAdd(s, y, x)
						case "ADDSECONDS":
							return this._dbCommandType != DbCommandType.SqlCommand ? null : string.Format("(DATEADD(s,{1},{0}))", arguments[0], arguments[1]);

						// AddWeeks(x, y): DateAdd(wk, y, x)
						case "ADDWEEKS":
							return this._dbCommandType != DbCommandType.SqlCommand ? null : string.Format("(DATEADD(wk,{1},{0}))", arguments[0], arguments[1]);

						// DateDiff(x, y): DateDiff(d, x, y)
						case "DATEDIFF":
							return this._dbCommandType != DbCommandType.SqlCommand ? null : string.Format("(DATEDIFF(d,{0},{1}))", arguments[0], arguments[1]);
					}

					return null;

				// A field must be named "TableName.column" for this table. Any other name returns
				// null. For example "Orders.ID" on table Orders becomes "[ID]" with format
				// "[{0}]", and it is remembered for the inner select of ApplyAdvancedFilter.
				case LlExpressionPart.Field:
					if (arguments[0] == null)
					{
						return null;
					}

					string fld = arguments[0].ToString();
					if (!fld.StartsWith(this.TableName) || fld[this.TableName.Length] != '.')
					{
						return null;
					}

					fld = fld.Substring(this.TableName.Length + 1);
					// A parent-row field under joins is translated to its generated alias, which
					// exists only after SetUsedIdentifiers has registered it. If it is not found
					// the result is null. If no aliases exist at all and the field does not refer
					// back to this table, an InvalidOperationException is thrown instead.
					if (_commandSet.UseJoinsForParentRow && fld.Contains("@"))
					{
						if (_commandSet.ColumnAliases.Count > 0 || fld.Contains("@" + TableName))
						{
							foreach (var pair in _commandSet.ColumnAliases)
							{
								if (pair.Value == fld)
								{
									fld = string.Format(IdentifierDelimiterFormat, pair.Key);
									if (!_advancedFilterColumns.Contains(fld))
									{
										_advancedFilterColumns.Add(fld);
									}
									return fld;
								}
							}
							return null;
						}
						throw new InvalidOperationException("The 1:1 field '" + fld + "' cannot be translated to the filter SQL syntax, because there is no alias available for that field (SetUsedIdentifiers() must be called first). If you experience this exception, this is a bug in List & Label.");
					}
					else if (fld.Contains("@"))
					{
						return null;
					}
					else
					{
						fld = string.Format(IdentifierDelimiterFormat, fld);
						if (!_advancedFilterColumns.Contains(fld))
						{
							_advancedFilterColumns.Add(fld);
						}
						return fld;
					}
			}

			return null;
		}

		#endregion

		#region IDisposable Members

		/// <summary>
		/// SuppressFinalize follows the managed clean-up, so the finalizer path does not run again.
		/// </summary>
		public void Dispose()
		{
			Dispose(true);
			GC.SuppressFinalize(this);
		}

		~DbCommandWrapper()
		{
			// Finalizer calls Dispose(false)
			Dispose(false);
		}

		// The bulk of the clean-up code is implemented in Dispose(bool)
		private void Dispose(bool disposing)
		{
			// Only the managed path unregisters the temporary table and disposes Command; the
			// finalizer path just sets the flag. The flag makes repeated calls do nothing.
			if (!this._disposed)
			{
				if (disposing)
				{
					// clean managed resources
					_commandSet.RemoveTempTable(this);

					Command.Dispose();
				}

				this._disposed = true;
			}
		}

		#endregion

		/// <summary>
		/// Runs a separate query such as "SELECT SUM(DISTINCT expr) FROM [Table] WHERE filter" on a
		/// cloned connection, so this wrapper's joins, relation and drilldown conditions are not
		/// part of it. Filter values are bound as LLAdvancedFilterKeyVal1 and onward, matching the
		/// placeholders produced by TranslateFilterSyntax. The command and connection are disposed
		/// afterwards. The result is null when the command set has no SQL name for the function.
		/// </summary>
		object ISupportNativeAggregateFunctions.ExecuteNativeAggregateFunction(ExecuteNativeAggregateFunctionArguments args)
		{
			string sqlfunction = _commandSet.GetSqlAggregateFunctionName(args.Function);
			if (string.IsNullOrEmpty(sqlfunction))
				return null;

			/* must be a new connection so that the ConnectionString won't be changed by AdvancedFiltering, e.g. for _joinedUsedIdentifiers */
			using (IDbConnection templateConnection = this._commandSet.CloneConnection(Command.Connection))
			using (IDbCommand command = templateConnection.CreateCommand())
			{
				string dist = args.Distinct ? "DISTINCT" : string.Empty;
				string where = string.IsNullOrEmpty(args.Filter) ? string.Empty : "WHERE " + args.Filter;
				command.CommandText = string.Format("SELECT {0}({1} {2}) FROM {3} {4}", sqlfunction, dist, args.Expression, string.Format(IdentifierDelimiterFormat, args.TableName), where);
				if (args.FilterParameters != null)
				{
					int k = 1;
					foreach (object param in args.FilterParameters)
					{
						IDbDataParameter idbparam = command.CreateParameter();
						idbparam.ParameterName = string.Format(_advancedFilterParamFormat, k);
						idbparam.Value = param;
						command.Parameters.Add(idbparam);

						k++;
					}
				}
				command.Connection.Open();

				_commandSet.LogExecutedCommand(command);

				return command.ExecuteScalar();
			}
		}

		/// <summary>
		/// Native aggregates are offered only with MinimalSelect and when the command set knows an
		/// SQL name for the function.
		/// </summary>
		public bool SupportsNativeAggregateFunction(NativeAggregateFunction function)
		{
			return MinimalSelect && (_commandSet.GetSqlAggregateFunctionName(function) != null);
		}

		/// <summary>
		/// Returns true for every input.
		/// </summary>
		public bool CheckNativeAggregateFunctionSyntax(CheckNativeAggregateFunctionSyntaxArguments args)
		{
			return true;
		}

		#region ISupportTableOptions Members

		/// <summary>
		/// QueryIsDistinct is applied only with MinimalSelect and tokens present, but it reports
		/// true either way. MaximumRecordCount is applied whenever tokens exist. Both cast value
		/// directly, so a value of the wrong type throws. Other options return false.
		/// Command.CommandText is not regenerated here.
		/// </summary>
		public bool SetOption(TableOption option, object value)
		{
			switch (option)
			{
				case TableOption.QueryIsDistinct:
					if (MinimalSelect && _sqlTokens != null)
					{
						_sqlTokens.DistinctOverride = (bool)value;
					}
					return true;
				case TableOption.MaximumRecordCount:
					if (_sqlTokens != null)
					{
						_sqlTokens.LimitOverride = (int)value;
					}
					return true;
			}

			return false;
		}

		/// <summary>
		/// No option is readable; value is left untouched and false is returned.
		/// </summary>
		public bool GetOption(TableOption option, ref object value)
		{
			return false;
		}

		#endregion
	}
}
