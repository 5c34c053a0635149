/*
 * Builds or extends a DbStructure from a data provider: it creates one table entry per provider
 * table, reads its columns either at once or leaves them for later, and then copies the provider's
 * relations. ExtendTableInfoWithColumns maps each column's .NET type to a column kind and adds the
 * table's sort orders. It reads the provider stored by the last extend call, so an extend call
 * must come first.
 */
namespace evrilix.ListLabel23.AdhocDesign.Utils
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using evrilix.ListLabel23.AdhocDesign.ObjectModel;
    using evrilix.ListLabel23.DataProviders;

    /// <summary>
    /// Reads tables, relations, columns and sort orders of an <see cref="IDataProvider"/> into a
    /// <see cref="DbStructure"/>.
    /// </summary>
    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class DbStructureAnalyzer : IDbStructureAnalyzer
    {
        private readonly Func<string, Exception, bool> _tableErrorHandler;
        /// <summary>
        /// Set by each ExtendDbModelFromDataProvider call and read by ExtendTableInfoWithColumns,
        /// which always works against the provider given last.
        /// </summary>
        private IDataProvider _dataProvider;

        /// <param name="tableErrorHandler">called with table name and error when a table cannot be read; <c>true</c> leaves the table out, <c>false</c> rethrows.</param>
        public DbStructureAnalyzer(Func<string, Exception, bool> tableErrorHandler)
        {
            _tableErrorHandler = tableErrorHandler;
        }

        public bool SuppressBinaryColumns { get; set; }

        public bool LazyLoadColumns { get; set; }

        /// <summary>
        /// Tables whose columns are read at once even when <see cref="LazyLoadColumns"/> is set.
        /// </summary>
        public HashSet<string> TablesWithoutLazyLoading { get; set; }

        public DbStructure ExtendDbModelFromDataProvider(DbStructure existingModel, IDataProvider dataProvider)
        {
            _dataProvider = dataProvider;
            // With a null model, a new structure bound to this analyzer is created; otherwise the
            // given model is extended and returned.
            var result = existingModel ?? new DbStructure(this);
            var tables = new List<DbTableInfo>();
            foreach (var table in dataProvider.Tables)
            {
                // A failing table is left out only when the handler returns true; with false, the
                // filter lets the exception pass up unchanged and the whole call fails.
                try
                {
                    DbTableInfo info = new DbTableInfo(table.TableName, table.TableName) { CanFilter = table.SupportsFiltering };
                    // Without lazy loading, every table gets its columns now; with it, only tables
                    // named in TablesWithoutLazyLoading do, and a null set means none.
                    if (!LazyLoadColumns || (TablesWithoutLazyLoading != null && TablesWithoutLazyLoading.Contains(table.TableName)))
                    {
                        info = ExtendTableInfoWithColumns(info);
                    }

                    tables.Add(info);
                }
                catch (Exception ex) when (_tableErrorHandler(table.TableName, ex))
                {
                }
            }

            // Tables are added in one batch after the loop, and relations are copied one to one
            // from the provider.
            result.AddTables(tables);
            var relations = new List<DbTableRelation>();
            foreach (var r in dataProvider.Relations)
            {
                relations.Add(new DbTableRelation(r.RelationName, r.ParentTableName, r.ParentColumnName, r.ChildTableName, r.ChildColumnName));
            }

            result.AddRelations(relations);
            return result;
        }

        public DbTableInfoWithColumns ExtendTableInfoWithColumns(DbTableInfo baseInfo)
        {
            var result = new DbTableInfoWithColumns(baseInfo);
            var table = _dataProvider.GetTable(baseInfo.PhysicalTableName);
            foreach (var column in table.SchemaRow.Columns)
            {
                DbColumnTypes type;
                // Nullable types are unwrapped first, so an int? column counts as Number and
                // reports System.Int32 as its type name.
                var t = Nullable.GetUnderlyingType(column.DataType) ?? column.DataType;
                // string, char and Guid give String; DateTime and DateTimeOffset give DateTime.
                // bool is tested before the primitive check because bool is itself primitive.
                // Other primitives and decimal give Number, and any other type, e.g. byte[], is
                // skipped when SuppressBinaryColumns is set and otherwise shown as String.
                if (t == typeof(string) || t == typeof(char) || t == typeof(Guid))
                    type = DbColumnTypes.String;
                else if (t == typeof(DateTime) || t == typeof(DateTimeOffset))
                    type = DbColumnTypes.DateTime;
                else if (t == typeof(bool))
                    type = DbColumnTypes.Boolean;
                else if (t.IsPrimitive || t == typeof(decimal))
                    type = DbColumnTypes.Number;
                else if (SuppressBinaryColumns)
                    continue;
                else
                    type = DbColumnTypes.String;

                // The column name serves as both names; the original data type is known only for
                // ISqlTableColumn columns and is null otherwise.
                result.Columns.Add(new DbTableColumn(column.ColumnName, column.ColumnName, type, t.FullName, (column as ISqlTableColumn)?.OriginalDataType));
            }

            // Sort descriptions are read only from tables that support sorting, and each one is
            // parsed against the logical table name.
            if (table.SupportsSorting)
            {
                foreach (var sort in table.SortDescriptions)
                {
                    result.SortDescriptors.Add(DbSortDescriptor.ParseFromInternalDescriptor(sort, baseInfo.TableName));
                }
            }

            return result;
        }
    }
}
