using System;
using System.Data;
using System.Globalization;
using System.Text;
using System.Text.RegularExpressions;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;

namespace evrilix.ListLabel23.DataProviders
{
	/// <summary>
	/// Adapts a DataView for the engine: rows, schema, sorting, filtering, distinct queries and
	/// native aggregates.
	/// </summary>
	[TableSetUsedIdentifierDelayedMode()]
	internal class DataViewWrapper : ITable, IAdvancedFiltering, ISupportNativeAggregateFunctions, ICanHandleUsedIdentifiers, ISupportTableOptions
	{
		private DataView _dataView;

		/// <summary>
		/// Constructor.
		/// </summary>
		/// <param name="dataView"><see cref="DataView"/> passed to <see cref="ListLabel"/>.</param>
		public DataViewWrapper(DataView dataView)
		{
			_dataView = dataView;
			this.TableName = dataView.Table.TableName;
			// When the view belongs to a manager, the manager's settings hold the filter;
			// otherwise the view's own filter is used. This is captured once as the base filter
			// that later filters are ANDed with and that an empty filter restores.
			var dataViewSettings = _dataView.DataViewManager != null ? _dataView.DataViewManager.DataViewSettings[_dataView.Table.TableName] : null;
			_originalRowFilter = dataViewSettings != null ? dataViewSettings.RowFilter : _dataView.RowFilter;
		}

		/// <summary>
		/// Gets the <see cref="DataView"/> object.
		/// </summary>
		/// <value>Returns the <see cref="DataView"/> object passed to <see cref="ListLabel"/>.</value>
		public DataView DataView { get { return _dataView; } }

		#region ITable

		/// <summary>
		/// Returns <b>True</b>, if the count of the rows in the data is supported by the data provider. 
		/// See also <see cref="ITable.Count"/>.
		/// </summary>
		public bool SupportsCount { get { return true; } }

		/// <summary>
		/// Returns <b>True</b>, if the data provider supports sorting. 
		/// See also <see cref="ITable.ApplySort"/>.
		/// </summary>
		public bool SupportsSorting { get { return true; } }

		/// <summary>
		/// Returns <b>True</b>, if the data provider supports advanced sorting (like CASE- or aggregate-dependent). 
		/// See also <see cref="ITable.ApplySort"/>.
		/// </summary>
		public bool SupportsAdvancedSorting { get { return true; } }

		/// <summary>
		/// Gets the count of rows in the data view.
		/// </summary>
		public Int32 Count { get { return _dataView.Count; } }

		private string _originalRowFilter = string.Empty;

		/// <summary>
		/// Applies sorting for the table.
		/// </summary>
		/// <param name="sortDescription">The sorting description to be used for setting the sort order. The sorting description can include table and column names.
		/// It is also a string that has multiple fields to sort. If the string has more than one field to sort, those fields are separated by the tab characters(" \t ").</param>
		public void ApplySort(string sortDescription)
		{
			// The engine separates sort fields with tabs, but DataView.Sort expects commas. For
			// example, "Name ASC\tId DESC" becomes "Name ASC, Id DESC".
			_dataView.Sort = sortDescription.Replace("\t", ", ");
		}

		/// <summary>
		/// Filters rows in the table according to the given filter description.
		/// </summary>
		public void ApplyFilter(string filter)
		{
			var dataViewSettings = _dataView.DataViewManager != null ? _dataView.DataViewManager.DataViewSettings[_dataView.Table.TableName] : null;
			if (string.IsNullOrEmpty(filter))
			{
				if (dataViewSettings != null) dataViewSettings.RowFilter = _originalRowFilter;
				_dataView.RowFilter = _originalRowFilter;
				return;
			}
			else
			{
				// The filter arrives as "column=value". Quotes in the value are doubled, so
				// Name=O'Hara becomes [Name]='O''Hara'.
				var eleminated = filter.Split(new char[] { '=' });
				var rowFilter = String.Format("[{0}]='{1}'", eleminated[0], eleminated[1].Replace("'", "''"));
				// The base filter stays in force, for example "(Active=1) AND ([Country]='DE')".
				if (!string.IsNullOrEmpty(_originalRowFilter)) rowFilter = String.Format("({0}) AND ({1})", _originalRowFilter, rowFilter);
				_dataView.RowFilter = rowFilter;
				// The filter is also stored in the manager's settings, so child views and parent
				// lookups created later see it too.
				if (dataViewSettings != null) dataViewSettings.RowFilter = rowFilter;
			}
		}

		/// <summary>
		/// Provides the enumerator for rows in data table.
		/// </summary>
		public IEnumerable<ITableRow> Rows
		{
			get
			{
				foreach (DataRowView dataRowView in _dataView)
				{
					// Only the currently used identifiers are copied into each row, and an empty
					// list copies all columns.
					yield return new DataRowViewWrapper(dataRowView, _identifiersThisTable, false);
				}
			}
		}

		private List<string> _sortOrders;

		/// <summary>
		/// Gets a list of available sort orders for data view.
		/// </summary>
		public ReadOnlyCollection<string> SortDescriptions
		{
			get
			{
				if (_sortOrders == null)
				{
					_sortOrders = new List<string>();
					foreach (DataColumn column in _dataView.Table.Columns)
					{
						// Each column gives an ascending and a descending entry shaped "label|sort
						// expression|qualified name". Column Name of table Customers gives "Name
						// [+]|Name ASC|Customers.Name".
						_sortOrders.Add(String.Format("{0} [+]|{0} ASC|{1}.{0}", column.ColumnName, TableName));
						_sortOrders.Add(String.Format("{0} [-]|{0} DESC|{1}.{0}", column.ColumnName, TableName));
					}
				}
				return _sortOrders.AsReadOnly();
			}
		}

		/// <summary>
		/// Gets the name of the table.
		/// </summary>
		/// <value>
		/// Returns the table name.
		/// </value>
		public string TableName { get; private set; }

		/// <summary>
		/// Provides a schema row for the data view.
		/// </summary>
		/// <value>
		/// Returns a schema row for the data view. If no data is available, the method still returns an empty row so that design can be ensured.
		/// </value>
		public ITableRow SchemaRow
		{
			get
			{
				if (_cachedSchemaRow == null)
				{
					DataView headerDataView;
					if (_dataView.DataViewManager != null && _dataView.Table != null)
					{
						// A separate view is used so that the placeholder row never appears in the
						// report's view.
						headerDataView = _dataView.DataViewManager.CreateDataView(_dataView.Table);
					}
					else
					{
						headerDataView = new DataView(_dataView.Table, string.Empty, string.Empty, DataViewRowState.CurrentRows);
					}
					// AddNew yields a row even when the table is empty, so the designer always
					// sees the columns.
					var headerRow = headerDataView.AddNew();
					// The schema row is cached until SetUsedIdentifiers clears it.
					_cachedSchemaRow = new DataRowViewWrapper(headerRow, this._identifiersThisTable, true);
				}
				return _cachedSchemaRow;
			}
		}

		/// <summary>
		/// Gets a value indicating whether the table supports filtering.
		/// </summary>
		public bool SupportsFiltering { get { return true; } }

		#endregion

		/// <summary>
		/// Filters rows in the table with a filter expression in the native row filter syntax.
		/// </summary>
		/// <param name="filter">The translated filter expression. An empty filter restores the original row filter.</param>
		/// <param name="parameters">Parameters for the filter expression.</param>
		public void ApplyAdvancedFilter(string filter, object[] parameters)
		{
			var dataViewSettings = _dataView.DataViewManager != null ? _dataView.DataViewManager.DataViewSettings[_dataView.Table.TableName] : null;
			if (string.IsNullOrEmpty(filter))
			{
				if (dataViewSettings != null) dataViewSettings.RowFilter = _originalRowFilter;
				_dataView.RowFilter = _originalRowFilter;
				return;
			}
			var rowFilter = filter;
			// The base filter is combined here in the same way as in ApplyFilter.
			if (!string.IsNullOrEmpty(_originalRowFilter)) rowFilter = String.Format("({0}) AND ({1})", _originalRowFilter, filter);
			_dataView.RowFilter = rowFilter;
			if (dataViewSettings != null) dataViewSettings.RowFilter = rowFilter;
		}

		#region TranslateFilterSyntax helper

		/// <summary>
		/// Escapes a string value for output in a DataColumn RowFilter.
		/// </summary>
		/// <param name="rowFilter">The string defining a row filter.</param>
		/// <returns>Returns the string that can safely used in RowFilter (escaped).</returns>
		private static string EscapeArgumentForRowFilter(string rowFilter)
		{
			// The argument arrives as an already quoted literal, and its outer quotes are dropped.
			// LIKE wildcards and brackets are bracketed so that they match literally, so '50%'
			// becomes 50[%].
			string rowFilterContent = rowFilter.Substring(1, rowFilter.Length - 2);
			var newFilter = new StringBuilder();
			foreach(char c in rowFilterContent)
			{
				switch (c)
				{
					case '%':
					case '*':
					case '[':
					case ']':
						newFilter.Append(String.Format("[{0}]", c));
						break;
					default:
						newFilter.Append(c);
						break;
				}
			}
			return newFilter.ToString();
		}
		#endregion

		/// <summary>
		/// Retranslates nodes in an expression tree following a certain routine.
		/// With this method it is possible to export a whole sub-tree into the externally 
		/// supported syntax or modify node content.
		/// </summary>
		/// <param name="part">The expression element.</param>
		/// <param name="name">Name of the element that's currently being processed. For example, it could refer to a field or function name.
		/// The name parameter can also be modified.</param>
		/// <param name="argumentCount">The number of arguments in the current elements.</param>
		/// <param name="arguments">Already rendered subelements in external syntax.</param>
		/// <returns>Returns a string that contains the pre-compiled filter or part.</returns>
		public object TranslateFilterSyntax(LlExpressionPart part, ref object name, int argumentCount, object[] arguments)
		{
			// This method returns null for any part it does not translate.
			if (part == LlExpressionPart.Unknown) return null;
			// start with the basic parts
			if (part == LlExpressionPart.Boolean)
			{
				if (arguments[0] == null) return "null";
				return ((bool)arguments[0]) ? "true" : "false";
			}
			else if (part == LlExpressionPart.Text)
			{
				if (arguments[0] == null) return "null";
				// Embedded quotes are doubled, so O'Hara becomes 'O''Hara'.
				return string.Format("'{0}'", (arguments[0]).ToString().Replace("'", "''"));
			}
			else if (part == LlExpressionPart.Number)
			{
				if (arguments[0] == null) return "null";
				// The invariant culture keeps the decimal point, so 1.5 never becomes "1,5".
				return Convert.ToString(arguments[0], CultureInfo.InvariantCulture);
			}
			else if (part == LlExpressionPart.Date)
			{
				if (arguments[0] == null) return "null";
				// Row filter date literals go between # signs and are formatted invariantly, so
				// they parse independently of the current culture.
				return string.Format("#{0}#", ((DateTime)arguments[0]).ToString(CultureInfo.InvariantCulture));
			}
			else if (part == LlExpressionPart.UnaryOperatorSign)
			{
				return String.Format("(-({0}))", arguments[0]);
			}
			else if (part == LlExpressionPart.UnaryOperatorNegation)
			{
				return String.Format("(NOT ({0}))", arguments[0]);
			}
			else if (part == LlExpressionPart.BinaryOperatorAdd)
			{
				return String.Format("({0}+{1})", arguments[0], arguments[1]);
			}
			else if (part == LlExpressionPart.BinaryOperatorSubtract)
			{
				return String.Format("({0}-{1})", arguments[0], arguments[1]);
			}
			else if (part == LlExpressionPart.BinaryOperatorMultiply)
			{
				return String.Format("({0}*{1})", arguments[0], arguments[1]);
			}
			else if (part == LlExpressionPart.BinaryOperatorDivide)
			{
				return String.Format("({0}/{1})", arguments[0], arguments[1]);
			}
			else if (part == LlExpressionPart.BinaryOperatorModulo)
			{
				return String.Format("({0}%{1})", arguments[0], arguments[1]);
			}
			else if (part == LlExpressionPart.RelationXor)
			{
				// The row filter syntax has no XOR, so it is expanded into AND, OR and NOT.
				return String.Format("(({0} AND NOT {1}) OR (NOT {0} AND {1}))", arguments[0], arguments[1]);
			}
			else if (part == LlExpressionPart.RelationOr)
			{
				return String.Format("({0} OR {1})", arguments[0], arguments[1]);
			}
			else if (part == LlExpressionPart.RelationAnd)
			{
				return String.Format("({0} AND {1})", arguments[0], arguments[1]);
			}
			else if (part == LlExpressionPart.RelationEqual)
			{
				// For a multi-value argument, arguments[1] is already a comma list and equality
				// becomes IN. An empty list can match nothing, so the result is always false.
				if (!name.ToString().Equals("@ARG:MULTIVALUE"))
				{
					return String.Format("({0} = {1})", arguments[0], arguments[1]);
				}
				else
				{
					if ((string)arguments[1] != string.Empty)
						return String.Format("({0} IN ({1}))", arguments[0], (string)arguments[1]);
					else
						return "(1=0)";
				}
			}
			else if (part == LlExpressionPart.RelationNotEqual)
			{
				// With an empty list, "not in" holds for every row, so the result is always true.
				if (!name.ToString().Equals("@ARG:MULTIVALUE"))
				{
					return String.Format("({0} <> {1})", arguments[0], arguments[1]);
				}
				else
				{
					if ((string)arguments[1] != string.Empty)
						return String.Format("(NOT ({0} IN ({1})))", arguments[0], arguments[1]);
					else
						return "(1=1)";
				}
			}
			else if (part == LlExpressionPart.RelationGreaterThan)
			{
				return String.Format("({0} > {1})", arguments[0], arguments[1]);
			}
			else if (part == LlExpressionPart.RelationGreaterThanOrEqual)
			{
				return String.Format("({0} >= {1})", arguments[0], arguments[1]);
			}
			else if (part == LlExpressionPart.RelationLessThan)
			{
				return String.Format("({0} < {1})", arguments[0], arguments[1]);
			}
			else if (part == LlExpressionPart.RelationLessThanOrEqual)
			{
				return String.Format("({0} <= {1})", arguments[0], arguments[1]);
			}
			// functions
			else if (part == LlExpressionPart.Function)
			{
				switch (name.ToString().ToUpper())
				{
					case "":
						// A function with an empty name is plain grouping.
						return String.Format("({0})", arguments[0]);
					case "ISNULL":
						// not supported correctly by DataView...
						return String.Format("(CONVERT(ISNULL({0},'CMBTNULL'), 'System.String')='CMBTNULL')", arguments[0]);
					case "STARTSWITH":
						return String.Format("({0} LIKE '{1}%')", arguments[0], EscapeArgumentForRowFilter(arguments[1].ToString()));
					case "ENDSWITH":
						return String.Format("({0} LIKE '%{1}')", arguments[0], EscapeArgumentForRowFilter(arguments[1].ToString()));
					case "CONTAINS":
						return String.Format("({0} LIKE '%{1}%')", arguments[0], EscapeArgumentForRowFilter(arguments[1].ToString()));
					case "MID$":
						// Mid$(Text, Start, Length)=SubString(Input, StartIndex, Length);
						// StartIndex - One-based start position of the substring.
						long start = Convert.ToInt64(arguments[1]);
						// A negative start is left untranslated. Otherwise it is shifted by one,
						// so Mid$ start 2 becomes SUBSTRING(x,3,n).
						if (start < 0) return null;
						if (argumentCount == 3)
							return String.Format("(SUBSTRING({0},{1},{2}))", arguments[0], start + 1, arguments[2]);
						else
							return null;
					case "LEFT$":
						return String.Format("(SUBSTRING({0},1,{1}))", arguments[0], arguments[1]);
					case "LEN":
						return String.Format("(LEN({0}))", arguments[0]);
					case "EMPTY":
						// With one argument, only zero-length text counts as empty. With a second
						// argument, the text is trimmed first, so blank text also counts.
						if (argumentCount == 1)
							return String.Format("(LEN({0})=0)", arguments[0]);
						else
							return String.Format("(LEN(TRIM({0}))=0)", arguments[0]);
					case "ATRIM$":
						return String.Format("(TRIM({0}))", arguments[0]);
					case "COND":
						return String.Format("(IIF({0},{1},{2}))", arguments[0], arguments[1], arguments[2]);
					case "DATEINRANGE":
						// Both range tests include both ends.
						return String.Format("(({0} >= {1}) AND ({0} <= {2}))", arguments[0], arguments[1], arguments[2]);
					case "NUMINRANGE":
						return String.Format("(({0} >= {1}) AND ({0} <= {2}))", arguments[0], arguments[1], arguments[2]);

					default:
						return null;
				}
			}
			else if (part == LlExpressionPart.Field)
			{
				if (arguments[0] == null) return null;
				var fieldName = arguments[0].ToString();

				// Only fields of this table, written "Table.Column", are translated.
				// "Orders.Total" becomes "[Total]", and names containing '@' are left to the
				// engine.
				if (!fieldName.StartsWith(TableName + ".") || fieldName.Contains("@")) return null;
				fieldName = fieldName.Substring(TableName.Length + 1);
				return String.Format("[{0}]", fieldName);
			}

			return null;
		}


		/// <summary>
		/// Returns the result for an aggregate function.
		/// </summary>
		/// <param name="args">Arguments for executing a native aggregation. 
		/// See <see cref="ExecuteNativeAggregateFunctionArguments"/> for details.</param>
		/// <returns>The calculated aggregated value.</returns>
		public object ExecuteNativeAggregateFunction(ExecuteNativeAggregateFunctionArguments args)
		{
			string strExpression, function;

			function = args.Function.ToString();
			switch (args.Function)
			{
				// Compute names the sample standard deviation and variance STDEV and VAR.
				case NativeAggregateFunction.StdDevSamp: function = "STDEV"; break;
				case NativeAggregateFunction.VarSamp: function = "VAR"; break;
			}

			strExpression = String.Format("{0}({1})", function, args.Expression);
			
			// Compute runs over the whole underlying table with args.Filter. The view's current
			// row filter and sort are not used.
			return _dataView.Table.Compute(strExpression, args.Filter);
		}

		/// <summary>
		/// Returns <b>True</b> if the aggregate function is natively supported; otherwise <b>False</b>.
		/// </summary>
		/// <param name="function">Aggregate function.</param>
		/// <returns>A value indicating whether the function is supported or not.</returns>
		public bool SupportsNativeAggregateFunction(NativeAggregateFunction function)
		{
			// The population variants are reported as unsupported because Compute only offers the
			// sample forms.
			return (function != NativeAggregateFunction.StdDevPop && function != NativeAggregateFunction.VarPop);
		}

		/// <summary>
		/// Checks the syntax for an expression inside of aggregate functions (in <see cref="CheckNativeAggregateFunctionSyntaxArguments.Expression"/>).
		/// </summary>
		/// <param name="args">Arguments to send the syntax check method. See <see cref="CheckNativeAggregateFunctionSyntaxArguments"/> for details.</param>
		/// <returns><b>True</b> if the syntax is correct; otherwise <b>False</b>.</returns>
		public bool CheckNativeAggregateFunctionSyntax(CheckNativeAggregateFunctionSyntaxArguments args)
		{
			// Any operator after some text rejects the expression. "Price" passes, while
			// "Price*Qty" and "Qty>0" are refused.
			const string regex = @"(.+?)\s*[%+\-*/>=<!]";
			const uint NLCERR_NOT_ALLOWED = 3846;  // Math not allowed in nested functions

			if (Regex.Match(args.Expression, regex).Success)
			{
				args.ErrorId = NLCERR_NOT_ALLOWED;
				return false;
			}
			return true;
		}
		private ITableRow _cachedSchemaRow = null;

		#region ICanHandleUsedIdentifiers

		[EditorBrowsable(EditorBrowsableState.Never)]
		public void SetUsedIdentifiers(ReadOnlyCollection<string> identifiers)
		{
			// Clearing the cache makes the schema row be rebuilt with the new column subset.
			_cachedSchemaRow = null;
			_identifiersThisTable = new List<string>(identifiers);
		}
		#endregion

		#region SetOption/GetOption
		List<string> _identifiersThisTable = new List<string>();

		//SupportTableOptions
		public bool SetOption(TableOption option, object value)
		{
			if (option == TableOption.QueryIsDistinct)
			{
				// The view's visible rows are reduced to distinct rows over the used identifiers.
				// The replacement view belongs to a new table outside the manager, so later
				// filters only reach this view.
				DataTable dtNew = this._dataView.ToTable(true, this._identifiersThisTable.ToArray());
				this._dataView = dtNew.DefaultView;
				return true;
			}
			return false;
		}

		public bool GetOption(TableOption option, ref object value)
		{
			return false;
		}


		#endregion SetOption/GetOption
	}


	internal class DataRowViewWrapper : ITableRow
	{
		private DataRowView _dataRowView;

		public string TableName { get; private set; }

		public bool SupportsGetParentRow
		{
			get
			{
				return true;
			}
		}

		public ReadOnlyCollection<ITableColumn> Columns { get; private set; }

		public DataRowViewWrapper(DataRowView dataRowView, List<string> identifiers, bool useAsSchemaRow)
		{
			_dataRowView = dataRowView;
			this.TableName = dataRowView.DataView.Table.TableName;
			var columns = new List<ITableColumn>();
			foreach (DataColumn column in _dataRowView.Row.Table.Columns)
			{
				// An empty identifier list copies every column.
				if ((identifiers.Count == 0) || identifiers.Contains(column.ColumnName))
				{
					// Values are copied now, so later changes to the data row are not reflected.
					var newColumn = new DataColumnWrapper(column.ColumnName, column.DataType, _dataRowView[column.ColumnName]);
					// The schema row keeps each column's name and type but has no content.
					if (useAsSchemaRow) newColumn.Content = null;
					columns.Add(newColumn);
				}
			}
			this.Columns = columns.AsReadOnly();
		}

		public ITable GetChildTable(ITableRelation relation)
		{
			DataView childView = _dataRowView.CreateChildView(relation.RelationName);
			// The child view takes the manager's current filter for the child table, so report
			// filters set on that table also apply per parent row. This needs the row's view to
			// belong to a view manager.
			childView.RowFilter = _dataRowView.DataView.DataViewManager.DataViewSettings[childView.Table.TableName].RowFilter;
			return new DataViewWrapper(childView);
		}

		public ITableRow GetParentRow(ITableRelation relation)
		{
			DataViewManager dvm = _dataRowView.DataView.DataViewManager;
			DataView parentDataView = dvm.CreateDataView(dvm.DataSet.Tables[relation.ParentTableName]);
			
			// Both lists are in the same order. The i-th parent column is matched against this
			// row's value in the i-th child column.
			var columns = relation.ParentColumnName.Split(new char[] { '\t' });
			var secTableColumns = relation.ChildColumnName.Split(new char[] { '\t' });
			var rowFilter = string.Empty;
			int i = 0;

			foreach (var column in columns)
			{
				if (i > 0) rowFilter += " AND ";
				var val = _dataRowView[secTableColumns[i]].ToString();
				// If any key part is empty, no parent is looked up.
				if (String.IsNullOrEmpty(val)) return null;
				// Key values are compared as quoted text, with embedded quotes doubled.
				rowFilter += String.Format("([{0}]='{1}')", column, val.Replace("'", "''"));
				i++;
			}

			parentDataView.RowFilter = rowFilter;
			if (parentDataView.Count == 0) return null;
			// The parent row carries all columns, and its values are copied before the filter
			// below is reset.
			var newRow = new DataRowViewWrapper(parentDataView[0], new List<string>(), false);
			parentDataView.RowFilter = _dataRowView.DataView.DataViewManager.DataViewSettings[parentDataView.Table.TableName].RowFilter;
			return newRow;
		}
	}

	[System.Diagnostics.DebuggerDisplay("ColumnName: {ColumnName}; Content: {Content}")]
	internal class DataColumnWrapper : ITableColumn
	{
		public object Content { get; set; }
		public Type DataType { get; private set; }

		public string ColumnName { get; private set; }

		public LlFieldType FieldType
		{
			// No field type is given here; DataType carries the .NET type instead.
			get { return LlFieldType.Unknown; }
		}

		public DataColumnWrapper(string columnName, Type dataType, object content)
		{
			this.Content = content;
			this.DataType = dataType;
			this.ColumnName = columnName;
		}
	}
}
