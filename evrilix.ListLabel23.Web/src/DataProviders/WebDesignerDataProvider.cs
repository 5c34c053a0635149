/*
 * Implements a data provider for the web designer's client side that holds no data of its own.
 * Each table, relation and capability query becomes an HTTP request through SelratecHttpClient,
 * and the JSON reply is read into the serializable table and relation types. Tables are fetched on
 * first access, which also records the remote data provider's guid. Relations, used-identifier
 * updates and the base-table query are later addressed with that guid. Relations are fetched once,
 * and cross-provider ones are wrapped so they resolve through this provider. Disposing asks the
 * server to drop the objects kept for the designer instance.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using evrilix.ListLabel23.DataProviders;
using evrilix.ListLabel23.Web.WebDesigner.Client;

namespace evrilix.ListLabel23.Web.DataProviders
{
    /// <summary>
    /// This class is inteded to be used internally only. Its members are not intended to be used directly by you.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    [Browsable(false)]
    [DataProviderThreadSafeness(DataProviderThreadSafeness = DataProviderThreadSafeness.None)]
    public sealed class WebDesignerDataProvider : IDataProvider, ICanHandleUsedIdentifiers, IDisposable, ICrossRelationProvider
    {
        /// <summary>
        /// Rebuilds a cross-provider relation from its JSON snapshot, with this provider as both
        /// parent and child provider. It answers ISchemaProvider from the snapshot's stored schemas
        /// and physical names.
        /// </summary>
        private class RemoteCrossDataproviderRelation : CrossProviderTableRelation, ISchemaProvider
        {
            readonly SerializableBaseTableRelation _baseRelation;

            public RemoteCrossDataproviderRelation(IDataProvider remoteDataProvider, SerializableBaseTableRelation baseRelation)
            {
                _baseRelation = baseRelation;
                this.Init(baseRelation.RelationName, remoteDataProvider, baseRelation.ParentTableName, baseRelation.ParentColumnName, remoteDataProvider, baseRelation.ChildTableName, baseRelation.ChildColumnName, baseRelation.SupportsGetParentRow);
            }

            string ISchemaProvider.ChildTableSchema { get { return _baseRelation.ChildTableSchema; } }
            string ISchemaProvider.ParentTableSchema { get { return _baseRelation.ParentTableSchema; } }
            string ISchemaProvider.PhysicalChildTableName { get { return _baseRelation.PhysicalChildTableName; } }
            string ISchemaProvider.PhysicalParentTableName { get { return _baseRelation.PhysicalParentTableName; } }
        }

        //REST variables
        SelratecHttpClient _httpClient;
        /// <summary>
        /// The provider id sent with GetTables. When none was requested it is empty, and
        /// GetMultipleItems then sends the request without an id segment.
        /// </summary>
        string _requestedDataProviderID;
        /// <summary>
        /// Stays null until Relations is read. Until then GetRelation returns null,
        /// IsCrossRelationIdentifier returns false and NotifyTableUsedIdentifiersChanged does
        /// nothing.
        /// </summary>
        List<ITableRelation> _relations;
        List<ITable> _tables;
        /// <summary>
        /// Taken from the first fetched table with a non-empty DataProviderGuid; it is null until
        /// Tables has loaded.
        /// </summary>
        string _dataProviderGuid; //if we're supporting xRelations we need to  know the remote dataprovider

        // this flags should ensure that relations are only requested one time
        bool relationsCalled = false;

        public string connectionIp
        {
            get
            {
                return _httpClient.ConnectionIp;
            }
        }

        /// <summary>
        /// This same client is assigned to every fetched table through its Client property.
        /// </summary>
        internal SelratecHttpClient Client
        {
            get
            {
                return _httpClient;
            }
        }

        /// <summary>
        /// This method is intended to be used internally only. Its members are not intended to be used directly by you.
        /// </summary>
        public WebDesignerDataProvider(SelratecHttpClient httpClient, string connectionIp, string controllerName, string dataProviderID = null)
        {
            // controllerName must be non-null. A missing trailing slash is added: "Data" becomes
            // "Data/", while "Data/" is kept. The shared client's ConnectionIp and ControllerName
            // are overwritten, so all later requests through that client use them.
            if (!controllerName.EndsWith("/"))
            {
                controllerName = controllerName + "/";
            }
            _httpClient = httpClient;
            _httpClient.ConnectionIp = connectionIp;
            _httpClient.ControllerName = controllerName;
            if (!string.IsNullOrEmpty(dataProviderID))
            {
                this._requestedDataProviderID = dataProviderID;
            }
            else
            {
                this._requestedDataProviderID = string.Empty;
            }
        }

        T GetSingleItem<T>(string action, string id = null, string dataProviderGuid = null)
        {
            object returnValue = null;
            SelratecHttpResponse response = null;
            // Without a dataProviderGuid only id follows the designer instance id; with one, the
            // guid comes before id.
            if (String.IsNullOrEmpty(dataProviderGuid))
            {
                response = _httpClient.Get(_httpClient.ConnectionIp, _httpClient.ControllerName, action, _httpClient.DesignerInstanceID.ToString(), id);
            }
            else
            {
                response = _httpClient.Get(_httpClient.ConnectionIp, _httpClient.ControllerName, action, _httpClient.DesignerInstanceID.ToString(), dataProviderGuid, id);
            }

            if (response.Success)
            {
                returnValue = response.ReadFromJson<T>();
            }
            else
            {
                // A failure is logged with status and body, then thrown as a plain Exception with
                // only the status code. GetMultipleItems instead throws a ListLabelException
                // carrying the body.
                LoggingHelper.LlCoreDebugOutputLogger.Error(LogCategory.WebDesignerDataProvider, "Server connection error ({0}): {1}", response.StatusCode, response.Result);
                throw new Exception("Server connection error (" + response.StatusCode + ")");
            }
            return (T)returnValue;
        }

        T GetMultipleItems<T>(string action, string id = null)
        {
            object returnValue = null;
            SelratecHttpResponse response = null;

            // A null or empty id drops the segment entirely instead of sending an empty one.
            if (String.IsNullOrEmpty(id))
            {
                response = _httpClient.Get(_httpClient.ConnectionIp, _httpClient.ControllerName, action, _httpClient.DesignerInstanceID.ToString());
            }
            else
            {
                response = _httpClient.Get(_httpClient.ConnectionIp, _httpClient.ControllerName, action, _httpClient.DesignerInstanceID.ToString(), id);
            }

            if (response.Success)
            {
                returnValue = response.ReadFromJson<T>();
            }
            else
            {
                throw new ListLabelException(response.Result.ToString());
            }
            return (T)returnValue;
        }

        #region Implementation of IDataProvider
        bool IDataProvider.SupportsAnyBaseTable
        {
            get
            {
                // The result is not cached, so each read makes a request. That request uses
                // _dataProviderGuid, which is still null if Tables has not been read.
                SelratecHttpResponse response = null;
                response = _httpClient.Get(_httpClient.ConnectionIp, _httpClient.ControllerName, "GetSupportsAnyBaseTableForDataProvider", _httpClient.DesignerInstanceID.ToString(), _dataProviderGuid);

                bool returnValue = false;
                if (response.Success)
                {
                    returnValue = response.ReadFromJson<bool>();
                }
                else
                {
                    throw new ListLabelException(response.Result.ToString());
                }
                return returnValue;
            }
        }

        ITableRelation IDataProvider.GetRelation(string relationName)
        {
            // Searches only relations already loaded by Relations and never triggers the request.
            // The first relation with a matching name wins.
            if (_relations == null)
                return null;

            return _relations.FirstOrDefault(r => r.RelationName == relationName);
        }

        ReadOnlyCollection<ITableRelation> IDataProvider.Relations
        {
            get
            {
                // relationsCalled makes this a one-time request, so even a null reply is not
                // retried.
                if (!relationsCalled)
                {
                    List<SerializableBaseTableRelation> nativeRelations;

                    if (String.IsNullOrEmpty(_dataProviderGuid))
                    {
                        nativeRelations = GetMultipleItems<List<SerializableBaseTableRelation>>("GetRelations");
                    }
                    else
                    {
                        nativeRelations = GetMultipleItems<List<SerializableBaseTableRelation>>("GetRelations", _dataProviderGuid);
                    }

                    if (nativeRelations != null)
                    {
                        // Cross-provider relations are replaced by wrappers; all others are kept
                        // as the deserialized objects.
                        _relations = nativeRelations.Select(relation => this.RemapRelation(relation)).ToList();
                    }
                    else
                    {
                        _relations = null;
                    }

                    //mark this function as called
                    relationsCalled = true;
                }

                if (_relations == null)
                    return null;

                return _relations.AsReadOnly();
            }
        }

        ITable IDataProvider.GetTable(string tableName)
        {
            SerializableClientTable searchedTable = null;

            // _tables must already be loaded through Tables, because it is scanned directly here.
            foreach (ITable table in _tables)
            {
                if ((table as SerializableClientTable).TableName == tableName)
                {
                    searchedTable = table as SerializableClientTable;
                    break;
                }
            }

            // An unknown name returns null without any request.
            if (searchedTable == null)
                return null;

            // Each call fetches a fresh copy by the cached TableGuid. The new object takes the
            // cached table's immutable properties and the shared client.
            SerializableClientTable returnValue = GetSingleItem<SerializableClientTable>("GetTable", searchedTable.TableGuid);
            returnValue.CopyImmutablePropertiesFrom(searchedTable);
            returnValue.Client = this.Client;
            return returnValue;
        }

        ReadOnlyCollection<ITable> IDataProvider.Tables
        {
            get
            {
                // The list is loaded once, and later reads return that same cached list.
                if (_tables == null)
                {
                    List<SerializableClientTable> nativeTables = null;
                    nativeTables = GetMultipleItems<List<SerializableClientTable>>("GetTables", _requestedDataProviderID);

                    SerializableClientTable sTable = null;
                    for (int i = 0; i < nativeTables.Count; i++)
                    {
                        sTable = nativeTables[i];
                        sTable.Client = this.Client;

                        // The guid is kept from the first table that carries a non-empty one.
                        if (String.IsNullOrEmpty(_dataProviderGuid))
                        {
                            _dataProviderGuid = sTable.DataProviderGuid;
                        }
                    }

                    _tables = nativeTables.ConvertAll<ITable>(o => o);

                }

                return this._tables.AsReadOnly();
            }
        }

        #endregion

        #region Implementation of ICanHandleUsedIdentifiers
        void ICanHandleUsedIdentifiers.SetUsedIdentifiers(System.Collections.ObjectModel.ReadOnlyCollection<string> identifiers)
        {
            // Posts the identifier list as JSON, addressed with the provider guid learned from
            // Tables. A failed response throws a ListLabelException with the reply text.
            SelratecHttpResponse response = _httpClient.PostAsJson(identifiers, _httpClient.ConnectionIp, _httpClient.ControllerName, "CanHandleUsedIdentifiers", _httpClient.DesignerInstanceID.ToString(),
                _dataProviderGuid);

            if (!response.Success)
            {
                throw new ListLabelException(response.Result.ToString());
            }
        }
        #endregion Implementation of ICanHandleUsedIdentifiers


        #region IDisposable Members 
        /// <summary>
        /// This method is intended to be used internally only. Its members are not intended to be used directly by you.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// This method is intended to be used internally only. Its members are not intended to be used directly by you.
        /// </summary>
        ~WebDesignerDataProvider()
        {
            // Finalizer calls Dispose(false)
            Dispose(false);
        }

        private bool disposed = false;
        void Dispose(bool disposing)
        {
            // Only an explicit Dispose asks the server to release the objects kept for this
            // designer instance; the finalizer path skips the request. The reply is not checked,
            // and the disposed flag means the request goes out at most once.
            if (!this.disposed)
            {
                if (disposing)
                {
                    // dispose the server side objects
                    _httpClient.Get(_httpClient.ConnectionIp, _httpClient.ControllerName, "GetRemoveObjectsByRequestId", _httpClient.DesignerInstanceID.ToString());
                }
            }
            disposed = true;
        }
        #endregion

        #region ICrossRelationProvider Members

        void ICrossRelationProvider.NotifyTableUsedIdentifiersChanged(string tableName)
        {
            // Clears the cached column layout for tableName on every cross-provider relation.
            // Before Relations has loaded, this does nothing.
            if (_relations == null)
                return;

            foreach (ICrossProviderTableRelation r in _relations.OfType<ICrossProviderTableRelation>())
            {
                r.InvalidateColumnsLayoutCache(tableName);
            }
        }

        bool ICrossRelationProvider.IsCrossRelationIdentifier(string identifier)
        {
            // True when any cross-provider relation matches the identifier as a 1:1 identifier.
            if (_relations == null)
                return false;

            return _relations.OfType<ICrossProviderTableRelation>().Any(r => r.Matches1to1Identifier(identifier));
        }

        private ITableRelation RemapRelation(SerializableBaseTableRelation relation)
        {
            // Each deserialized relation is a SerializableBaseTableRelation, so the choice rests
            // on the IsCrossProviderRelation flag carried in the JSON, not on the runtime type.
            if (relation.IsCrossProviderRelation)
            {
                return new RemoteCrossDataproviderRelation(this, relation);
            }
            return relation;
        }

        #endregion
    }
}
