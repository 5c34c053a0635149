using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Net.Http;
using System.Runtime.Caching;
using System.Web.Http;
using evrilix.ListLabel23.Web.WebDesigner.Server;
using evrilix.ListLabel23.Web.WebDesigner.Client;
using evrilix.ListLabel23;

namespace evrilix.ListLabel23.Web.WebDesigner.Server
{
    /// <summary>
    /// Identifies whether a certain data provider (given by its GuidString) supports paging or not.
    /// </summary>
    class SupportsPagingItem
    {
        /// <summary>
        /// Immutable after construction; all values come from the constructor and only getters are
        /// exposed.
        /// </summary>
        private string _dataProviderGuid;
        public string DataproviderGuid { get { return _dataProviderGuid; } }
        private string _tableName;
        public string TableName { get { return _tableName; } }
        private bool _supportsPaging;
        public bool SupportsPaging { get { return _supportsPaging; } }
        public SupportsPagingItem(string dataProviderGuid, string tableName, bool supportsPaging)
        {
            _dataProviderGuid = dataProviderGuid;
            _tableName = tableName;
            _supportsPaging = supportsPaging;
        }


    }

    /// <summary>
    /// List of error texts with matching request ID, accessible by the WebDesigner app to show error information to the user.
    /// </summary>
    class ErrorObjectList
    {
        private string _requestId;
        public string RequestId 
        { 
            get { return _requestId; } 
        }
        /// <summary>
        /// The list is created in the constructor, so AddError never meets a null list. The getter
        /// hands out the list itself, so callers can change it directly.
        /// </summary>
        private List<string> _errorList;
        public List<string> ErrorList
        {
            get { return _errorList; }
        }
        public void AddError(string errorText)
        {
            _errorList.Add(errorText);
        }
        public ErrorObjectList(string requestId)
        {
            _requestId = requestId;
            _errorList = new List<string>();
        }
    }


    /// <summary>
    /// Object stored within the .NET4 server cache.
    /// Used for managing Projection Images and Project Data Providers (for Drilldowns).
    /// </summary>
    class LlCacheObject
    {
        /// <summary>
        /// Pairs an ID with the cached object; both are fixed at construction, and StoredObject is
        /// untyped, so callers cast it to what they stored.
        /// </summary>
        private string _objectID;
        public string ObjectID
        {
            get { return _objectID; }
        }
        private object _storedObject;
        public object StoredObject { get { return _storedObject; } }

        public LlCacheObject(string objectID, object objectToStore)
        {
            _objectID = objectID;
            _storedObject = objectToStore;
        }

    }

    
}
