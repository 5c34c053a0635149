namespace evrilix.ListLabel23.Web.WebDesigner.Client
{
    using Newtonsoft.Json;
    using evrilix.ListLabel23.DataProviders;
    using evrilix.ListLabel23.Web.DataProviders;
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using System.ComponentModel;
    using System.Diagnostics.CodeAnalysis;
    using System.Net.Http;
    using System.Threading;

    /// <summary>
    /// A row to use as table row provider for web applications on the client side.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
    [JsonObject]
    public class SerializableClientTableRow : SerializableBaseRow
    {
        /// <summary>
        /// Gets a child from the server table row.
        /// </summary>
        /// <param name="relation">The relation to use.</param>
        /// <returns>A serialized ITable per the exact server relation specs.</returns>
        public override ITable GetChildTable(ITableRelation relation)
        {
            // Uses the static-looking Client property without a null check, unlike GetParentRow; a
            // row that was never given a client fails here rather than returning null.
            var response = Client.Get("GetChildTableForRelation", Client.DesignerInstanceID.ToString(), this.rowGuid, ParentTableGuid, relation.RelationName);
            // On success the child table gets this row's client and data provider guid, because
            // both are JsonIgnore and arrive unset after deserialization.
            if (response.Success)
            {
                var result = response.ReadFromJson<SerializableClientTable>();
                result.Client = this.Client;
                result.DataProviderGuid = this.DataProviderGuid;
                return result;
            }

            throw new ListLabelException(response.Result.ToString());
        }
        
        /// <summary>
        /// Gets the parent table row from a server if present.
        /// </summary>
        /// <param name="relation">The relation to use for finding.</param>
        /// <returns>A table row or null.</returns>
        public override ITableRow GetParentRow(ITableRelation relation)
        {
            // A row without a client, such as one built from a local ITableRow, has no server to
            // ask and reports no parent row.
            if (this.Client != null)
            {
                var response = this.Client.Get("GetParentRowForRelation", this.Client.DesignerInstanceID.ToString(), this.rowGuid, ParentTableGuid, relation.RelationName);
                SerializableClientTableRow result = null;
                // A successful response whose body deserializes to null falls through and returns
                // null, meaning there is no parent row. Only a failed response throws.
                if (response.Success)
                {
                    result = response.ReadFromJson<SerializableClientTableRow>();
                    if (result != null)
                    {
                        result.Client = this.Client;
                        result.DataProviderGuid = this.DataProviderGuid;
                        return result;
                    }
                }
                else
                {
                    throw new ListLabelException(response.Result.ToString());
                }
            }
            return null;
        }

        /// <summary>
        /// Prepares a new instance of SerializableClientTableRow.
        /// </summary>
        /// <param name="tableRow">A serializable tablerow to store content and attributes.</param>
        public SerializableClientTableRow(ITableRow tableRow) : base(tableRow)
        {
        }

        /// <summary>
        /// Gets or sets the instance of the client which is responsible for calls to the server.
        /// </summary>
        [JsonIgnore]
        internal SelratecHttpClient Client { get; set; }

        /// <summary>
        /// Gets or sets the DataProviderGuid for proper matching the server object.
        /// </summary>
        [JsonIgnore]
        public string DataProviderGuid { get; set; }

        /// <summary>
        /// Initializes a new instance of the <see cref="SerializableClientTableRow"/> class.
        /// </summary>
        /// <param name="supportsGetParentRow">Defines whether the row supports delivering parent rows.</param>
        /// <param name="tableName">The server assigned table name.</param>
        /// <param name="columns">The columns of the row.</param>
        /// <param name="parentTableGuid">The parent table guid.</param>
        /// <param name="rowGuid">The guid of the row itself.</param>
        [JsonConstructor]
        public SerializableClientTableRow(
            bool supportsGetParentRow,
            string tableName,
            
            List<SerializableBaseTableColumn> columns,
            
            string parentTableGuid,
            string rowGuid)
            :
            base(supportsGetParentRow, tableName, columns, parentTableGuid, rowGuid)
        {
            //Decode the content from the web client.
            foreach (ITableColumn col in this._columns)
            {
                // byte[] columns arrive as Base64 text in JSON and are turned back into bytes
                // here. A null content value is left as null.
                if (col.DataType == typeof(byte[]))
                {
                    if (col.Content != null)
                    {
                        ((SerializableBaseTableColumn)col).Content = System.Convert.FromBase64String(col.Content.ToString());
                    }
                }
            }
        }
	}

    /// <summary>
    /// Client implementation to use in web applications.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
    [SchemaRowUsageMode(SchemaRowUsageMode.GetOnLLQuery)]
    [JsonObject]
    public class SerializableClientTable : SerializableBaseTable, IEnumerable<SerializableBaseRow>, ISupportNativeAggregateFunctions, ICanHandleUsedIdentifiers, ISupportTableOptions
    {
        /// <summary>
        /// JsonIgnore would normally exclude these fields; NonSerialized only affects binary
        /// serialization, and Json.NET by default does not serialize private fields anyway.
        /// </summary>
        [NonSerialized]
        private SelratecHttpClient _client;

        [NonSerialized]
        private List<SerializableClientTableRow> _cachedRows = new List<SerializableClientTableRow>();

        /// <summary>
        /// Pending values are used only while CombineTableOperationsInOneRequest is true. GetRows
        /// sends them with the next row request and then resets them, so each value applies to one
        /// fetch only.
        /// </summary>
        private string _pendingSortToApply;
        private string _pendingFilterToApply;
        private string _pendingAdvancedFilterExpression;
        private object[] _pendingAdvancedFilterParameters;
        private IList<string> _pendingIdentifiersToSet;
        /// <summary>
        /// -1 means no record limit has been requested.
        /// </summary>
        private int _pendingMaximumRecordCountToApply = -1;
        private bool _pendingDistinctToSet = false;
        private List<SupportsNativeAggregateResult> _supportedNativeAggregateFunctions;

        /// <summary>
        /// Gets or sets a value indicating whether operations which require a network call to the server should be combined into one network call.
        /// Typical table operations include all GetChildTable, SetSort, SetFilter etc. operations.
        /// Note that the SerializableClientTable implementation will still need to make a call to the server for each row.
        /// </summary>
        public bool CombineTableOperationsInOneRequest { get; set; }
        
        /// <summary>
        /// Initializes a new instance of the <see cref="SerializableClientTable"/> class.
        /// </summary>
        /// <param name="table">A serializable Table implementation to populate this serializable object.</param>
        public SerializableClientTable(ITable table) : base(table)
        {
            // A source table whose SchemaRow throws NotImplementedException produces a table with
            // no schema row yet. The SchemaRow getter then loads it from the server when it is
            // first read.
            try
            {
                this._schemaRow = new SerializableClientTableRow(table.SchemaRow);
            }
            catch (NotImplementedException)
            {
            }
        }

        /// <summary>
        /// Copies the immutable properties from another instance.
        /// </summary>
        /// <param name="original">The instance to copy from.</param>
        public void CopyImmutablePropertiesFrom(SerializableClientTable original)
        {
            // The cached list of supported aggregates is shared with the original instance, not
            // copied, so the first query for it is skipped.
            this._supportedNativeAggregateFunctions = original._supportedNativeAggregateFunctions;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="SerializableClientTable"/> class.
        /// </summary>
        /// <param name="supportsCount">DefineswhEther this implementation supports the Count property.</param>
        /// <param name="supportsSorting">DefineswhEther this implementation supports standard sorting operations.</param>
        /// <param name="supportsAdvancedSorting">DefineswhEther this implementation supports advanced sorting operations.</param>
        /// <param name="supportsFiltering">DefineswhEther this implementation supports filtering.</param>
        /// <param name="count">A count of rows.</param>
        /// <param name="tableName">The server assigned table name.</param>
        /// <param name="schemaRow">A schema row delivered from the server.</param>
        /// <param name="TableGuid">A guid to identify the table on the server.</param>
        /// <param name="sortDescriptions">A collection containing sort descriptions.</param>
        [JsonConstructor]
        public SerializableClientTable(
            bool supportsCount,
            bool supportsSorting,
            bool supportsAdvancedSorting,
            bool supportsFiltering,
            int count,
            string tableName,
            SerializableBaseRow schemaRow,
            
            string TableGuid,
            ReadOnlyCollection<string> sortDescriptions
            )
            :
            base(supportsCount, supportsSorting, supportsAdvancedSorting, supportsFiltering, count, tableName, schemaRow, sortDescriptions)
        {
            this.TableGuid = TableGuid;
            // Tables built from JSON batch their operations by default, so ApplySort, ApplyFilter
            // and similar calls make no network request until rows are fetched.
            this.CombineTableOperationsInOneRequest = true;
            try
            {
                if (schemaRow != null)
                {
                    this._schemaRow = new SerializableClientTableRow(schemaRow);
                    // The rowGuid and table guid are copied over so that calls made for the schema
                    // row address the same server objects.
                    this._schemaRow.rowGuid = schemaRow.rowGuid;
                    this._schemaRow.ParentTableGuid = TableGuid;
                }
            }
            catch (NotImplementedException)
            {
            }
        }

        /// <summary>
        /// Gets all rows of an serializable table in an enumerator.
        /// </summary>
        /// <returns>A colletion of serializable rows.</returns>
        public override IEnumerator<SerializableBaseRow> GetEnumerator()
        {
            // The wrapper lets disposal tell the server to release its enumerator. Each call to
            // GetRows makes a new server-side iterator guid, so two enumerations never share a
            // cursor.
            return new SerializableClientEnumerator(GetRows().GetEnumerator(), this);
        }

        /// <summary>
        /// Gets all rows from the server.
        /// </summary>
        /// <returns>Enumerates a list of serialized rows.</returns>
        public IEnumerable<SerializableClientTableRow> GetRows()
        {
            // GetRows is an iterator method, so none of this runs, and the pending values are not
            // taken, until the first MoveNext.
            string iteratorGuid = Guid.NewGuid().ToString();

            // Loop until we really fetched all data (the server might have reached the first 500000 rows and then stop sending, we would miss rows 500001 - inf
            GetTableRowsParameters parameters = null;
            
            // The pending values are taken and cleared in one step, so a second enumeration
            // without new calls sends none of them. This includes the default record limit of -1
            // and no distinct query.
            if (this.CombineTableOperationsInOneRequest)
            {
                parameters = new GetTableRowsParameters()
                {
                    Filter = this._pendingFilterToApply,
                    SortDescription = this._pendingSortToApply,
                    UsedIdentifiers = this._pendingIdentifiersToSet,
                    AdvancedFilterExpression = this._pendingAdvancedFilterExpression,
                    AdvancedFilterParameters = this._pendingAdvancedFilterParameters,
                    MaximumRecordCount = this._pendingMaximumRecordCountToApply,
                    DistinctQuery = this._pendingDistinctToSet
                };

                this._pendingFilterToApply = null;
                this._pendingSortToApply = null;
                this._pendingIdentifiersToSet = null;
                this._pendingAdvancedFilterExpression = null;
                this._pendingAdvancedFilterParameters = null;
                this._pendingDistinctToSet = false;
                this._pendingMaximumRecordCountToApply = -1;
            }

            this._cachedRows.Clear();
            bool allRowsFetched = false;
            // The loop ends once the flag becomes true, which happens
            // when the server says no more rows may follow or sends an empty batch. The same
            // parameters and iterator guid are sent with every batch, so the server carries on
            // from where it stopped.
            while (!allRowsFetched)
            {
                var response = this._client.PostAsJson(parameters, "GetNextRowsForTable", _client.DesignerInstanceID.ToString(), TableGuid, iteratorGuid, true.ToString());

                if (response.Success)
                {
                    GetRowsResponse result = response.ReadFromJson<GetRowsResponse>();

                    foreach (var row in result.Rows)
                    {
                        row.Client = this._client;
                        row.DataProviderGuid = this.DataProviderGuid;
                    }
                    // Only the current batch is held in memory; rows are yielded, and then the
                    // list is cleared before the next request.
                    this._cachedRows = result.Rows;

                    if (!result.MightHaveMoreRows || result.Rows.Count == 0)
                    {
                        allRowsFetched = true;
                    }
                }
                else
                {
                    LoggingHelper.LlCoreDebugOutputLogger.Error(LogCategory.TableAccess, "Server connection error ({0}): {1}", response.StatusCode.ToString(), response.Result);
                    // The status code is logged together with the response body, but only the
                    // status code is put into the thrown message.
                    throw new Exception("Server connection error (" + response.StatusCode + ")");
                }
                
                foreach (var row in this._cachedRows)
                {
                    yield return row;
                }

                this._cachedRows.Clear();
            }

            // This runs only if the caller enumerates to the end. A child table is then marked as
            // deleted and freed on the server on a thread-pool thread, and it cannot be enumerated
            // again afterwards. Breaking out of the loop early skips this step.
            if (this.ChildTable)
            {
                this.DeletedOnServer = true;
                ThreadPool.QueueUserWorkItem(new WaitCallback(this.RemoveObjectFromCache));
            }
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return this.GetEnumerator();
        }

        /// <inheritdoc />
        [JsonProperty(PropertyName = "R")]
        public override IEnumerable<ITableRow> Rows
        {
            get
            {
                // The table is its own row sequence, so every enumeration of Rows calls the server
                // again.
                return this;
            }
        }
        
        /// <inheritdoc />
        [JsonProperty(PropertyName = "SD")]
        [SuppressMessage("Microsoft.Design", "CA1065:DoNotRaiseExceptionsInUnexpectedLocations")]
        public override ReadOnlyCollection<string> SortDescriptions
        {
            get
            {
                if (this._sortDescriptions == null)
                {
                    // Both the schema row and the sort descriptions come from one request.
                    // Whichever getter is read first fills in both values.
                    this.GetSchemaRowAndSortDescription();
                }

                return this._sortDescriptions;
            }
        }

        /// <summary>
        /// Retrieves the schema row and the sort descriptions from the server.
        /// </summary>
        private void GetSchemaRowAndSortDescription()
        {
            SelratecHttpResponse response = null;
            // This overload passes the connection address and controller name explicitly, unlike
            // the shorter Get calls used elsewhere.
            response = Client.Get(Client.ConnectionIp, Client.ControllerName, "GetSchemaRowAndSortDescription", this.Client.DesignerInstanceID.ToString(), TableGuid);

            if (!response.Success)
            {
                throw new ListLabelException(response.Result.ToString());
            }

            var result = response.ReadFromJson<GetSchemaRowAndSortDescriptionResult>();
            this._schemaRow = result.SchemaRow;

            // A null SortDescription list from the server makes the ReadOnlyCollection constructor
            // throw ArgumentNullException.
            this._sortDescriptions = new ReadOnlyCollection<string>(result.SortDescription);
        }

        /// <inheritdoc />
        [SuppressMessage("Microsoft.Design", "CA1065:DoNotRaiseExceptionsInUnexpectedLocations")]
        public override ITableRow SchemaRow
        {
            get
            {
                if (_schemaRow == null)
                {
                    this.GetSchemaRowAndSortDescription();
                }

                return this._schemaRow;
            }
        }

        /// <inheritdoc />
        public bool DeletedOnServer { get; set; }

        /// <inheritdoc />
        internal SelratecHttpClient Client
        {
            get
            {
                return _client;
            }

            set
            {
                this._client = value;
            }
        }

        /// <inheritdoc />
        public override void ApplySort(string sortDescription)
        {
            // When batching, only the last sort set before fetching is sent; earlier calls are
            // overwritten.
            if (this.CombineTableOperationsInOneRequest)
            {
                this._pendingSortToApply = sortDescription;
                return;
            }
            var response = _client.PostAsJson(new List<string> { sortDescription }.AsReadOnly(), this._client.ConnectionIp, this._client.ControllerName, "ApplySort", this._client.DesignerInstanceID.ToString(), TableGuid);
            if (!response.Success)
            {
                throw new ListLabelException(response.Result.ToString());
            }
        }

        /// <inheritdoc />
        public override void ApplyFilter(string filter)
        {
            if (this.CombineTableOperationsInOneRequest)
            {
                this._pendingFilterToApply = filter;
                return;
            }

            // The filter travels as part of a GET request, not in a POST body.
            SelratecHttpResponse response = _client.Get("GetApplyFilter", _client.DesignerInstanceID.ToString(), TableGuid, filter);
            if (!response.Success)
            {
                throw new ListLabelException(response.Result.ToString());
            }
        }

        /// <inheritdoc />
        public override void ApplyAdvancedFilter(string filter, object[] parameters)
        {
            if (this.CombineTableOperationsInOneRequest)
            {
                this._pendingAdvancedFilterExpression = filter;
                this._pendingAdvancedFilterParameters = parameters;
                return;
            }
            // The arguments are posted as a two-element array: the filter first, then its
            // parameter array.
            object[] arguments = new object[] { filter, parameters };
            SelratecHttpResponse response = this._client.PostAsJson(arguments, this._client.ConnectionIp, this._client.ControllerName, "ApplyAdvancedFilter", this._client.DesignerInstanceID.ToString(), TableGuid);
            if (!response.Success)
            {
                throw new ListLabelException(response.Result.ToString());
            }
        }

        /// <inheritdoc />
        public override object TranslateFilterSyntax(LlExpressionPart part, ref object name, int argumentCount, object[] arguments)
        {
            // Sent right away, even when batching, because the translated name and value are
            // needed at once.
            object[] serializableArgument = new object[] { part, name, argumentCount, arguments };
            var response = this._client.PostAsJson(serializableArgument, this._client.ConnectionIp, this._client.ControllerName, "TranslateFilterSyntax", this._client.DesignerInstanceID.ToString(), TableGuid);
            if (response.Success)
            {
                TransformedFilterSyntaxElement result = response.ReadFromJson<TransformedFilterSyntaxElement>();

                if (result == null)
                {
                    return null;
                }

                // The server may rename the parameter; the new name is passed back through the ref
                // argument.
                name = result.AssignedParameterName;
                return result.Value;
            }

            throw new ListLabelException(response.Result.ToString());
        }

        /// <inheritdoc />
        public object ExecuteNativeAggregateFunction(ExecuteNativeAggregateFunctionArguments args)
        {
            var response = _client.PostAsJson(args, _client.ConnectionIp, _client.ControllerName, "ExecuteNativeAggregateFunction", _client.DesignerInstanceID.ToString(), TableGuid);
            if (response.Success)
            {
                return response.ReadFromJson<NativeAggregateFunctionResult>().GetValue();
            }

            throw new ListLabelException(response.Result.ToString());
        }

        /// <inheritdoc />
        public bool CheckNativeAggregateFunctionSyntax(CheckNativeAggregateFunctionSyntaxArguments args)
        {
            // A failed request reports the syntax as invalid and leaves ErrorText unchanged
            // instead of throwing.
            var response = _client.PostAsJson(args, _client.ConnectionIp, _client.ControllerName, "CheckNativeAggregateFunctionSyntaxArguments", _client.DesignerInstanceID.ToString(), TableGuid);
            if (response.Success)
            {
                var result = response.ReadFromJson<CheckNativeAggregateFunctionResult>();
                args.ErrorText = result.ErrorText;
                return result.IsValid;
            }

            return false;
        }

        /// <inheritdoc />
        public bool SupportsNativeAggregateFunction(NativeAggregateFunction function)
        {
            // The list is assigned before the request is made. If the request throws, the empty
            // list stays cached and every later query answers false without asking the server
            // again.
            if (this._supportedNativeAggregateFunctions == null)
            {
                this._supportedNativeAggregateFunctions = new List<SupportsNativeAggregateResult>();
                var response = this._client.Get("GetSupportedNativeAggregateFunctions", _client.DesignerInstanceID.ToString(), TableGuid);
                if (response.Success)
                {
                    this._supportedNativeAggregateFunctions.AddRange(response.ReadFromJson<List<SupportsNativeAggregateResult>>());
                }
                else
                {
                    throw new ListLabelException(response.Result.ToString());
                }
            }

            var supportsNativeAggregateResult = this._supportedNativeAggregateFunctions.Find(delegate (SupportsNativeAggregateResult t) { return t.Function == function; });

            if (supportsNativeAggregateResult != null)
            {
                return supportsNativeAggregateResult.IsSupported;
            }

            return false;
        }

        /// <inheritdoc />
        public void SetUsedIdentifiers(ReadOnlyCollection<string> identifiers)
        {
            if (this.CombineTableOperationsInOneRequest)
            {
                this._pendingIdentifiersToSet = identifiers;
                return;
            }

            var response = _client.PostAsJson(identifiers, this._client.ConnectionIp, this._client.ControllerName, "SetUsedIdentifiers", this._client.DesignerInstanceID.ToString(), TableGuid);
            if (!response.Success)
            {
                throw new ListLabelException(response.Result.ToString());
            }
        }

        /// <inheritdoc />
        public bool SetOption(TableOption option, object value)
        {
            if (!SupportsTableOptions)
            {
                return false;
            }

            // When batching, the record limit and the distinct option are stored locally and
            // reported as applied. The cast throws if value is not a boxed int. Distinct is set to
            // true whatever value is passed.
            if (option == TableOption.MaximumRecordCount && this.CombineTableOperationsInOneRequest)
            {
                _pendingMaximumRecordCountToApply = (int)value;
                return true;
            }
            if (option == TableOption.QueryIsDistinct && this.CombineTableOperationsInOneRequest)
            {
                _pendingDistinctToSet = true;
                return true;
            }

            // AS JSON
            var response = _client.PostAsJson(new SetTableOptionParameters() { Option = option, Value = value }, _client.ConnectionIp, _client.ControllerName, "SetTableOption", _client.DesignerInstanceID.ToString(), TableGuid);
            if (!response.Success)
            {
                throw new ListLabelException(response.Result.ToString());
            }

            return response.ReadAs<bool>();
        }

        /// <inheritdoc />
        public bool GetOption(TableOption option, ref object value)
        {
            if (!SupportsTableOptions)
            {
                return false;
            }

            // AS JSON
            var response = _client.PostAsJson(new SetTableOptionParameters() { Option = option, Value = value }, _client.ConnectionIp, _client.ControllerName, "QueryTableOption", _client.DesignerInstanceID.ToString(), TableGuid);
            if (!response.Success)
            {
                throw new ListLabelException(response.Result.ToString());
            }
            // The option's value from the server is returned through the ref argument; the return
            // value tells whether the option is supported.
            var result = response.ReadFromJson<GetTableOptionResult>();

            value = result.ResultObject;
            return result.ReturnValue;
        }

        private void RemoveObjectFromCache(object state)
        {
            // Runs on a thread-pool thread; the response is not checked, so a failure here goes
            // unreported.
            var response = _client.Get("GetRemoveObjectFromCache", _client.DesignerInstanceID.ToString(), TableGuid);
        }
    }

    /// <summary>
    /// A serialized enumerator to use on the client side for web access.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
    public class SerializableClientEnumerator : IEnumerator<SerializableBaseRow>
    {
        private IEnumerator<SerializableBaseRow> _enumerator;
        private SerializableClientTable _table;

        /// <summary>
        /// Initializes a new instance of the <see cref="SerializableClientEnumerator"/> class.
        /// </summary>
        /// <param name="enumerator">The native enumerator delivering the data.</param>
        /// <param name="table">The underlying parent table.</param>
        public SerializableClientEnumerator(IEnumerator<SerializableBaseRow> enumerator, SerializableClientTable table)
        {
            this._enumerator = enumerator;
            this._table = table;
        }

        /// <inheritdoc />
        public void Reset()
        {
            this._enumerator.Reset();
        }

        /// <inheritdoc />
        public bool MoveNext()
        {
            return this._enumerator.MoveNext();
        }

        /// <inheritdoc />
        object IEnumerator.Current
        {
            get
            {
                return this._enumerator.Current;
            }
        }

        /// <inheritdoc />
        public SerializableBaseRow Current
        {
            get
            {
                // The null check here is not applied to the non-generic Current.
                return this._enumerator == null ? null : this._enumerator.Current;
            }
        }

        private bool disposed = false;

        /// <inheritdoc />
        public void Dispose()
        {
            Dispose(true);
            System.GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Finalizer for this instance to dispose.
        /// </summary>
        ~SerializableClientEnumerator()
        {
            Dispose(false);
        }

        /// <summary>
        /// Dispose to release resources - here pointer to server's enumerator
        /// </summary>
        /// <param name="disposing">Defines whether this call is delivered within finalizer or a typical call.</param>
        protected virtual void Dispose(bool disposing)
        {
            if (!this.disposed)
            {
                // No call is made from the finalizer, since disposing is false there, or when the
                // table has already been released on the server. A failed response is logged but
                // does not throw.
                if (disposing && !this._table.DeletedOnServer)
                {
                    var response = this._table.Client.Get("DisposeEnumerator", _table.Client.DesignerInstanceID.ToString(), _table.TableGuid);

                    if (response.Success)
                    {
                        response.ReadFromJson<string>();
                    }
                    else
                    {
                        LoggingHelper.LlCoreDebugOutputLogger.Error(LogCategory.TableAccess, "Unsuccessful Response of DisposeEnumerator ({0}): {1}", response.StatusCode.ToString(), response.Result);
                    }
                }
            }
            // Set outside the check, so the server is contacted at most once per enumerator.
            this.disposed = true;
        }
    }

    /// <summary>
    /// Response type for Rows Enumeration of SerializableClientTable
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
    public class GetRowsResponse
    {
        /// <summary>
        /// Gets or sets the rows returned from the server.
        /// </summary>
        public List<SerializableClientTableRow> Rows { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether there are more rows. This will be true if the first
        /// 500000 rows have been retrieved but there are more rows.
        /// </summary>
        public bool MightHaveMoreRows { get; set; }
    }

    /// <summary>
    /// A result type to store the output of the server's call to GetSchemaRowAndSortDescription.
    /// </summary>
    [JsonObject]
    [EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
    public class GetSchemaRowAndSortDescriptionResult
    {
        /// <summary>
        /// Gets or sets the schema row.
        /// </summary>
        public SerializableClientTableRow SchemaRow { get; set; }

        /// <summary>
        /// Gets or sets the sort descriptions.
        /// </summary>
        public List<string> SortDescription { get; set; }
    }
}
