/*
 * Keeps a local cache of repository items mirrored from a remote server and forwards every change
 * to that server over HTTP, while subclasses supply the transport through TryHttpGet and
 * TryHttpPost. The cache is a dictionary keyed by InternalID. It is built lazily from the item
 * list URL on first use, and one lock object guards every read and write. Deletes, content loads,
 * uploads and lock changes go to URLs taken from the options, with the item id URL-encoded into a
 * placeholder where the URL has one. Deletes change the cache only after the remote call succeeds.
 * Uploads change it before the call and roll it back if the call fails.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Threading;
using System.Web;
using evrilix.ListLabel23.Repository;
using Newtonsoft.Json;

namespace evrilix.ListLabel23.Web.WebDesigner.Client
{
    /// <summary>
    /// T is the concrete item type stored in the cache and deserialized from the server's item
    /// list; uploads of items that are not a T are rejected.
    /// </summary>
    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public abstract class RemoteRepositoryBase<T> : IRepository, ISupportsLogger
    where T:WebdesignerRepositoryItem
    {
        private readonly WebDesignerRemoteRepositoryOptions _options;
        /// <summary>
        /// Built at most once by GetItemListFromServer; in ExecutionAndPublication mode a factory
        /// exception is cached, so a failed first download makes every later RepoItems access
        /// rethrow it.
        /// </summary>
        private readonly Lazy<Dictionary<string, T>> _lazyRepoItemCache;
        /// <summary>
        /// Held for every access to the cached dictionary, which is not thread-safe; the first
        /// access under this lock also runs the whole server download.
        /// </summary>
        private readonly object _repoItemsLock = new object();

        private ILlLogger _logger;

        public RemoteRepositoryBase(WebDesignerRemoteRepositoryOptions options)
        {
            _options = options;
            _lazyRepoItemCache = new Lazy<Dictionary<string, T>>(GetItemListFromServer, LazyThreadSafetyMode.ExecutionAndPublication);
        }

        protected WebDesignerRemoteRepositoryOptions Options { get { return _options; } }

        private Dictionary<string, T> GetItemListFromServer()
        {
            var repoItems = new Dictionary<string, T>();
            Logger.Info(LogCategory.Webdesigner, "RemoteRepository: Get items list from server [{0}]", _options.GetItemListUrl);

            string responseString;
            // Any transport failure aborts the whole cache build; no partial list is ever kept.
            if (!TryHttpGet(_options.GetItemListUrl, out responseString))
            {
                throw new Exception("Could not download list of repository items");
            } 

            var repositoryItems = JsonConvert.DeserializeObject<List<T>>(responseString);

            repositoryItems.ForEach(item =>
            {
                Logger.Debug(LogCategory.Webdesigner, "RemoteRepository: Found item '{0}' (Type: '{1}', Date: {2})", item.InternalID, item.Type, item.LastModificationUTC);
                // Add throws on a duplicate InternalID, which fails the cache build the same way a
                // download error does.
                repoItems.Add(item.InternalID, item);
            });
            return repoItems;
        }

        /// <summary>
        /// Defines the implementation of HTTP GET
        /// </summary>
        /// <typeparam name="Z">Type of expected response body object (e.g. "string" or "byte[]")</typeparam>
        protected abstract bool TryHttpGet<Z>(string url, out Z responseBody) where Z : class;
        protected abstract bool TryHttpPost<Z>(string url, string requestBody, bool isJsonContent, out Z responseBody) where Z : class;

        public virtual bool ContainsItem(string internalID)
        {
            bool contains;
            lock (_repoItemsLock) contains = RepoItems.ContainsKey(internalID);
            Logger.Debug(LogCategory.Webdesigner, "RemoteRepository: Contains('{0}')?  -->  {1}", internalID, contains);
            return contains;
        }

        public virtual void DeleteItem(string internalID)
        {
            // The options URL carries a {{repoItemID}} placeholder; encoding keeps ids containing
            // characters such as '/' or '&' from changing the path or query. The POST body is
            // empty and sent as form data.
            var deleteUrl = _options.DeleteItemUrl.Replace("{{repoItemID}}", HttpUtility.UrlEncode(internalID));
            Logger.Info(LogCategory.Webdesigner, "RemoteRepository: Delete('{0}') [POST {1}]", internalID, deleteUrl);

            string responseString;
            if (!TryHttpPost(deleteUrl, string.Empty, false, out responseString))
            {
                throw new Exception("Could not delete repository item");
            }
            // The cache entry is dropped only after the server confirms the delete; removing an id
            // that is not cached does nothing.
            lock (_repoItemsLock) RepoItems.Remove(internalID);
        }

        public virtual IEnumerable<RepositoryItem> GetAllItems()
        {
            Logger.Info(LogCategory.Webdesigner, "RemoteRepository: GetAllItems() [returned from cache]");
            // Returns a copy taken under the lock so callers can enumerate it while other threads
            // change the cache.
            lock (_repoItemsLock) return new List<T>(RepoItems.Values);
        }

        public virtual RepositoryItem GetItem(string internalID)
        {
            Logger.Info(LogCategory.Webdesigner, "RemoteRepository: GetItem('{0}') [returned from cache]", internalID);
            // The dictionary indexer throws KeyNotFoundException for an id that is not cached; no
            // server request is made.
            lock (_repoItemsLock) return RepoItems[internalID];
        }

        public virtual void LoadItem(string internalID, Stream destinationStream, CancellationToken cancelToken)
        {
            // The whole content is downloaded into memory before any byte is written to the
            // destination.
            var fileContent = LoadItem(internalID, cancelToken);
            destinationStream.Write(fileContent, 0, fileContent.Length);
        }

        public virtual byte[] LoadItem(string internalID, CancellationToken cancelToken)
        {
            var loadItemUrl = _options.LoadItemContentUrl.Replace("{{repoItemID}}", HttpUtility.UrlEncode(internalID));
            Logger.Info(LogCategory.Webdesigner, "RemoteRepository: LoadItem('{0}') [{1}]", internalID, loadItemUrl);

            byte[] fileContent;
            // Z is byte[] here, so the subclass must produce the raw body; a failed GET throws
            // instead of returning an empty array.
            if (!TryHttpGet(loadItemUrl, out fileContent))
            {
                throw new Exception("Could not load content of repository item");
            }
            Logger.Debug(LogCategory.Webdesigner, "RemoteRepository: Received {0} bytes", fileContent.Length);
            return fileContent;
        }

        public virtual void CreateOrUpdateItem(RepositoryItem item, string importUserData, Stream sourceStream)
        {
            byte[] fileContent;
            using (var memoryStream = new MemoryStream())
            {
                // The source is read from its current position to its end and buffered, so the
                // byte[] overload can put it into the JSON body.
                sourceStream.CopyTo(memoryStream);
                fileContent = memoryStream.ToArray();
            }

            CreateOrUpdateItem(item, importUserData, fileContent);
        }

        protected void CreateOrUpdateItem(RepositoryItem item, string importUserData, byte[] fileContent)
        {
            // Printer configuration items are neither cached nor uploaded.
            if (item.Type == RepositoryItemType.PrinterConfig.Value) return;

            var storeItemUrl = _options.StoreItemContentUrl;
            Logger.Info(LogCategory.Webdesigner, "RemoteRepository: CreateOrUpdateItem(ID: '{0}', Type: '{2}') [{1}]", item.InternalID, storeItemUrl, item.Type);
            // This check runs before any cache change, so a wrong item type leaves the cache
            // untouched.
            if (!(item is T)) throw new ArgumentException("item must be assignable to " + typeof(T).Name);

            T previousValue = default(T);
            try
            {
                lock (_repoItemsLock)
                {
                    // The cache is updated before the upload so readers see the new item at once,
                    // and the old entry is kept for rollback. Example: 'a' is cached as X and Y is
                    // stored; if the POST fails, X is put back and the exception is rethrown. If
                    // 'a' was not cached before, it is removed again.
                    RepoItems.TryGetValue(item.InternalID, out previousValue);
                    RepoItems[item.InternalID] = (T)item;
                }
                Logger.Debug(LogCategory.Webdesigner, "RemoteRepository: Uploading {0} bytes payload.", fileContent.Length);
                var parameters = PrepareUploadParameters(item, fileContent);
                var requestBody = JsonConvert.SerializeObject(parameters);
                string responseString;
                if (TryHttpPost(storeItemUrl, requestBody, true, out responseString) == false)
                {
                    throw new Exception("Could not save content of repository item.");
                }
            }
            catch (Exception)
            {
                // Any failure after the cache update, including a serialization error, restores
                // the previous state before rethrowing.
                lock (_repoItemsLock)
                {
                    if (previousValue != null)
                    {
                        RepoItems[item.InternalID] = previousValue;
                    }
                    else
                    {
                        RepoItems.Remove(item.InternalID);
                    }
                }
                throw;
            }
        }

        protected virtual object PrepareUploadParameters(RepositoryItem item, byte[] itemContent)
        {
            // Subclasses can replace the upload body; the timestamp sent is the time of upload,
            // not the item's own LastModificationUTC.
            return new StoreRepoItemItemArgs()
            {
                InternalID = item.InternalID,
                Descriptor = item.Descriptor,
                Type = item.Type,
                LastModificationUTC = DateTime.UtcNow,
                Payload = itemContent
            };
        }

        public virtual bool LockItem(string id)
        {
            Logger.Info(LogCategory.Webdesigner, "RemoteRepository: LockItem('{0}')", id);
            return SetLockState(id, true);
        }

        public virtual void UnlockItem(string id)
        {
            Logger.Info(LogCategory.Webdesigner, "RemoteRepository: UnlockItem('{0}')", id);
            // The boolean result is ignored, but a failed request still throws from SetLockState.
            SetLockState(id, false);
        }

        private bool SetLockState(string id, bool acquireLock)
        {
            var lockUrl = _options.SetLockStateUrl.Replace("{{repoItemID}}", HttpUtility.UrlEncode(id));
            Logger.Debug(LogCategory.Webdesigner, "RemoteRepository: SetLockState('{0}') [{1}]", id, lockUrl);

            string responseString;
            // The JSON body carries only the requested state; the reply is parsed back into the
            // same type to read WasLocked.
            if(!TryHttpPost(lockUrl,
                JsonConvert.SerializeObject(new SetLockStateParameters
                {
                    AquireLock = acquireLock,

                }), true, out responseString)) 
            {
                throw new Exception("Could not lock/unlock the repository item.");
            }

            var lockResult = JsonConvert.DeserializeObject<SetLockStateParameters>(responseString);
            // Unlocking always reports true once the request succeeds, while locking reports the
            // server's flag. Example: acquireLock=false gives !false = true; acquireLock=true with
            // WasLocked=false gives false.
            return !acquireLock || lockResult.WasLocked;
        }

        /// <summary>
        /// The first access triggers the server download; callers hold _repoItemsLock while using
        /// the returned dictionary.
        /// </summary>
        protected Dictionary<string, T> RepoItems { get { return _lazyRepoItemCache.Value; } }

        /// <summary>
        /// Falls back to the dummy logger so log calls work before SetLogger is called.
        /// </summary>
        protected ILlLogger Logger { get { return _logger ?? LoggingHelper.DummyLogger; } }

        public void SetLogger(ILlLogger logger, bool overrideExisting)
        {
            // Sets the logger when none is set yet or when overriding is requested; otherwise the
            // call is ignored.
            if (_logger == null | overrideExisting) _logger = logger;
        }
    }
}
