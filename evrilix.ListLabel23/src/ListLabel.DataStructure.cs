/*
 * Supplies List & Label with what it needs from a data provider, in two groups of methods. The
 * first group supports native aggregate functions in the designer: it fills parameter
 * auto-completion from Core's field enumeration, checks function syntax and evaluates calls with a
 * hash-keyed cached result. The second group is driven by
 * PassDataStructureFromRelationalDataSource. That method either registers every provider table as
 * a root table and adds relations directly, or, when DataMember names a master table, passes that
 * table and then walks its relations recursively through DefineRelatedTables and
 * PassTableAndHierarchy. The methods share state held on Core (PassedTables, SuppressedTables,
 * RootTables, DelayedRelations, PassedRelations) and the cached table and relation collections of
 * the current provider.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Reflection;
using System.Reflection.Emit;
using System.Runtime.InteropServices;
using System.Security;
using System.Security.Cryptography;
using System.Windows.Forms;

using System.Collections.ObjectModel;

using evrilix.ListLabel23;
using evrilix.ListLabel23.DataProviders;

namespace evrilix.ListLabel23
{
   public partial class ListLabel
   {
#region Designer functions

#region Parameter auto-completion
      /// <summary>
      /// Walks Core's field enumeration for one field type through a chain of handles. Each entry
      /// name that contains no "@" is appended to values. Names are not de-duplicated, and values
      /// is only appended to, never cleared.
      /// </summary>
      void FillValuesFromFields(LlFieldType fieldType, IList values)
      {
         // These locals receive each entry through ref and are overwritten on every iteration;
         // only name is used afterwards.
         var name = string.Empty;
         var varType = string.Empty;
         IntPtr val = IntPtr.Zero;
         LlFieldType type = LlFieldType.Unknown;

         // A null handle from the first enumeration means there are no fields, so nothing is read.
         IntPtr hEnum = Core.LlEnumGetFirstField(fieldType);
         if (hEnum == IntPtr.Zero)
            return;
         do
         {
            // Fills the ref locals from the entry the current handle points at.
            Core.LlEnumGetEntry(hEnum, ref name, ref varType, ref val, ref type);

            // don't add the magic identifers
            if (!name.Contains("@"))
               values.Add(name);

            // The next handle comes from the current one, and a zero handle ends the loop, so the
            // last entry is read before the loop stops.
            hEnum = Core.LlEnumGetNextEntry(hEnum, fieldType);
         } while (hEnum != System.IntPtr.Zero);
      }

      /// <summary>
      /// The first parameter (index 0) completes with Numeric fields; every later parameter index
      /// completes with NumericText fields.
      /// </summary>
      void designerFunction_ParameterAutoCompleteNumeric(object sender, ParameterAutoCompleteEventArgs e)
      {
         int index = e.ParameterIndex;

         if (index == 0)
            FillValuesFromFields(LlFieldType.Numeric, e.Values);
         else
            FillValuesFromFields(LlFieldType.NumericText, e.Values);
      }

      /// <summary>
      /// Every parameter position gets the same NumericText field list, whatever ParameterIndex is.
      /// </summary>
      void designerFunction_ParameterAutoCompleteAllTypes(object sender, ParameterAutoCompleteEventArgs e)
      {
         FillValuesFromFields(LlFieldType.NumericText, e.Values);
      }

      /// <summary>
      /// Index 0 completes with Numeric fields; any other index completes with DateTime fields.
      /// </summary>
      void designerFunction_ParameterAutoCompleteDateNumeric(object sender, ParameterAutoCompleteEventArgs e)
      {
         int index = e.ParameterIndex;

         if (index == 0)
            FillValuesFromFields(LlFieldType.Numeric, e.Values);
         else
            FillValuesFromFields(LlFieldType.DateTime, e.Values);
      }
#endregion

      /// <summary>
      /// Validates a native aggregate call typed in the designer. The only path that sets IsValid
      /// to true needs a table name parsed from Parameter1, a table from the provider that
      /// implements both ISupportNativeAggregateFunctions and IAdvancedFiltering and supports the
      /// named function, non-null translated arguments, and a true result from the table's own
      /// syntax check.
      /// </summary>
      void designerFunction_CheckFunctionSyntax(object sender, CheckFunctionSyntaxEventArgs e)
      {
         // Starts as invalid so that every early return below reports failure without setting the
         // flag again.
         e.IsValid = false;

         try
         {
            NativeExpressionParseResult parsedParameter = Core.GetParsedNativeAggregateExpression((string)e.Parameter1);
            // A null parse result gives a null table name, which skips the block and ends at the
            // generic "function not supported" text.
            string tableName = parsedParameter == null ? null : parsedParameter.BaseTableName;

            if (tableName != null)
            {
               var dataProvider = GetDataProvider();

               // The wrapper is disposed when the block ends, including on the early returns
               // inside it; a null wrapper means the provider returned no table for that name.
               using (var disposableTable = DisposableTable.GetDisposableTable(dataProvider.GetTable(tableName)))
               {
                  if (disposableTable == null)
                  {
                     // The "%s" placeholder in the loaded text is replaced by the table name, e.g.
                     // "Orders" is inserted where "%s" appears.
                     e.ErrorText = LoadString(Strings.IDS_NATIVESQLAGGREGATES_TABLENOTFOUND_ERROR).Replace("%s", tableName);
                     return;
                  }

                  var table = disposableTable.Table as ISupportNativeAggregateFunctions;

                  // If any of the three conditions fails, control leaves the using block and falls
                  // through to the "not supported" message.
                  if (table != null && disposableTable.Table is IAdvancedFiltering && table.SupportsNativeAggregateFunction(GetNativeAggregateFunctionByName(e.FunctionName)))
                  {
                     var args = CreateNativeAggregateFunctionArguments(e) as CheckNativeAggregateFunctionSyntaxArguments;

                     // Leaves IsValid false and keeps ErrorText as it was when the arguments could
                     // not be translated.
                     if (args.TableName == null || args.Expression == null)
                        return;

                     if (table.CheckNativeAggregateFunctionSyntax(args) == false)
                     {
                        // The table's own error text wins; otherwise a non-zero ErrorId is cast to
                        // Strings and loaded. With neither, ErrorText stays unchanged.
                        if (!string.IsNullOrEmpty(args.ErrorText))
                           e.ErrorText = args.ErrorText;
                        else if (args.ErrorId != 0)
                           e.ErrorText = LoadString((Strings)args.ErrorId);

                        return;
                     }

                     e.IsValid = true;
                     return;
                  }
               }
            }
         } catch (LL_Expression_Exception ex)
         {
            // Expression parse errors from Core are shown to the user as they are, with IsValid
            // still false.
            e.ErrorText = ex.Message;
            return;
         }

         // Reached when no table name was parsed or the table lacks the required interfaces or
         // function support.
         e.ErrorText = LoadString(Strings.IDS_NATIVESQLAGGREGATES_FUNCTIONNOTSUPPORTED_ERROR);
      }

      /// <summary>
      /// Evaluates a native aggregate call during design or print. The call is reduced to a hash,
      /// and Core is asked for a result under that hash, with a delegate that can query the table.
      /// Any exception is logged and ResultValue is left untouched.
      /// </summary>
      void DesignerFunction_EvaluateFunction(object sender, EvaluateFunctionEventArgs args)
      {
         try
         {
            var arguments = CreateNativeAggregateFunctionArguments(args);
            // Identical function calls produce the same hash, so they map to the same cache entry.
            var functionHash = arguments.ComputeFunctionCallHash();

            var _result = Core.TryGetCachedNativeAggregateResult(functionHash, () => 
            {
               // The table is fetched from the provider inside the delegate and disposed right
               // after the aggregate runs.
               using (var disposableTable = DisposableTable.GetDisposableTable(GetDataProvider().GetTable(arguments.TableName)))
               {
                  return (disposableTable.Table as ISupportNativeAggregateFunctions).ExecuteNativeAggregateFunction(arguments);
               }
            }
            );

            args.ResultValue = _result;
         }
         catch (Exception ex)
         {
            // Errors are logged rather than rethrown, so a failing aggregate leaves the previous
            // ResultValue in place.
            LoggingHelper.LogExceptionDetails(ex, Logger);
         }
      }

      /// <summary>
      /// Builds the argument object used both by the syntax check and by evaluation. Parameter1
      /// gives the table name and translated expression, Parameter2 the translated filter and its
      /// values, and Parameter3 the distinct flag. The runtime type of args decides whether a
      /// check-arguments or an execute-arguments object is returned.
      /// </summary>
      [SuppressMessage("Microsoft.Maintainability", "CA1502")]
      ExecuteNativeAggregateFunctionArguments CreateNativeAggregateFunctionArguments(EvaluateFunctionEventArgs args)
      {
        ITable table = null;

         string tableName = null;
         string translatedExpression = null;
         bool distinct = false;
         string translatedFilter = null;
         object[] filterValues = null;

         // Only a first parameter containing "." is parsed as a table-qualified expression.
         // Otherwise tableName and translatedExpression stay null.
         if (args.Parameter1.ToString().Contains("."))
         {
            var parsedExpression = Core.GetParsedNativeAggregateExpression((string)args.Parameter1);


            tableName = parsedExpression.BaseTableName;
            if (tableName != null)
            {
               // Tables are cached by name in _tableCacheForTranslateFilterSyntax, so later calls
               // for the same name reuse the first instance fetched. A null from the provider is
               // cached too, and then fails the IAdvancedFiltering test below.
               if (!_tableCacheForTranslateFilterSyntax.TryGetValue(tableName, out table))
               {
                  table = GetDataProvider().GetTable(tableName);
                  _tableCacheForTranslateFilterSyntax.Add(tableName, table);
               }

               if (table is IAdvancedFiltering)
               {
                  object[] filterValuesArray;
                  // The filter values produced for the expression itself go into a local and are
                  // not passed on; only the values from Parameter2 reach the arguments.
                  translatedExpression = parsedExpression.GetTranslatedFilter(out filterValuesArray, tableName);

                  if(translatedExpression != null)
                  {
                     // Parameter2 is parsed and translated only when the expression translated.
                     // Otherwise translatedFilter and filterValues stay null and distinct stays
                     // false.
                     translatedFilter = Core.GetParsedNativeAggregateExpression((string)args.Parameter2).GetTranslatedFilter(out filterValues, tableName);

                     if(args.Parameter3 != null)
                     {
                        // Convert.ToBoolean accepts values such as true, "True" or 1 (true) and 0
                        // (false).
                        distinct = Convert.ToBoolean(args.Parameter3);
                     }
                  }
               }
            }
         }

         // The syntax-check path carries no relation value, because it runs in the designer
         // without a current print row.
         if (args is CheckFunctionSyntaxEventArgs)
         {
            return new CheckNativeAggregateFunctionSyntaxArguments(
                  GetNativeAggregateFunctionByName(args.FunctionName)
                  , tableName
                  , translatedExpression
                  , Core.LlExprGetUsedVars(args.Parameter1.ToString(), true)
                  , distinct
                  , translatedFilter
                  , filterValues
                  , (string)args.Parameter1
                  , (string)args.Parameter2);
         }
         else
         {
            string sqlRelationValue = string.Empty;
            // While printing, and only when lastId already holds text, reads the current table's
            // ID field. For a current table "Orders" the field read is "Orders.__LL__ID", and its
            // contents are also stored back into lastId.
            if (Core.IsPrinting && lastId.Length > 0)
            {
                var identifier = Core.LlPrintDbGetCurrentTable() + ".__LL__ID";
                sqlRelationValue = Core.LlGetFieldContents(identifier, false); 
                lastId = sqlRelationValue;
            }

            return new ExecuteNativeAggregateFunctionArguments(GetNativeAggregateFunctionByName(args.FunctionName)
                                                               , tableName
                                                               , translatedExpression
                                                               , Core.LlExprGetUsedVars(args.Parameter1.ToString(), true)
                                                               , distinct
                                                               , translatedFilter
                                                               , filterValues
                                                               , (string)args.Parameter1
                                                               , (string)args.Parameter2
                                                               , sqlRelationValue);
         }
      }

#endregion

#region DataSource

      /// <summary>
      /// Main entry for passing a provider's structure to Core. It first refreshes table adapters
      /// (skipped in web designer mode) and registers aggregate functions, then lets
      /// DefineDatastructure handlers take over completely. The definition itself runs inside
      /// try/finally, so the final progress notice, the new-page and new-line events and the cursor
      /// reset happen even on exceptions or the early return for a suppressed master.
      /// </summary>
      internal void PassDataStructureFromRelationalDataSource(IDataProvider dataSource, bool forDesigner)
      {
         if (!WebDesignerMode) // suppress in property editor because it is to expensive
            FillTableAdapters();

         AddNativeAggregateFunction(dataSource);

         DefineDatastructureEventArgs eNotify = new DefineDatastructureEventArgs(Core, dataSource, forDesigner);
         DefineDatastructure?.Invoke(this, eNotify);
         if (eNotify.Handled)
         {
            return;
         }

         // Filled only when a print file is pending; otherwise it stays empty, and the filters
         // that read it are skipped because they also require FileNamePendingPrint.
         List<string> usedTables = new List<string>();

         // Cached on the instance because DefineRelatedTables reads the relations later during the
         // recursive walk.
         _tablesOfCurrentProvider = dataSource.Tables;
         _relationsOfCurrentProvider = dataSource.Relations;

         string notifyText = string.Empty;

         try
         {
            Cursor.Current = Cursors.WaitCursor;
            CleanUpDataStructure();


            _originalRelationQualifiersDictionary.Clear();

            // For a pending print or export, only tables referenced by the project are collected,
            // by name or by their ID form.
            if (!string.IsNullOrEmpty(Core.FileNamePendingPrint))
            {
               // exports also must follow the CheckUsedIdentifiers logic
               System.Collections.Generic.IList<string> tablesUsedInListsAndLabels = Core.GetUsedTables();
               if (tablesUsedInListsAndLabels != null)
               {
                  // build a lookup of all table names/aliases of current dataprovider
                  // check if there are tables/aliases referenced in the list/label as well
                  // if so add it to our usedTables-Array by using the resolved/native name

                  var allAliasesForCurrentDataProvider = new List<string>();
                  foreach (ITable aliasedTable in _tablesOfCurrentProvider)
                  {
                     allAliasesForCurrentDataProvider.Add(aliasedTable.TableName);
                  }

                  // Built lazily on the first name containing "_", mapping
                  // LlUtilsIDFromOrgID(providerName) to providerName. The indexer assignment lets
                  // a later table with the same ID replace an earlier one.
                  Dictionary<string, string> idFromOrgIdLookup = new Dictionary<string, string>();

                  foreach (string refTable in tablesUsedInListsAndLabels)
                  {
                     if (allAliasesForCurrentDataProvider.Contains(refTable))
                     {
                        // simple case - direct match
                        usedTables.Add(refTable);
                     }
                     else if (refTable.Contains("_"))
                     {
                        // check for aliased tables with a "3,1,4"-id - see LlUtil_GetIDFromOrgID for details
                        if (idFromOrgIdLookup.Count == 0)
                        {
                           foreach (string aliasedTable in allAliasesForCurrentDataProvider)
                           {
                              idFromOrgIdLookup[Core.LlUtilsIDFromOrgID(aliasedTable)] = aliasedTable;
                           }
                        }

                        if (idFromOrgIdLookup.ContainsKey(refTable))
                        {
                           usedTables.Add(idFromOrgIdLookup[refTable]);
                        }
                        else
                        {
                           Logger.Warn(LogCategory.DataProvider, "Table {0} was not found in database structure", new object[]{refTable});
                        }
                     }
                     else // this should actually never happen (if used tables are compared by OnlyID)
                     {
                           Logger.Warn(LogCategory.DataProvider, "Table {0} was not found in database structure", new object[]{refTable});
                     }
                  }
               }
               else
               {
                  // no tables found in refTable - use all
                  foreach (ITable table in dataSource.Tables)
                  {
                     // With no used-table information from Core, every provider table counts as
                     // used.
                     usedTables.Add(table.TableName);
                  }
               }
            }

            // The static table is registered before any provider table.
            Core.LlDbAddTable("LLStaticTable");

            // Progress is currentRecord / recordCount * 100. With 4 tables the values are 25, 50,
            // 75 and 100, but tables skipped by the used-table check repeat the same value,
            // because currentRecord is only incremented after that check.
            double recordCount = _tablesOfCurrentProvider.Count;
            double currentRecord = 1;

            // The all-root branch runs when no DataMember is set or the options are exactly
            // DrilldownPrintJobOptions (a derived type does not match); otherwise DataMember is
            // treated as the master table.
            if (string.IsNullOrEmpty(DataMember) || (Core.Options != null && Core.Options.GetType() == typeof(DrilldownPrintJobOptions)))
            {
               // no master dataset, all datasets are root tables
               foreach (ITable table in _tablesOfCurrentProvider)
               {
                  NotifyProgressEventArgs e = new NotifyProgressEventArgs(ref notifyText, (int)((currentRecord / recordCount) * 100), NotifyProgressEventType.DataInitialization);
                  OnNotifyProgress(e);

                  // check if alias is actually used in current project (if properly set)

                  if (CheckUsedIdentifiers && !string.IsNullOrEmpty(Core.FileNamePendingPrint) && !usedTables.Contains(table.TableName))
                     continue;

                  currentRecord++;

                  // Tables passed earlier are skipped but still advance the progress counter.
                  if (Core.PassedTables.Contains(table.TableName))
                     continue;

                  AutoDefineDataItemEventArgs e2 = new AutoDefineDataItemEventArgs(table.TableName, table.TableName);
                  OnAutoDefineTable(e2);
                  if (e2.Suppress)
                  {
                     // Recording the suppressed name lets the relation loop below skip any
                     // relation that touches this table.
                     Core.SuppressedTables.Add(table.TableName);
                     continue;
                  }

                  // table wasn't suppressed
                  LlTableOptions options = GetOptionsForTable(table);
                  Core.LlDbAddTable(table.TableName, options);  
                  Core.PassedTables.Add(table.TableName);

                  // fill root table

                  if (DataBindingMode != DataBindingMode.DelayLoad)
                  {
                     // Rows are passed only for tables that appear in the used identifiers; other
                     // tables are registered without data.
                     if (Core.UsedIdentifiersContainTable(table.TableName))
                     {
                        // Row definition for root tables is serialized on _lockObject.
                        lock (_lockObject)
                        {

                           bool schemaRow = false;
                           bool schemaRowForUsage = false;
                           bool tryOld = false;

                           // A SchemaRowUsageModeAttribute on the table's type tells, by bit flags
                           // for Design and Print, whether the schema row may be used in the
                           // current mode. Only the first attribute found is read.
                           SchemaRowUsageModeAttribute[] attributes = (SchemaRowUsageModeAttribute[])table.GetType().GetCustomAttributes(typeof(SchemaRowUsageModeAttribute), true);
                           if (attributes.Length > 0)
                           {
                              if (forDesigner)
                              {
                                 schemaRowForUsage = (attributes[0].SchemaRowUsageMode & SchemaRowUsageMode.Design) == SchemaRowUsageMode.Design;
                              }
                              else
                              {
                                 schemaRowForUsage = (attributes[0].SchemaRowUsageMode & SchemaRowUsageMode.Print) == SchemaRowUsageMode.Print;
                              }
                           }

                           // When neither the property nor the attribute allows the schema row,
                           // the first real row is tried first, and tryOld prevents a second
                           // attempt later.
                           if (!UseTableSchemaForDesignMode && !schemaRowForUsage)
                           {
                              tryOld = true;
                              schemaRow = PassFirstRow(dataSource, table);
                           }

                           // Without a passed row, the schema row is used. If the table throws
                           // NotImplementedException for it, the first row is tried when it has
                           // not been tried yet; if no row is available either,
                           // LL_NoData_Exception wraps the original exception.
                           if (schemaRow == false)
                           {
                              try
                              {
                                 DefineData(dataSource, table.SchemaRow, 1);        // bei root brauch man mindesten ein db-objekt, sonst meckert LL
                              } catch (NotImplementedException ex)
                              {
                                 if (!tryOld)
                                 {
                                    schemaRow = PassFirstRow(dataSource, table);
                                 }

                                 if (schemaRow == false)
                                 {
                                    throw new LL_NoData_Exception("No data found and SchemaRow not supported by DataSource", ex);
                                 }
                              }
                           }
                        }
                     }
                  }

                  // Sort orders are added after the table and its data, and are skipped in
                  // DelayLoad mode.
                  if (DataBindingMode != DataBindingMode.DelayLoad)
                     DefineSortOrders(table);
               }

               // define relations
               if (_relationsOfCurrentProvider != null)
               {
                  foreach (ITableRelation dr in _relationsOfCurrentProvider)
                  {
                     if (!string.IsNullOrEmpty(Core.FileNamePendingPrint))
                     { // check if any of the two dummy relations exist in our USED_TABLE list
                        // With a pending print, a relation is kept only if its child table is used
                        // and, unless in DelayLoad mode, its parent table is used as well.
                        if (!(usedTables.Contains(dr.ChildTableName) && (this.DataBindingMode == DataBindingMode.DelayLoad || usedTables.Contains(dr.ParentTableName))))
                           continue;
                     }

                     // If one of the related tables is suppressed, we don't need to pass the relation at all
                     if (DataBindingMode != DataBindingMode.DelayLoad && Core.SuppressedTables.Contains(dr.ParentTableName))
                        continue;

                     if (Core.SuppressedTables.Contains(dr.ChildTableName))
                        continue;

                     AutoDefineDataItemEventArgs e2 = new AutoDefineDataItemEventArgs(string.Empty, dr.RelationName);

                     OnAutoDefineTableRelation(e2);
                     if (e2.Suppress)
                     {
                        continue;
                     }

                     // Multi-column keys are tab-separated, and every column gets the table
                     // prefix. For table "Orders" and columns "CustomerID\tRegion" the result is
                     // "Orders.CustomerID\tOrders.Region".
                     string childName = dr.ChildTableName + "." + dr.ChildColumnName.Replace("\t", "\t" + dr.ChildTableName + ".");
                     string parentName = dr.ParentTableName + "." + dr.ParentColumnName.Replace("\t", "\t" + dr.ParentTableName + ".");

                     try
                     {
                        Core.LlDbAddTableRelation(dr.ChildTableName, dr.ParentTableName, dr.RelationName, childName, parentName);
                     } catch (LL_Parameter_Exception)
                     {
                        // A parameter error from Core is rethrown as an invalid-relation exception
                        // naming the relation.
                        throw new ListLabelInvalidRelationException(dr.RelationName);
                     }
                  }
               }
            }
            else
            {
               // master dataset / master table object is defined
               ITable table = GetTableMasterInstance(dataSource, DataMember);
               // An unknown DataMember stops the whole definition with an exception.
               if (table == null)
                  throw new LL_InvalidDataMemberException(DataMember);

               AutoDefineDataItemEventArgs e = new AutoDefineDataItemEventArgs(DataMember, DataMember);

               OnAutoDefineTable(e);
               // Suppressing the master table leaves nothing else defined; the finally block still
               // runs.
               if (e.Suppress)
                  return;

               LlTableOptions options = GetOptionsForTable(table);
               Core.LlDbAddTable(DataMember, options);
               Core.PassedTables.Add(DataMember);

               // In AsVariables mode the master table is also registered as master through
               // LlDbSetMasterTable.
               if (AutoMasterMode == LlAutoMasterMode.AsVariables)
                  Core.LlDbSetMasterTable(DataMember);

               // fill master table

               if (DataBindingMode != DataBindingMode.DelayLoad)
               {
                  // The master's first row is passed at level 0 when it exists; an empty table
                  // falls back to its schema row.
                  using (IEnumerator<ITableRow> enumerator = table.Rows.GetEnumerator())
                  {
                     if (enumerator.MoveNext())
                     using (DisposableTableRow disposableRow = new DisposableTableRow(enumerator.Current))
                     {
                        DefineData(dataSource, disposableRow, 0);
                     }
                     else
                     {
                        DefineData(dataSource, table.SchemaRow, 0);
                     }
                  }

                  DefineSortOrders(table);
               }

               // define tables which are connected to master
               Core.DelayedRelations.Clear();
               // Root tables must be known before DefineRelatedTables runs, because that method
               // uses RootTables to tell 1:n from 1:1 relations.
               FillRootTables(dataSource, DataMember);
               DefineRelatedTables(dataSource, DataMember);

               // Relations gathered during the walk are added only when both ends were passed, and
               // DefineRelationIfNotExisting skips names that were already added.
               foreach (ITableRelation relation in Core.DelayedRelations)
               {
                  if (Core.PassedTables.Contains(relation.ParentTableName) && Core.PassedTables.Contains(relation.ChildTableName))
                  {
                     DefineRelationIfNotExisting(relation);
                  }
               }
            }
         }
         finally
         {
            // The final notice always reports 100 percent, even after an exception.
            NotifyProgressEventArgs e = new NotifyProgressEventArgs(ref notifyText, 100, NotifyProgressEventType.DataInitialization);
            OnNotifyProgress(e);

            OnAutoDefineNewPage(new AutoDefineNewPageEventArgs(true));
            OnAutoDefineNewLine(new AutoDefineNewLineEventArgs(true));

            Cursor.Current = Cursors.Default;
         }
      }

      /// <summary>
      /// Fetches the table again from the provider by name and passes its first row at level 1. It
      /// returns false when the enumerator is null or yields no row, so callers can fall back to
      /// the schema row.
      /// </summary>
      bool PassFirstRow(IDataProvider dataSource, ITable table)
      {
         bool success = false;

         using (var disposableTable = DisposableTable.GetDisposableTable(dataSource.GetTable(table.TableName)))
         {
            using (IEnumerator<ITableRow> enumerator = disposableTable.Rows.GetEnumerator())
            {
               if (enumerator != null && enumerator.MoveNext())
               {
                  success = true;
                  using (DisposableTableRow disposableRow = new DisposableTableRow(enumerator.Current))
                  {
                     DefineData(dataSource, disposableRow, 1);        // bei root brauch man mindesten ein db-objekt, sonst meckert LL
                  }
               }
            }
         }

         return success;
      }

      /// <summary>
      /// Defines the sort orders defined for the specified table (knowing if 'SupportsSorting' is true)
      /// </summary>
      /// <param name="table">The table to start defining from.</param>
      internal void DefineSortOrders(ITable table)
      {
         // Tables without sorting support, and tables whose SortDescriptions is null, add nothing.
         if (!table.SupportsSorting)
            return;

         ReadOnlyCollection<string> sortDescriptions = table.SortDescriptions;
         if (sortDescriptions == null)
            return;

         foreach (string sortDescription in sortDescriptions)
         {
            AutoDefineDataItemEventArgs e = new AutoDefineDataItemEventArgs(table.TableName, sortDescription);
            OnAutoDefineTableSortOrder(e);

            if (e.Suppress)
               continue;

            // Example: "Name [+]|Name ASC" gives parts "Name [+]" and "Name ASC", so sortOrderCmd
            // is "Name ASC" and no expression part exists.
            string[] sortDescriptionParts = sortDescription.Split('|');
            // The description is split on '|' as name|command|expression. With at least two parts,
            // hasSortExpression is true, and the third part, if present, is read as the expression.
            bool hasSortExpression = (sortDescriptionParts.GetUpperBound(0) > 0);

            string sortOrderName = sortDescriptionParts[0];
            string sortOrderSortCmd = string.Empty;
            string sortOrderCmd = (hasSortExpression ? sortDescriptionParts[1] : sortDescriptionParts[0]);
            // Translations are registered only in design mode, i.e. when no print file is pending.
            if (string.IsNullOrEmpty(Core.FileNamePendingPrint))
            {
               if (sortOrderCmd.EndsWith(" ASC") || (sortOrderCmd.StartsWith(" BY ") && !sortOrderCmd.EndsWith("DESC")))
               {
                  // The display column is the name minus " [+]", or else minus its last four
                  // characters. In the example above, "Name [+]" becomes "Name" with suffix "
                  // [+]".
                  sortOrderSortCmd = sortOrderName.EndsWith(" [+]") ? sortOrderName.Remove(sortOrderName.Length - " [+]".Length) : sortOrderName.Remove(sortOrderName.Length - " ASC".Length);
                  GetAndAddSortOrderTranslation(table, sortOrderSortCmd, sortOrderCmd, " [+]");
               }
               else if (sortOrderCmd.EndsWith(" DESC"))
               {
                  // Same rule for descending orders: "Price DESC" as the name loses its last five
                  // characters and becomes "Price".
                  sortOrderSortCmd = sortOrderName.EndsWith(" [-]") ? sortOrderName.Remove(sortOrderName.Length - " [-]".Length) : sortOrderName.Remove(sortOrderName.Length - " DESC".Length);
                  GetAndAddSortOrderTranslation(table, sortOrderSortCmd, sortOrderCmd, " [-]");
               }
               else if (hasSortExpression)
               {
                  // A description with a command that is neither ascending nor descending is
                  // translated under the command itself, with no suffix.
                  GetAndAddSortOrderTranslation(table, sortOrderCmd, sortOrderCmd, string.Empty);
               }
            }

            string sortOrderExpression = sortDescriptionParts.Length > 2 ? sortDescriptionParts[2] : string.Empty;
            // The registered sort order is the command part (or the single part) plus the optional
            // third-part expression.
            Core.LlDbAddTableSortOrder(table.TableName, hasSortExpression ? sortDescriptionParts[1] : sortDescriptionParts[0], sortOrderExpression);
         }
      }

      /// <summary>
      /// Registers the translation for LCID 0 first, then for each non-zero LCID found in the
      /// identifier dictionary; zero is skipped in the loop so it is not added twice.
      /// </summary>
      void GetAndAddSortOrderTranslation(ITable table, string columnName, string origSortOrderName, string orderTypeSuffix)
      {
         GetAndAddSortOrderTranslationForLCID(0, table, columnName, origSortOrderName, orderTypeSuffix);

         foreach (int uiLCID in Dictionary.Identifiers.LCIDs)
         {
            if (uiLCID != 0)
               GetAndAddSortOrderTranslationForLCID(uiLCID, table, columnName, origSortOrderName, orderTypeSuffix);
         }
      }
      
      /// <summary>
      /// Looks up "Table.Column" first. On a hit, the translated table name and one separator
      /// character are cut off; e.g. "Sales.Day" with table translation "Sales" leaves "Day".
      /// </summary>
      void GetAndAddSortOrderTranslationForLCID(int LCID, ITable table, string columnName, string origSortOrderName, string orderTypeSuffix)
      {
         // try to get column translation
         string sortOrderSortCmdTranslation = ((IQueryableTranslationList)Dictionary.Identifiers).GetItemDisplayName(table.TableName + "." + columnName, false, LCID);

         if (!string.IsNullOrEmpty(sortOrderSortCmdTranslation))
         {
            string tableTranslation = Dictionary.Tables.GetItemDisplayName(table.TableName, true, LCID);
            sortOrderSortCmdTranslation = sortOrderSortCmdTranslation.Substring(tableTranslation.Length + 1); // strip table name
         }
         else
         {
            // try again without table translation - we don't know the specific table our column belongs to (may be in a related table or subtable (year/month/quarter))
            sortOrderSortCmdTranslation = ((IQueryableTranslationList)Dictionary.Identifiers).GetItemDisplayName(columnName, true, LCID);
         }

         // The dictionary entry maps the original sort order name to the translation plus suffix,
         // e.g. "Day" + " [+]" gives "Day [+]".
         Core.LlLocAddDictionaryEntry(LCID, origSortOrderName, sortOrderSortCmdTranslation + orderTypeSuffix, LlDictionaryType.SortOrder);
      }


      /// <summary>
      /// Adds a relation at most once by name. The name goes into PassedRelations only after Core
      /// accepts the relation, so a suppressed relation is not recorded and can be offered to the
      /// event again.
      /// </summary>
      protected virtual void DefineRelationIfNotExisting(ITableRelation dr)
      {
         if (!Core.PassedRelations.Contains(dr.RelationName))
         {
            AutoDefineDataItemEventArgs e = new AutoDefineDataItemEventArgs(string.Empty, dr.RelationName);

            OnAutoDefineTableRelation(e);
            if (e.Suppress)
               return;
            string childName = dr.ChildTableName + "." + dr.ChildColumnName.Replace("\t", "\t" + dr.ChildTableName + ".");
            string parentName = dr.ParentTableName + "." + dr.ParentColumnName.Replace("\t", "\t" + dr.ParentTableName + ".");

            try
            {
               Core.LlDbAddTableRelation(dr.ChildTableName, dr.ParentTableName, dr.RelationName, childName, parentName);
            } catch (LL_Parameter_Exception)
            {
               throw new ListLabelInvalidRelationException(dr.RelationName);
            }
            Core.PassedRelations.Add(dr.RelationName);
         }
      }

      /// <summary>
      /// Replaces Core.RootTables with the child table names that DataProviderHelper collects
      /// starting from tableName.
      /// </summary>
      void FillRootTables(IDataProvider dataSource, string tableName)
      {
         List<string> rootTables = new List<string>();
         DataProviderHelper.GetChildTableNames(dataSource, tableName, ref rootTables);

         Core.RootTables.Clear();
         Core.RootTables.AddRange(rootTables);
      }

      /// <summary>
      /// Passes all table relations, which have not been created for ListLabel during <see cref="DefinePlainData"/>
      /// <paramref name="tableName"/>
      /// </summary>
      protected virtual void DefineRelatedTables(IDataProvider dataSource, string tableName)
      {
         if (_relationsOfCurrentProvider == null)
            return;

         List<ITableRelation> remaining1to1Relations = new List<ITableRelation>();

         foreach (ITableRelation dr in _relationsOfCurrentProvider)
         {
            // Relations touching a suppressed table on either side are ignored.
            if (Core.SuppressedTables.Contains(dr.ParentTableName) || Core.SuppressedTables.Contains(dr.ChildTableName))
               continue;

            if (tableName != dr.ParentTableName && tableName != dr.ChildTableName)
               continue;

            // A relation counts as 1:n when tableName is its parent and is a root table or the
            // DataMember; its child is then passed directly.
            if (tableName == dr.ParentTableName && (Core.RootTables.Contains(tableName) || tableName == DataMember))
            { // 1:n relation
               PassTableAndHierarchy(dataSource, dr, dr.ChildTableName, false);
            }
            else
            { // 1:1 relation - remember!
               // Any other relation touching tableName is deferred, so all 1:n children are
               // handled before parents reached through 1:1 relations.
               remaining1to1Relations.Add(dr);
            }
         }

         // process any remaining 1:1 relations
         foreach (ITableRelation dr in remaining1to1Relations)
         {
            // Deferred relations pass their parent table, flagged for 1:1 use unless it is a root
            // table.
            PassTableAndHierarchy(dataSource, dr, dr.ParentTableName, true);
         }
      }

      /// <summary>
      /// Passes one table reached through a relation and then recurses into its own relations.
      /// Marking the table as passed before the recursion ends cycles. The relation is queued in
      /// DelayedRelations on both branches, except after the early returns for unused or suppressed
      /// tables.
      /// </summary>
      void PassTableAndHierarchy(IDataProvider dataSource, ITableRelation relation, string tableName, bool onlyFor1To1Relations)
      {
         if (!Core.PassedTables.Contains(tableName))
         {
            // check if this table is used in the layout
            // compare also by id to support IDs: Table_0-1-2-3 (and its hashed variations)
            if (CheckUsedIdentifiers && Core.GetUsedTables() != null && !Core.GetUsedTables().Contains(tableName) &&
                Core.GetUsedTables() != null && !Core.GetUsedTables().Contains(Core.LlUtilsIDFromOrgID(tableName)))
            {
                return;
            }

            // Marked as passed before the suppression event, so a suppressed table is not offered
            // again on later visits.
            Core.PassedTables.Add(tableName);

            AutoDefineDataItemEventArgs e2 = new AutoDefineDataItemEventArgs(tableName, tableName);
            OnAutoDefineTable(e2);
            if (e2.Suppress)
            {
               Core.SuppressedTables.Add(tableName);
               return;
            }

            ITable table = GetTableMasterInstance(dataSource, tableName);

            LlTableOptions options = GetOptionsForTable(table);
            // The 1:1 flag is added only for 1:1 visits of tables that are not root tables.
            if (onlyFor1To1Relations == true && !Core.RootTables.Contains(tableName))
            {// We must only add real 1:1 relations (no 1:n and no m:n)
               options |= LlTableOptions.OnlyFor1To1Relations;
            }

            Core.LlDbAddTable(tableName, options);

            if (table == null)
               LLException.CheckReturn(-55);

            if (DataBindingMode != DataBindingMode.DelayLoad)
            {
               using (IEnumerator<ITableRow> enumerator = table.Rows.GetEnumerator())
               {
                  if (enumerator.MoveNext())
                  using (DisposableTableRow disposableRow = new DisposableTableRow(enumerator.Current))
                  {
                     // Data is passed at level 1: the first row if any, otherwise the schema row.
                     DefineData(dataSource, disposableRow, 1);   // bei master und details braucht man keinen DB-ZUGRIFF (??)
                  }
                  else
                     DefineData(dataSource, table.SchemaRow, 1);   // bei master und details braucht man keinen DB-ZUGRIFF (??)

               }

               DefineSortOrders(table);
            }

            // Recursion continues from this table's own relations.
            DefineRelatedTables(dataSource, tableName);

            Core.DelayedRelations.Add(relation);
         }
         else
         {
            Core.DelayedRelations.Add(relation);
         }
      }

      /// <summary>
      /// Returns the first provider table whose name matches exactly with ordinal string equality,
      /// or null when none matches.
      /// </summary>
      static ITable GetTableMasterInstance(IDataProvider dataSource, string tableName)
      {
         ITable tableMasterInstance = null;

         // find masterTable
         foreach (ITable currentTable in dataSource.Tables)
         {
            if (currentTable.TableName == tableName)
            {
               tableMasterInstance = currentTable;
               break;
            }
         }

         return tableMasterInstance;
      }

      /// <summary>
      /// Shortcut that uses an empty prefix and recursion level 0.
      /// </summary>
      internal void DefineData(IDataProvider dataSource, ITableRow row, int level)
      {
         DefineData(dataSource, row, level, string.Empty, 0);
      }

      /// <summary>
      /// This method accepts all possible field types and passes them to ListLabel
      /// </summary>
      /// <param name="recursionLevel">0: master table, 1: child table-level, > 1: subtables</param>
      internal void DefineData(IDataProvider dataSource, ITableRow row, int level, string prefix, int recursionLevel)
      {
         // Defaults to defining both base and parent identifiers and passes null for the two
         // remaining arguments.
         DefineData(dataSource, row, level, prefix, recursionLevel, DataDefinitionModes.BaseIdentifiers | DataDefinitionModes.ParentIdentifiers, null, null);
      }
#endregion
   }
}
