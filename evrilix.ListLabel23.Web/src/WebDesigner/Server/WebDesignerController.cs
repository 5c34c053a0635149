/*
 * Serves the web designer's HTTP requests for data by resolving a session's data provider and
 * handing out tables, rows and relations. Every object it hands out is kept in a per-session list
 * in MemoryCache.Default; the client receives GUIDs in the serialized wrappers and passes them
 * back as id, and later calls use that id to look the object up again. GetTables is the entry
 * point: it caches the provider under a new GUID and caches one wrapper per table tagged with that
 * GUID, so later clone, child-table and parent-row calls can reach the same provider. Reading
 * rows, filtering, sorting and aggregate calls all act on a cached SerializableServerTable
 * wrapper. GetRemoveObjectFromCache drops a single object, while GetRemoveObjectsByRequestId
 * disposes and drops the whole session list and then raises OnCloseWebdesignerDataProvider on a
 * background task.
 */
using evrilix.ListLabel23.DataProviders;
using evrilix.ListLabel23.Web.DataProviders;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Http;
using System.Reflection;
using System.Runtime.Caching;
using System.Threading.Tasks;
using System.Web;
using System.Web.Http;
using System.Web.Http.Controllers;
using System.Web.Http.ModelBinding.Binders;
using Newtonsoft.Json;
using Newtonsoft.Json.Converters;
using Newtonsoft.Json.Linq;
using System.Net.Http.Headers;

namespace evrilix.ListLabel23.Web.WebDesigner.Server
{
	/// <summary>
	/// This class supplies the requests from the webdesigner javascript
	/// </summary>
	[AuthorizeIfRequired]
	[WebDesignerControllerErrorHandling]
	[Browsable(false)]
	[EditorBrowsable(EditorBrowsableState.Never)]
	public class WebDesignerController : ApiController
	{
		static List<ErrorObjectList> _errorObjectList = new List<ErrorObjectList>();
		/// <summary>
		/// Guards every read and write of the per-session object lists, which are plain List
		/// instances shared across concurrent requests. Helpers that already hold it call
		/// GetObjectByIdFromCache, which takes it again; this works because lock is reentrant on
		/// the same thread.
		/// </summary>
		private static object _locker2 = new object();

		/// <summary>
		/// Raised from GetRemoveObjectsByRequestId, on a separate task, after a session's objects
		/// were disposed and its cache entry removed. The args carry only the requestId.
		/// </summary>
		internal static event EventHandler<CloseClientSessionEventArgs> OnCloseWebdesignerDataProvider;

		protected override void Initialize(HttpControllerContext controllerContext)
		{
			base.Initialize(controllerContext);
		}

		/// <summary>
		/// All entries live in the process-wide default cache, so they outlive this controller
		/// instance, which Web API creates per request.
		/// </summary>
		private MemoryCache DefaultCache
		{
			get
			{
				return MemoryCache.Default;
			}
		}

		/// <summary>
		/// Gets the live designer session for requestId and the current User from the client
		/// manager and returns its data source. An unknown or non-matching request ID throws before
		/// any provider is touched. Column caching is switched off before the provider is returned.
		/// </summary>
		protected IDataProvider InitializeDataProvider(string requestId)
		{
			var inst = WebDesignerConfig.ClientManager.GetClientInstance(requestId, User);
			if (inst == null)
			{
				throw new InvalidOperationException("Could not get the datasource: The specified request ID does not match a valid Web Designer session.");
			}

			DisableColumnCachingOfProvider(inst.Datasource);

			return inst.Datasource;
		}

		/// <summary>
		/// Switches column caching off for the two database provider types. For a
		/// DataProviderCollection it recurses into each child, so nested collections are handled at
		/// any depth. Any other provider type is left unchanged.
		/// </summary>
		private void DisableColumnCachingOfProvider(IDataProvider provider)
		{
			if (provider is DbCommandSetDataProvider)
			{
				(provider as DbCommandSetDataProvider).ColumnCaching = false;
			}
			else if (provider is DbConnectionDataProvider)
			{
				(provider as DbConnectionDataProvider).ColumnCaching = false;
			}
			else if (provider is DataProviderCollection)
			{
				foreach (IDataProvider childProvider in provider as DataProviderCollection)
				{
					DisableColumnCachingOfProvider(childProvider);
				}
			}
		}

		/// <summary>
		/// Clones an existing table wrapper and a new table from the master table. Both are disposable and will be removed from
		/// the cache once the client requests removal.
		/// </summary>
		[TraceInWebDesignerLog]
		public HttpResponseMessage GetTable(string requestId, string id)
		{
			var myServerTable = GetObjectByIdFromCache<SerializableServerTable>(requestId, id);

			ITable newTable = null;

			// GetMethod looks for a public method named Clone on the runtime type, and it is
			// invoked without arguments. If Clone returns something that is not an ITable, the as
			// cast turns it into null.
			var cloneMethod = myServerTable.WrappedTable.GetType().GetMethod("Clone");
			if (cloneMethod != null)
			{
				newTable = cloneMethod.Invoke(myServerTable.WrappedTable, null) as ITable;
			}
			else
			{
				// The dataprovider did not implement a cloning pattern, it seems, so the master table instance is reused.
				newTable = myServerTable.WrappedTable;
			}

			// This branch is reached both when no Clone exists and when Clone returned the same
			// instance. Applying an empty filter clears whatever filter an earlier wrapper left on
			// the shared table.
			if (myServerTable.WrappedTable == newTable)
			{
				WebDesignerConfig.Logger.Warn(LogCategory.TraceCaching, "[Caching] The dataprovider did not return a new table instance for '{1}', the master table instance is reused (table guid: {0}).", myServerTable.TableGuid, myServerTable.TableName);

				// That's the least we can do if the dataprovider does not return a new table instane on subsequent calls...
				if (newTable.SupportsFiltering)
				{
					newTable.ApplyFilter(string.Empty);
				}
			}

			// The clone gets its own GUID but keeps the source's provider GUID, so requests made
			// through it still find the same cached provider.
			SerializableServerTable wrapper = new SerializableServerTable(newTable);
			wrapper.TableGuid = Guid.NewGuid().ToString();
			wrapper.DataProviderGuid = myServerTable.DataProviderGuid;

			AddObjectToCache(requestId, wrapper.TableGuid, wrapper);

			WebDesignerConfig.Logger.Debug(LogCategory.TraceCaching, "[Caching] Created server table wrapper for '{1}' with guid '{0}'.", wrapper.TableGuid, wrapper.TableName);

			return new HttpResponseMessage(HttpStatusCode.OK) { Content = new StringContent(JsonConvert.SerializeObject(wrapper)) };
		}

		/// <summary>
		/// Answers with the schema row and the sort descriptions of the cached table id in one JSON
		/// reply, with enums written as names. If the table does not support sorting, or if
		/// SortDescriptions throws NotImplementedException, the reply holds an empty list rather
		/// than null.
		/// </summary>
		public HttpResponseMessage GetSchemaRowAndSortDescription(string requestId, string id)
		{
			SerializableServerTable table = GetObjectByIdFromCache<SerializableServerTable>(requestId, id);
			// get schema row (fieldnames, types) and sort description in a single request

			List<string> sortDescription = null;
			if (table.SupportsSorting)
			{
				try
				{
					sortDescription = table.SortDescriptions.ToList();
				}
				catch (NotImplementedException)
				{
					// May happen...
				}
			}

			// SchemaRow is cast directly, so a schema row of any other type throws
			// InvalidCastException.
			GetSchemaRowAndSortDescriptionResult result = new GetSchemaRowAndSortDescriptionResult()
			{
				SchemaRow = (SerializableServerTableRow)table.SchemaRow,
				SortDescription = sortDescription ?? new List<string>(0)
			};

			HttpResponseMessage message = new HttpResponseMessage(HttpStatusCode.OK);
			message.Content = new StringContent(JsonConvert.SerializeObject(result, new StringEnumConverter()));
			return message;
		}

		#region Cache

		/// <summary>
		/// Appends obj under objectId to the session list, creating and registering the list on
		/// first use. The check and the creation share one lock, so two concurrent first calls
		/// cannot register two lists. Duplicate objectIds are accepted, and lookups then return the
		/// first match.
		/// </summary>
		private void AddObjectToCache(string requestId, string objectId, object obj)
		{
			LlCacheObject cacheObject = new LlCacheObject(objectId, obj);

			lock (_locker2)
			{
				List<LlCacheObject> objectList = GetObjectByIdFromCache<List<LlCacheObject>>(requestId);

				if (objectList == null)
				{
					objectList = new List<LlCacheObject>();
					AddObjectListToCache(requestId, objectList);
				}

				objectList.Add(cacheObject);
			}
		}

		/// <summary>
		/// With objectId null it returns the whole session list cast to T; callers pass
		/// List&lt;LlCacheObject&gt;. Otherwise it returns the first stored object whose ObjectID
		/// equals objectId, or null when there is no match or no session. The cast is direct, so a
		/// stored object of another type throws InvalidCastException instead of yielding null.
		/// </summary>
		private T GetObjectByIdFromCache<T>(string requestId, string objectId = null) where T : class
		{
			lock (_locker2)
			{
				// For requestId "abc" the key is "abc_webdesignerprovider_objects"; every session
				// has exactly one such entry.
				object o = DefaultCache.Get(requestId + "_webdesignerprovider_objects");
				if (o == null)
				{
					return default(T);
				}
				else
				{
					if (objectId == null)
					{
						return (T)o;
					}

					object result = null;

					foreach (LlCacheObject cacheObject in o as List<LlCacheObject>)
					{
						if (cacheObject.ObjectID == objectId)
						{
							result = cacheObject.StoredObject;
							break;
						}
					}

					return (T)result;
				}
			}
		}

		/// <summary>
		/// The sliding expiration keeps a session's list alive as long as some request reads it at
		/// least once every 60 minutes, and NotRemovable stops memory pressure from evicting it.
		/// MemoryCache.Add leaves an existing entry under the same key in place.
		/// </summary>
		private void AddObjectListToCache(string requestId, List<LlCacheObject> objectList)
		{
			lock (_locker2)
			{
				DefaultCache.Add(
				   requestId + "_webdesignerprovider_objects",
				   objectList,
				   new CacheItemPolicy()
				   {
					   SlidingExpiration = TimeSpan.FromMinutes(60),
					   Priority = CacheItemPriority.NotRemovable
				   });
			}
		}

		/// <summary>
		/// Removes the first entry with objectId from the list in place and reports whether one was
		/// removed. The loop breaks right after Remove, so the list is not enumerated again after
		/// it has changed.
		/// </summary>
		private bool RemoveObjectByIdFromCache(string requestId, string objectId)
		{
			bool removed = false;

			lock (_locker2)
			{
				List<LlCacheObject> objectList = GetObjectByIdFromCache<List<LlCacheObject>>(requestId);
				foreach (LlCacheObject obj in objectList)
				{
					if (obj.ObjectID == objectId)
					{
						removed = objectList.Remove(obj);
						break;
					}
				}

				AddObjectListToCache(requestId, objectList);
			}

			return removed;
		}

		#endregion Cache

		#region Api

		/// <summary>
		/// id is a provider GUID as handed out by GetTables. secondIdentifier is the relation name
		/// passed to the provider's GetRelation.
		/// </summary>
		public HttpResponseMessage GetRelation(string requestId, string id, string secondIdentifier)
		{
			SerializableBaseTableRelation relation = new SerializableBaseTableRelation(GetDataProvider(requestId, id).GetRelation(secondIdentifier));
			return new HttpResponseMessage(HttpStatusCode.OK) { Content = new StringContent(JsonConvert.SerializeObject(relation)) };
		}

		/// <summary>
		/// Sends a null Relations collection as JSON null, while an empty collection becomes an
		/// empty array.
		/// </summary>
		[AllowCompression]
		public HttpResponseMessage GetRelations(string requestId, string id = null)
		{
			IDataProvider provider = GetDataProvider(requestId, id);

			List<SerializableBaseTableRelation> result = new List<SerializableBaseTableRelation>();

			ReadOnlyCollection<ITableRelation> llRelations = provider.Relations;

			if (llRelations == null)
			{
				result = null;
			}
			else
			{
				foreach (ITableRelation relation in llRelations)
				{
					result.Add(new SerializableBaseTableRelation(relation));
				}
			}

			return new HttpResponseMessage(HttpStatusCode.OK) { Content = new StringContent(JsonConvert.SerializeObject(result)) };
		}

		/// <summary>
		/// dataproviderCacheID is the GUID under which CreateAndCacheDataProvider stored a
		/// provider. An unknown GUID returns null.
		/// </summary>
		private IDataProvider GetDataProvider(string requestId, string dataproviderCacheID)
		{
			return GetObjectByIdFromCache<IDataProvider>(requestId, dataproviderCacheID);
		}


		/// <summary>
		/// Each call caches the provider returned at that moment under a fresh GUID, so repeated
		/// GetTables calls add one more provider entry to the session list each time.
		/// </summary>
		private string CreateAndCacheDataProvider(string requestId)
		{
			IDataProvider originalDataProvider = InitializeDataProvider(requestId);

			string dp_cacheid = System.Guid.NewGuid().ToString();
			AddObjectToCache(requestId, dp_cacheid, originalDataProvider);

			return dp_cacheid;
		}

		/// <summary>
		/// The provider is cached first and then read back by its new GUID. Each table wrapper is
		/// stamped with that GUID and cached under its own TableGuid, which the client later passes
		/// as id to row, schema and clone requests.
		/// </summary>
		[AllowCompression]
		[TraceInWebDesignerLog]
		public HttpResponseMessage GetTables(string requestId, [FromUri(BinderType = typeof(TypeConverterModelBinder))]string id = null)
		{
			string dp_cacheid = CreateAndCacheDataProvider(requestId);
			IDataProvider cloneDataProvider = GetDataProvider(requestId, dp_cacheid);

			if (cloneDataProvider != null)
			{
				List<SerializableServerTable> result = new List<SerializableServerTable>();

				foreach (ITable table in cloneDataProvider.Tables)
				{
					SerializableServerTable wrapper = new SerializableServerTable(table);
					wrapper.DataProviderGuid = dp_cacheid;
					result.Add(wrapper);
					AddObjectToCache(requestId, wrapper.TableGuid, wrapper);
				}

				return new HttpResponseMessage(HttpStatusCode.OK) { Content = new StringContent(JsonConvert.SerializeObject(result)) };
			}
			else
			{
				throw new InvalidOperationException("Invalid state: the data provider object was not found in the cache.");
			}
		}

		/// <summary>
		/// Applies the optional constraints in options to the cached wrapper in a fixed order, all
		/// before GetNextRows reads. thirdIdentifier sets the batch size: true asks for up to 10000
		/// rows, false for 1. secondIdentifier is passed through to GetNextRows unchanged.
		/// </summary>
		[HttpPost]
		[AllowCompression]
		[TraceInWebDesignerLog]
		public HttpResponseMessage GetNextRowsForTable(GetTableRowsParameters options, string requestId, string id = null, string secondIdentifier = null, bool thirdIdentifier = false)
		{
			var tableWrapper = GetObjectByIdFromCache<SerializableServerTable>(requestId, id);

			#region Process options

			if (options != null)
			{
				if (options.UsedIdentifiers != null)
				{
					tableWrapper.SetUsedIdentifiers(new ReadOnlyCollection<string>(options.UsedIdentifiers));
				}

				if (options.Filter != null)
				{
					// By respecting UsedIdentifiers and Filter, we for example respect the selection via the "search tree view don't show children with no matches" option
					tableWrapper.ApplyFilter(options.Filter);
				}

				if (options.SortDescription != null)
				{
					tableWrapper.ApplySort(options.SortDescription);
				}

				if (options.AdvancedFilterExpression != null)
				{
					tableWrapper.ApplyAdvancedFilter(options.AdvancedFilterExpression, options.AdvancedFilterParameters?.ToArray());
				}

				// A negative MaximumRecordCount leaves the option untouched, while zero is passed
				// through.
				if (options.MaximumRecordCount >= 0)
				{
					tableWrapper.SetOption(TableOption.MaximumRecordCount, options.MaximumRecordCount);
				}

				// The comparison with true means null or false sets nothing, so this method can
				// only switch the distinct option on.
				if (options.DistinctQuery == true)
				{
					tableWrapper.SetOption(TableOption.QueryIsDistinct, true);
				}
			}

			#endregion Process options

			try
			{
				var result = new HttpResponseMessage(HttpStatusCode.OK);

				result.Content = new StringContent(
					JsonConvert.SerializeObject(
						tableWrapper.GetNextRows(secondIdentifier, thirdIdentifier ? 10000 : 1),
						new StringEnumConverter()
				));

				return result;
			}
			catch (Exception ex)
			{
				// Any failure while reading rows becomes a 500 response whose body is only the
				// exception message.
				var response = Request.CreateResponse<string>(HttpStatusCode.InternalServerError, ex.Message);
				throw new HttpResponseException(response);
			}
		}

		[HttpGet]
		[TraceInWebDesignerLog]
		public bool DisposeEnumerator(string requestId, string id = null)
		{
			// Returns false when id is not found for the session and true once the wrapper's
			// enumerator is disposed. The wrapper itself stays cached.
			var tableWrapper = GetObjectByIdFromCache<SerializableServerTable>(requestId, id);
			if (tableWrapper != null)
			{
				tableWrapper.DisposeEnumerator();
				return true;
			}
			return false;
		}

		public bool GetSupportsAnyBaseTableForDataProvider(string requestId, string id = null)
		{
			// An id that resolves to no cached provider throws NullReferenceException here.
			return GetDataProvider(requestId, id).SupportsAnyBaseTable;
		}

		[TraceInWebDesignerLog]
		public bool GetRemoveObjectFromCache(string requestId, string id = null)
		{
			// Only table wrappers are disposed before removal. Providers, rows and other objects
			// are just taken out of the list. Returns false when no entry with that id existed.
			object obj = GetObjectByIdFromCache<object>(requestId, id);
			if (obj is SerializableServerTable)
			{
				var tableWrapper = obj as SerializableServerTable;
				tableWrapper.Dispose();
			}
			obj = null;
			return RemoveObjectByIdFromCache(requestId, id);
		}


		/// <summary>
		/// Allows a child table to be scrolled independently from its parent table (e.g. multiple matches for the parent row).
		/// </summary>
		[AllowCompression]
		[TraceInWebDesignerLog]
		public HttpResponseMessage GetChildTableForRelation(string requestId, string id, string secondIdentifier, string thirdIdentifier)
		{
			// Use case: When the user scrolls multiple matches for a parent row, the "UsedIdentifiers" will filter the child table accordingly. 
			// This can lead to inconsistent / problematic situations when the user e.g. scrolls back in the child table list (with partial data != the child query)

			var tableWrapper = GetObjectByIdFromCache<SerializableServerTable>(requestId, secondIdentifier);
			// secondIdentifier carries the parent table GUID, id the parent row GUID within it,
			// and thirdIdentifier the relation name. Each lookup failure is logged and thrown
			// separately, so the log shows which piece was no longer cached.
			if (tableWrapper == null)
			{
				WebDesignerConfig.Logger.Error(LogCategory.TraceCaching, "Could open child table because the required parent table was not in cache anymore.");
				throw new InvalidOperationException("Could open child table because the required parent table was not in cache anymore.");
			}

			// ChildTable calls must not request SerializableServerTableRow objects because that way the UsedIdentifiers and parent object's filters would NOT be applied!
			ITableRow parentRow = tableWrapper.GetRowById(id);
			if (parentRow == null)
			{
				WebDesignerConfig.Logger.Error(LogCategory.TraceCaching, "Could open child table because the required parent row was not in cache anymore.");
				throw new InvalidOperationException("Could open child table because the required parent row was not in cache anymore.");
			}

			// Important: Get the dataprovider instance of the parent table ...
			var dataProvider = GetDataProvider(requestId, tableWrapper.DataProviderGuid);

			if (dataProvider == null)
			{
				WebDesignerConfig.Logger.Error(LogCategory.TraceCaching, "Could open child table because the data provider was not in cache anymore!");
				throw new InvalidOperationException("Could open child table because the data provider was not in cache anymore!");
			}

			// Without this line, the child table call fails...it seems the first Relations access "sychronizes" internally somehow
			var relations = dataProvider.Relations;

			ITableRelation relation = dataProvider.GetRelation(thirdIdentifier);

			// The child wrapper is marked as a child table and shares the parent's provider GUID.
			// It is then cached under its own GUID for later row requests.
			SerializableServerTable childTable = new SerializableServerTable(parentRow.GetChildTable(relation));
			childTable.ChildTable = true;
			childTable.DataProviderGuid = tableWrapper.DataProviderGuid;

			AddObjectToCache(requestId, childTable.TableGuid, childTable);

			return new HttpResponseMessage(HttpStatusCode.OK) { Content = new StringContent(JsonConvert.SerializeObject(childTable)) };

		}


		/// <summary>
		/// Resolves the parent row of row id in table secondIdentifier over relation
		/// thirdIdentifier, then caches and returns it. If the table does not know the row, the row
		/// is searched among cached row objects. If it is still missing, the parent table's next
		/// row is used, or an empty row built from its schema. Returns null when a found row has no
		/// parent.
		/// </summary>
		[TraceInWebDesignerLog]
		public HttpResponseMessage GetParentRowForRelation(string requestId, string id, string secondIdentifier, string thirdIdentifier)
		{
			SerializableServerTable serverTable = GetObjectByIdFromCache<SerializableServerTable>(requestId, secondIdentifier);
			ITableRow row = serverTable.GetRowById(id);
			IDataProvider provider = GetDataProvider(requestId, serverTable.DataProviderGuid);
			// Relations is read before GetRelation, as in GetChildTableForRelation.
			var relations = provider.Relations;
			SerializableBaseTableRelation relation = new SerializableBaseTableRelation(provider.GetRelation(thirdIdentifier));

			SerializableServerTable parentTable = null;
			List<LlCacheObject> cacheObjects;

			// The list is copied under the lock so it can be scanned without holding the lock
			// while other requests add entries. The parent wrapper is the first cached table whose
			// TableName equals the relation's ParentTableName.
			lock (_locker2) cacheObjects = GetObjectByIdFromCache<List<LlCacheObject>>(requestId)?.ToList();
			foreach (LlCacheObject cacheObject in cacheObjects)
			{
				if (cacheObject.StoredObject is SerializableServerTable && (cacheObject.StoredObject as SerializableServerTable).TableName == relation.ParentTableName)
				{
					parentTable = (cacheObject.StoredObject as SerializableServerTable);
					break;
				}
			}

			SerializableServerTableRow parentRow = null;

			lock (_locker2) cacheObjects = GetObjectByIdFromCache<List<LlCacheObject>>(requestId)?.ToList();
			if (row == null)
			{
				foreach (LlCacheObject cacheObject in cacheObjects)
				{
					if (cacheObject.StoredObject is SerializableServerTableRow && (cacheObject.StoredObject as SerializableServerTableRow).rowGuid == id)
					{
						row = (cacheObject.StoredObject as SerializableServerTableRow);
						break;
					}
				}

				if (row == null)
				{
					// Special case:
					// no checks against an existing row guid (rowGuid is only != null if it can be found via GetRowById)
					// that means: current table is never scrolled or don't touch GetHTMLForRowType._rows.get_item

					GetRowsResponse resp = parentTable.GetNextRows(Guid.NewGuid().ToString(), 1);
					// An empty result falls back to a schema-only row instead of returning null.
					if (resp.Rows.Count > 0)
					{
						parentRow = resp.Rows[0];
					}
					else
					{
						// must be empty because otherwise the Javascript will not update the summary control with it
						parentRow = new SerializableServerTableRow(parentTable.SchemaRow);
					}
				}
				else
				{
					ITableRow foundParentRow = row.GetParentRow(relation);
					if (foundParentRow == null)
					{
						return null;
					}
					else
					{
						parentRow = new SerializableServerTableRow(foundParentRow);
					}
				}
			}
			else
			{
				ITableRow foundParentRow = row.GetParentRow(relation);
				if (foundParentRow == null)
				{
					return null;
				}
				else
				{
					parentRow = new SerializableServerTableRow(foundParentRow);
				}
			}

			// A row without a GUID gets a new one so the client can refer to it later. A row that
			// already has one keeps it and is added to the list again under that same GUID.
			string guid = string.Empty;
			if (parentRow.rowGuid == null)
			{
				guid = Guid.NewGuid().ToString();
				parentRow.rowGuid = guid;
			}
			else
			{
				guid = parentRow.rowGuid;
			}

			// A missing ParentTableGuid is set to the wrapper found by table name, which links the
			// returned row back to a cached table.
			if (parentRow.ParentTableGuid == null)
			{
				parentRow.ParentTableGuid = parentTable.TableGuid;
			}

			AddObjectToCache(requestId, guid, parentRow);

			return new HttpResponseMessage(HttpStatusCode.OK) { Content = new StringContent(JsonConvert.SerializeObject(parentRow)) };
		}

		[HttpPost]
		[Obsolete("By default we apply all table constraints in the GetNextRows request")]
		public HttpResponseMessage ApplySort(string requestId, ReadOnlyCollection<string> collection, string id)
		{
			var tableWrapper = GetObjectByIdFromCache<SerializableServerTable>(requestId, id);
			// Only a single-entry collection is applied. Zero or several entries leave the sort as
			// it was but still answer 200.
			if (collection.Count == 1)
			{
				tableWrapper.ApplySort(collection[0]);
			}

			return new HttpResponseMessage(HttpStatusCode.OK);
		}

		[Obsolete("By default we apply all table constraints in the GetNextRows request")]
		public HttpResponseMessage GetApplyFilter(string requestId, string id, string secondIdentifier)
		{
			var tableWrapper = GetObjectByIdFromCache<SerializableServerTable>(requestId, id);
			// secondIdentifier carries the filter text, which is passed as is to the cached table.
			tableWrapper.ApplyFilter(secondIdentifier);

			return new HttpResponseMessage(HttpStatusCode.OK);
		}

		[HttpPost]
		public HttpResponseMessage SetTableOption(string requestId, string id, SetTableOptionParameters args)
		{
			// The boolean result of SetOption becomes the body of a 200 response.
			bool success = GetObjectByIdFromCache<SerializableServerTable>(requestId, id).SetOption(args.Option, args.Value);
			return Request.CreateResponse(HttpStatusCode.OK, success);
		}

		[HttpPost]
		public HttpResponseMessage QueryTableOption(string requestId, string id, string secondIdentifier)
		{
			var table = GetObjectByIdFromCache<SerializableServerTable>(requestId, id);
			// secondIdentifier carries the option's integer value, so "3" becomes (TableOption)3.
			// Non-numeric text makes Int32.Parse throw FormatException.
			TableOption option = (TableOption)Int32.Parse(secondIdentifier);
			object resultObject = null;
			// GetOption fills resultObject through the ref argument, and the value is returned
			// together with the success flag.
			bool success = table.GetOption(option, ref resultObject);

			return Request.CreateResponse(HttpStatusCode.OK, new GetTableOptionResult() { ReturnValue = success, ResultObject = resultObject });
		}

		[HttpPost]
		public HttpResponseMessage CanHandleUsedIdentifiers(string requestId, ReadOnlyCollection<string> collection, string id)
		{
			var dp = GetDataProvider(requestId, id);
			// Identifiers reach the provider only when it implements ICanHandleUsedIdentifiers.
			// The call answers 200 either way.
			if (dp is ICanHandleUsedIdentifiers)
			{
				(dp as ICanHandleUsedIdentifiers).SetUsedIdentifiers(collection);
			}
			return new HttpResponseMessage(HttpStatusCode.OK);
		}

		[HttpPost]
		[Obsolete("By default we apply all table constraints in the GetNextRows request")]
		public HttpResponseMessage SetUsedIdentifiers(string requestId, ReadOnlyCollection<string> collection, string id)
		{
			var tableWrapper = GetObjectByIdFromCache<SerializableServerTable>(requestId, id);
			if (tableWrapper != null)
			{
				ICanHandleUsedIdentifiers table = tableWrapper as ICanHandleUsedIdentifiers;
				if (table != null)
				{
					table.SetUsedIdentifiers(collection);
				}
			}
			return new HttpResponseMessage(HttpStatusCode.OK);
		}

		[HttpPost]
		[Obsolete("By default we apply all table constraints in the GetNextRows request")]
		public HttpResponseMessage ApplyAdvancedFilter(string requestId, string id, object[] postData)
		{
			// postData must hold exactly two entries: the filter expression and either null or a
			// JSON array of parameter values. Any other length gets 400 with reason
			// WRONG_PARAM_COUNT.
			if (postData.Length != 2)
			{
				return new HttpResponseMessage(HttpStatusCode.BadRequest) { ReasonPhrase = "WRONG_PARAM_COUNT" };
			}

			string filterExpression = postData[0] as string;
			object[] filterParams = null;

			if (postData[1] != null)
			{
				// Each array element must be a JValue, and its underlying value becomes one filter
				// parameter.
				filterParams = (postData[1] as JArray).Cast<JValue>().Select<JValue, object>(v => v.Value).ToArray();
			}

			var tableWrapper = GetObjectByIdFromCache<SerializableServerTable>(requestId, id);

			// The filter is applied only when the wrapper implements IAdvancedFiltering; otherwise
			// nothing changes and the call still answers 200.
			if (tableWrapper != null)
			{
				IAdvancedFiltering table = tableWrapper as IAdvancedFiltering;

				if (table != null)
				{
					table.ApplyAdvancedFilter(filterExpression, filterParams);
				}
			}

			return new HttpResponseMessage(HttpStatusCode.OK);
		}

		[HttpPost]
		public object TranslateFilterSyntax(string requestId, string id, object[] postData)
		{
			var tableWrapper = GetObjectByIdFromCache<SerializableServerTable>(requestId, id);
			// postData must hold four entries: the expression part as an integer, the parameter
			// name, the argument count and the arguments as JSON array text. Any other input, or a
			// wrapper without IAdvancedFiltering, returns null.
			if (tableWrapper != null && tableWrapper is IAdvancedFiltering && postData.Length == 4)
			{
				var table = tableWrapper as IAdvancedFiltering;

				LlExpressionPart part = (LlExpressionPart)Convert.ToInt32(postData[0]);
				object parameterName = postData[1];
				int argumentCount = Convert.ToInt32(postData[2]);

				object[] filterParams = null;

				using (var reader = new JsonTextReader(new StringReader(postData[3].ToString())))
				{
					// DateParseHandling.None keeps date-like strings as strings instead of turning
					// them into DateTime values.
					reader.DateParseHandling = DateParseHandling.None;
					filterParams = JArray.Load(reader).ToObject<object[]>();
				}

				// The table may replace parameterName through the ref argument. The possibly
				// changed name is sent back together with the transformed text.
				object transform = table.TranslateFilterSyntax(part, ref parameterName, argumentCount, filterParams);

				if (transform != null)
				{
					return Request.CreateResponse(HttpStatusCode.OK, new TransformedFilterSyntaxElement(transform.ToString(), parameterName));
				}

				// transform is null here, so the client receives a null result.
				return transform;
			}

			return null;
		}

		public object GetSupportedNativeAggregateFunctions(string requestId, string id)
		{
			var tableWrapper = GetObjectByIdFromCache<SerializableServerTable>(requestId, id);
			List<SupportsNativeAggregateResult> results = new List<SupportsNativeAggregateResult>();
			// Probes every value of NativeAggregateFunction against the cached table, so the reply
			// lists each function with its support flag.
			foreach (NativeAggregateFunction function in Enum.GetValues(typeof(NativeAggregateFunction)))
			{
				results.Add(
					new SupportsNativeAggregateResult()
					{
						Function = function,
						IsSupported = tableWrapper.SupportsNativeAggregateFunction(function)
					});
			}
			return Request.CreateResponse(HttpStatusCode.OK, results);
		}

		public object ExecuteNativeAggregateFunction(string requestId, string id, SerializableExecuteNativeAggregateFunctionArguments args)
		{
			var tableWrapper = GetObjectByIdFromCache<SerializableServerTable>(requestId, id);
			// Builds the native arguments from the serialized ones, with null as the fourth
			// argument, and wraps the raw result in NativeAggregateFunctionResult before sending
			// it.
			object result = tableWrapper.ExecuteNativeAggregateFunction(new ExecuteNativeAggregateFunctionArguments(args.Function, args.TableName, args.Expression, null, args.Distinct, args.Filter, args.FilterParameters, args.Parameter1, args.Parameter2, args.CurrentId));
			result = new NativeAggregateFunctionResult(result);
			return Request.CreateResponse(HttpStatusCode.OK, result);
		}

		public HttpResponseMessage CheckNativeAggregateFunctionSyntaxArguments(string requestId, string id, SerializableExecuteNativeAggregateFunctionArguments args)
		{
			var tableWrapper = GetObjectByIdFromCache<SerializableServerTable>(requestId, id);
			CheckNativeAggregateFunctionSyntaxArguments argsNative = new CheckNativeAggregateFunctionSyntaxArguments(args.Function, args.TableName, args.Expression, null, args.Distinct, args.Filter, args.FilterParameters, args.Parameter1, args.Parameter2);
			var resultObj = new CheckNativeAggregateFunctionResult();
			resultObj.IsValid = tableWrapper.CheckNativeAggregateFunctionSyntax(argsNative);
			// ErrorText is read from argsNative after the check, which lets the table report
			// details by setting it during CheckNativeAggregateFunctionSyntax.
			resultObj.ErrorText = argsNative.ErrorText;
			return Request.CreateResponse(HttpStatusCode.OK, resultObj);
		}

		#endregion Api

		[HttpGet]
		[TraceInWebDesignerLog]
		public bool GetRemoveObjectsByRequestId(string requestId)
		{
			List<LlCacheObject> objs;
			// The session list is copied under the lock, so disposing runs on a snapshot while
			// other requests may still touch the original. A session without a list counts as
			// already removed: true is returned and the event is not raised.
			lock (_locker2) objs = GetObjectByIdFromCache<List<LlCacheObject>>(requestId)?.ToList();
			if (objs == null)
			{
				return true;
			}

			foreach (LlCacheObject cacheObject in objs)
			{
				// Every stored object that implements IDisposable is disposed, which includes
				// table wrappers and any disposable provider.
				if (cacheObject.StoredObject is IDisposable)
				{
					(cacheObject.StoredObject as IDisposable).Dispose();
				}
			}

			WebDesignerConfig.Logger.Info(LogCategory.TraceCaching, "Requested to remove designer instance " + requestId);

			DefaultCache.Remove(requestId + "_webdesignerprovider_objects");

			// Handlers run on an unawaited task, so the response does not wait for them and their
			// exceptions do not reach this request.
			new Task(() =>
			{
				if (WebDesignerController.OnCloseWebdesignerDataProvider != null)
				{
					WebDesignerController.OnCloseWebdesignerDataProvider(this, new CloseClientSessionEventArgs(requestId));
				}
			}).Start();

			return true;
		}
	}
}
