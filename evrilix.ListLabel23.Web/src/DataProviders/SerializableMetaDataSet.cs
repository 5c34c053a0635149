/*
 * Defines JSON-serializable snapshots of data-provider metadata: a relation, a base table, a
 * column and a row. Each snapshot is built in one of two ways: its wrapping constructor copies
 * values from a live ITableRelation, ITable, ITableColumn or ITableRow, or the constructor marked
 * JsonConstructor rebuilds it from JSON. A row wraps each of its source columns in a
 * SerializableBaseTableColumn. A relation records schema and cross-provider details only when the
 * source implements those interfaces. The base table is abstract, and its query and navigation
 * members throw NotImplementedException unless a subclass overrides them. Guid strings such as
 * TableGuid, DataProviderGuid, ParentTableGuid and rowGuid travel in the JSON beside the data.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using Newtonsoft.Json;
using evrilix.ListLabel23.DataProviders;
using evrilix.ListLabel23.Web.WebDesigner.Server;

namespace evrilix.ListLabel23.Web.DataProviders
{
    [EditorBrowsable(EditorBrowsableState.Never)]
    [Browsable(false)]
    [JsonObject]
    public class SerializableBaseTableRelation : ITableRelation, ISchemaProvider
    {
        /// <summary>
        /// Each property is written under a short key such as RN or PCN. Changing a key breaks
        /// reading of JSON written with the old one.
        /// </summary>
        [JsonProperty(PropertyName = "RN")]
        public string RelationName { get; set; }
        [JsonProperty(PropertyName = "PCN")]
        public string ParentColumnName { get; set; }
        [JsonProperty(PropertyName = "CCN")]
        public string ChildColumnName { get; set; }

        [JsonProperty(PropertyName = "PTN")]
        public string ParentTableName { get; set; }
        [JsonProperty(PropertyName = "CTN")]
        public string ChildTableName { get; set; }

        [JsonProperty(PropertyName = "PTS")]
        public string ParentTableSchema { get; set; }
        [JsonProperty(PropertyName = "CTS")]
        public string ChildTableSchema { get; set; }

        /// <summary>
        /// The physical names are kept apart from the logical ParentTableName and ChildTableName.
        /// They stay null unless the source relation is an ISchemaProvider.
        /// </summary>
        [JsonProperty(PropertyName = "OPTN")]
        public string PhysicalParentTableName { get; set; }
        [JsonProperty(PropertyName = "OCTN")]
        public string PhysicalChildTableName { get; set; }


        [JsonProperty(PropertyName = "CPR")]
        public bool IsCrossProviderRelation { get; set; }

        [JsonProperty(PropertyName = "SPR")]
        public bool SupportsGetParentRow { get; set; }

        /// <summary>
        /// The five basic relation fields are copied unconditionally, so relation must be non-null.
        /// </summary>
        public SerializableBaseTableRelation(ITableRelation relation)
        {
            this.RelationName = relation.RelationName;
            this.ParentColumnName = relation.ParentColumnName;
            this.ChildColumnName = relation.ChildColumnName;
            this.ParentTableName = relation.ParentTableName;
            this.ChildTableName = relation.ChildTableName;
            // For a source that is not an ISchemaProvider, the two schemas and the physical names
            // keep their null defaults.
            if (relation is ISchemaProvider)
            {
                ISchemaProvider sp = relation as ISchemaProvider;
                this.ParentTableSchema = sp.ParentTableSchema;
                this.ChildTableSchema = sp.ChildTableSchema;
                this.PhysicalParentTableName = sp.PhysicalParentTableName;
                this.PhysicalChildTableName = sp.PhysicalChildTableName;
            }
            // IsCrossProviderRelation is derived from the source's runtime type, not copied from a
            // property. It lets a deserialized plain SerializableBaseTableRelation still report
            // that it came from a cross-provider relation. Otherwise both flags stay false.
            if (relation is ICrossProviderTableRelation)
            {
                this.IsCrossProviderRelation = true;
                this.SupportsGetParentRow = (relation as ICrossProviderTableRelation).SupportsGetParentRow;
            }
        }

        /// <summary>
        /// Used by Json.NET, which then assigns each public setter from its JSON key.
        /// </summary>
        [JsonConstructor]
        public SerializableBaseTableRelation()
        {
        }
    }

    [EditorBrowsable(EditorBrowsableState.Never)]
    [Browsable(false)]
    [TableSetUsedIdentifierDelayedMode]
    [JsonObject]
    public abstract class SerializableBaseTable : ITable, IEnumerable<SerializableBaseRow>, IDisposable, IAdvancedFiltering
    {
        /// <summary>
        /// The backing fields are protected so that subclasses can set the values the get-only JSON
        /// properties expose.
        /// </summary>
        protected bool _supportsCount;
        [JsonProperty(PropertyName = "SC")]
        public bool SupportsCount { get { return _supportsCount; } }

        protected bool _supportsSorting;
        [JsonProperty(PropertyName = "SS")]
        public bool SupportsSorting { get { return _supportsSorting; } }

        protected bool _supportsAdvancedSorting;
        [JsonProperty(PropertyName = "SAS")]
        public bool SupportsAdvancedSorting { get { return _supportsAdvancedSorting; } }

        protected bool _supportsFiltering;
        [JsonProperty(PropertyName = "SF")]
        public bool SupportsFiltering { get { return _supportsFiltering; } }

        /// <summary>
        /// Unlike the other capability flags, this one has a public setter, and neither constructor
        /// here sets it.
        /// </summary>
        [JsonProperty(PropertyName = "STO")]
        public bool SupportsTableOptions { get; set; }

        protected int _count;
        [JsonProperty(PropertyName = "CO")]
        public int Count { get { return _count; } }

        protected string _tableName;
        [JsonProperty(PropertyName = "TN")]
        public string TableName { get { return _tableName; } }

        /// <summary>
        /// The rows, the live table and the enumerator are excluded from JSON by JsonIgnore and
        /// from binary serialization by NonSerialized, so only metadata is serialized.
        /// </summary>
        [JsonIgnore]
        [NonSerialized]
        protected IEnumerable<SerializableBaseRow> _rows;
        [JsonIgnore]
        public virtual IEnumerable<ITableRow> Rows { get { return _rows; } }

        protected ReadOnlyCollection<string> _sortDescriptions;
        /// <summary>
        /// Reading this throws NotImplementedException while no sort descriptions are set. The
        /// CA1065 suppression silences the analyzer rule against exceptions from property getters.
        /// The ITable constructor does not set the field, so a table built that way throws here
        /// unless a subclass fills it.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1065:DoNotRaiseExceptionsInUnexpectedLocations")]
        public virtual ReadOnlyCollection<string> SortDescriptions
        {
            get
            {
                if (_sortDescriptions == null)
                {
                    throw new NotImplementedException();
                }
                return _sortDescriptions;
            }
        }

        protected SerializableBaseRow _schemaRow;
        /// <summary>
        /// Same rule as SortDescriptions: reading this throws until _schemaRow has been assigned.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1065:DoNotRaiseExceptionsInUnexpectedLocations")]
        public virtual ITableRow SchemaRow
        {
            get
            {
                if (_schemaRow == null)
                {
                    throw new NotImplementedException();
                }
                return _schemaRow;
            }
        }

        [JsonProperty(PropertyName = "TG")]
        public string TableGuid
        {
            get;
            set;
        }

        [JsonProperty(PropertyName = "DG")]
        public string DataProviderGuid
        {
            get;
            set;
        }

        [JsonProperty(PropertyName = "ChT")]
        public bool ChildTable
        {
            get;
            set;
        }


        [JsonIgnore]
        [NonSerialized]
        protected ITable _table;
        [JsonIgnore]
        [NonSerialized]
        protected IEnumerator<ITableRow> _enumerator;

        [JsonIgnore]
        protected bool _enumeratorFinished;


        /// <summary>
        /// A null table leaves every field at its default, including a null _table.
        /// </summary>
        public SerializableBaseTable(ITable table)
        {
            if (table != null)
            {
                _table = table;

                // SupportsCount is set to false whatever the wrapped table reports. The else
                // branch therefore runs, Count is stored as 0, and table.Count is not read.
                this._supportsCount = false;
                this._supportsSorting = table.SupportsSorting;
                this._supportsAdvancedSorting = table.SupportsAdvancedSorting;
                this._supportsFiltering = table.SupportsFiltering;
                if (this._supportsCount)
                {
                    this._count = table.Count;
                }
                else
                {
                    this._count = 0;
                }
                this._tableName = table.TableName;

                // No enumerator is created up front; DisposeEnumerator and Dispose only act on one
                // that a subclass has assigned.
                _enumerator = null;
            }
        }

        [JsonConstructor]

        public SerializableBaseTable(bool supportsCount, bool supportsSorting, bool supportsAdvancedSorting, bool supportsFiltering, int count, string tableName, SerializableBaseRow schemaRow, ReadOnlyCollection<string> sortDescriptions)
        {
            _supportsCount = supportsCount;
            _supportsSorting = supportsSorting;
            _supportsAdvancedSorting = supportsAdvancedSorting;
            _supportsFiltering = supportsFiltering;
            _count = count;
            _tableName = tableName;
            _sortDescriptions = sortDescriptions;
        }

        public abstract void ApplySort(string sortDescription);

        public abstract void ApplyFilter(string filter);

        /// <summary>
        /// The explicit non-generic GetEnumerator below throws as well and does not forward to this
        /// method.
        /// </summary>
        public virtual IEnumerator<SerializableBaseRow> GetEnumerator()
        {
            throw new NotImplementedException();
        }

        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            throw new NotImplementedException();

        }
        /// <summary>
        /// Frees up the enumerator that has ben generated
        /// </summary>
        public void DisposeEnumerator()
        {
            // Clearing the field after disposal makes repeated calls do nothing.
            if (_enumerator != null)
            {
                _enumerator.Dispose();
                _enumerator = null;
            }
        }
        #region Implementation of IAdvancedFiltering

        /// <summary>
        /// Although the class declares IAdvancedFiltering, this and TranslateFilterSyntax throw
        /// unless a subclass overrides them.
        /// </summary>
        public virtual void ApplyAdvancedFilter(string filter, object[] parameters)
        {
            throw new NotImplementedException();

        }

        public virtual object TranslateFilterSyntax(LlExpressionPart part, ref object name, int argumentCount, object[] arguments)
        {
            throw new NotImplementedException();
        }

        #endregion

        #region IDisposable Members
        private bool disposed = false;
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        ~SerializableBaseTable()
        {
            // Finalizer calls Dispose(false)
            Dispose(false);
        }

        /// <summary>
        /// Only an explicit Dispose (disposing true) touches the enumerator, because from the
        /// finalizer that object may already have been finalized. disposed is set on every path, so
        /// later calls do nothing.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (!this.disposed)
            {
                if (disposing)
                {
                    // free the enumerator
                    if (_enumerator != null)
                    {
                        _enumerator.Dispose();
                    }
                }
            }
            disposed = true;

        }

        #endregion
    }


    [EditorBrowsable(EditorBrowsableState.Never)]
    [Browsable(false)]
    [JsonObject]
    public class SerializableBaseTableColumn : ITableColumn
    {
        private string _columnName;
        [JsonProperty(PropertyName = "CN")]
        public string ColumnName
        {
            get { return _columnName; }
        }

        private Type _dataType;
        /// <summary>
        /// DataType and Content go through custom converters, so their JSON form is whatever
        /// WebDesignerTypeNameJsonConverter and WebDesignerSpecialValueJsonConverter write, not
        /// Json.NET's default for Type and object.
        /// </summary>
        [JsonProperty(PropertyName = "DT")]
        [JsonConverter(typeof(WebDesignerTypeNameJsonConverter))]
        public Type DataType
        {
            get { return this._dataType; }
        }

        private object _content;
        [JsonProperty(PropertyName = "C")]
        [JsonConverter(typeof(WebDesignerSpecialValueJsonConverter))]
        public object Content
        {
            get { return this._content; }
            set
            {
                _content = value;
            }
        }

        private LlFieldType _fieldType;
        [JsonIgnore]
        [JsonProperty(PropertyName = "FT")]
        public LlFieldType FieldType
        {
            get { return _fieldType; }
        }

        /// <summary>
        /// The four values are copied as they are. A reference-type Content is shared with the
        /// source column, not cloned.
        /// </summary>
        public SerializableBaseTableColumn(ITableColumn tableColumn)
        {
            _columnName = tableColumn.ColumnName;
            _dataType = tableColumn.DataType;
            _content = tableColumn.Content;
            _fieldType = tableColumn.FieldType;
        }

        [JsonConstructor]
        public SerializableBaseTableColumn(string columnName, System.Type dataType, object content, LlFieldType fieldType)
        {
            _columnName = columnName;
            _dataType = dataType;
            _content = content;
            _fieldType = LlFieldType.Text;
        }
    }

    [EditorBrowsable(EditorBrowsableState.Never)]
    [Browsable(false)]
    [JsonObject]
    public class SerializableBaseRow : ITableRow
    {
        protected bool _supportsGetParentRow;
        [JsonProperty(PropertyName = "SPR")]
        public bool SupportsGetParentRow { get { return _supportsGetParentRow; } }

        protected string _tableName;
        [JsonProperty(PropertyName = "TN")]
        public string TableName { get { return _tableName; } }


        public virtual ITable GetChildTable(ITableRelation relation)
        {
            throw new NotImplementedException();
        }

        public virtual ITableRow GetParentRow(ITableRelation relation)
        {
            throw new NotImplementedException();
        }

        protected string _parentTableGuid;
        [JsonProperty(PropertyName = "PTG")]
        public string ParentTableGuid { get { return this._parentTableGuid; } set { this._parentTableGuid = value; } }


        protected string _rowGuid;
        /// <summary>
        /// The lower-case property name also serves as the rowGuid parameter of the
        /// JsonConstructor, and its JSON key is RG.
        /// </summary>
        [JsonProperty(PropertyName = "RG")]
        public string rowGuid { get { return this._rowGuid; } set { this._rowGuid = value; } }

        protected ReadOnlyCollection<ITableColumn> _columns;
        /// <summary>
        /// This has no JsonProperty key, so Json.NET writes it under its own name and passes it
        /// back through the constructor's columns parameter.
        /// </summary>
        public ReadOnlyCollection<ITableColumn> Columns { get { return _columns; } }


        /// <summary>
        /// Every source column is wrapped in its own snapshot, so the row keeps no reference to the
        /// live ITableRow. The two guid strings stay null.
        /// </summary>
        public SerializableBaseRow(ITableRow tableRow)
        {
            _supportsGetParentRow = tableRow.SupportsGetParentRow;
            _tableName = tableRow.TableName;
            List<ITableColumn> tmpColumns = new List<ITableColumn>();
            foreach (ITableColumn tableColumn in tableRow.Columns)
            {
                tmpColumns.Add(new SerializableBaseTableColumn(tableColumn));
            }
            _columns = tmpColumns.AsReadOnly();
        }

        [JsonConstructor]
        public SerializableBaseRow(bool supportsGetParentRow, string tableName, List<SerializableBaseTableColumn> columns, string parentTableGuid, string rowGuid)
        {
            _supportsGetParentRow = supportsGetParentRow;
            _tableName = tableName;
            _rowGuid = rowGuid;
            _parentTableGuid = parentTableGuid;
            // ConvertAll only upcasts each element to ITableColumn. A null columns list throws
            // here.
            _columns = columns.ConvertAll<ITableColumn>(o => o).AsReadOnly();
        }

        protected object ByteArrayToObject(string byteString)
        {
            return null;

        }
    }
}
