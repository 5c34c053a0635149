/*
 * Exposes the file repository of one WebDesigner client instance over Web API: listing items,
 * reading metadata, deleting, locking and unlocking, downloading and uploading content. Each
 * action first checks that the client ID is a GUID and the item ID is valid (400 otherwise), then
 * resolves the repository through the client manager (410 if missing) and calls one repository
 * method. Results go back as JSON strings or a pushed byte stream. Failures inside an action's try
 * block are logged and returned by SerializeException as status 520 with the exception serialized
 * as JSON. Logging goes through a logger that can be swapped with SetLogger.
 */
using evrilix.ListLabel23.Repository;
using evrilix.ListLabel23.Web.WebDesigner.Client;
using Newtonsoft.Json;
using System;
using System.ComponentModel;
using System.Linq;
using System.Net;
using System.Net.Http;
using System.Threading;
using System.Web.Http;
using evrilix.ListLabel23.Web.WebDesigner.Server;

namespace evrilix.ListLabel23.Web.WebDesigner.Server
{
    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    [AuthorizeIfRequired]
    public class WebDesignerRepositoryController : ApiController, ISupportsLogger
    {
        public WebDesignerRepositoryController()
        {
            // The manager is read from the static WebDesignerConfig once per controller instance;
            // actions reach it only through GetRepositoryOfClient.
            this._clientManager = WebDesignerConfig.ClientManager;
        }

        /// <summary>
        /// Gets the repository of the client with the given ID.
        /// </summary>
        IRepository GetRepositoryOfClient(string clientID)
        {
            var instance = _clientManager.GetClientInstance(clientID, this.User);

            // Both failure cases throw 410 Gone with a text body. Callers either call this outside
            // their try block or rethrow HttpResponseException, so the 410 reaches Web API as is
            // and is not turned into a 520 response.
            if (instance is null)
                throw new HttpResponseException(new HttpResponseMessage(HttpStatusCode.Gone) { Content = new StringContent("Unknown Client Instance ID") });

            if (instance.FileRepository is null)
                throw new HttpResponseException(new HttpResponseMessage(HttpStatusCode.Gone) { Content = new StringContent("No repository available for this client instance.") });

            return instance.FileRepository;
        }


        /// <summary>
        /// Get all items within the repository.
        /// </summary>
        [HttpGet]
        public HttpResponseMessage GetItems(string id)
        {
            // A client ID that is not a GUID is rejected with 400 before anything is logged or
            // looked up.
            if (!WebHelper.IsValidGuid(id))
                throw new HttpResponseException(HttpStatusCode.BadRequest);

            Logger.Info(LogCategory.Repository, "RepositoryController: GetItems(ClientInstance: {0}): Loading items.", id);

            var repo = GetRepositoryOfClient(id);
            try
            {
                // Select is lazy, so the repository is really enumerated inside SerializeObject.
                // That is why both lines sit in the try block, and failures during enumeration
                // also end in the 520 response.
                var transferData = repo.GetAllItems().Select(item => new WebdesignerRepositoryItem(item));
                return new HttpResponseMessage() { Content = new StringContent(JsonConvert.SerializeObject(transferData)) };
            }
            catch (Exception ex)
            {
                Logger.Error(LogCategory.Repository, "RepositoryController: GetItems(ClientInstance: {0}): Could not load items: {1}", id, ex);
                return SerializeException(ex);
            }
        }

        /// <summary>
        /// Returns meta data about an item within the repository.
        /// </summary>
        public HttpResponseMessage GetItemMetadata(string id, string repoItemID)
        {
            // The client ID and the item ID must both pass validation; if either fails, the result
            // is 400.
            if (!WebHelper.IsValidGuid(id) || !RepositoryItem.IsValidItemId(repoItemID))
                throw new HttpResponseException(HttpStatusCode.BadRequest);

            Logger.Info(LogCategory.Repository, "RepositoryController: GetItemMetadata(ClientInstance: {0}, RepoItem: '{1}')", id, repoItemID);

            var repo = GetRepositoryOfClient(id);
            try
            {
                var repoItem = repo.GetItem(repoItemID);
                // Unlike GetItems, this transfer object also carries IsEmpty, taken from the
                // repository item.
                var transferData = new WebdesignerRepositoryItem(repoItem) { IsEmpty = repoItem.IsEmpty };
                return new HttpResponseMessage() { Content = new StringContent(JsonConvert.SerializeObject(transferData)) };
            }
            catch (Exception ex)
            {
                Logger.Error(LogCategory.Repository, "RepositoryController: GetItems(ClientInstance: {0}): Could not load items: {1}", id, ex);
                return SerializeException(ex);
            }
        }

        /// <summary>
        /// Delete an item within the repository.
        /// </summary>
        [HttpPost]
        public HttpResponseMessage DeleteItem(string id, string repoItemID)
        {
            if (!WebHelper.IsValidGuid(id) || !RepositoryItem.IsValidItemId(repoItemID))
                throw new HttpResponseException(HttpStatusCode.BadRequest);

            var repo = GetRepositoryOfClient(id);
            try
            {
                Logger.Info(LogCategory.Repository, "RepositoryController: DeleteItem(ClientInstance: {0}, RepoItem: '{1}')", id, repoItemID);
                // A successful delete answers 200 with no body.
                repo.DeleteItem(repoItemID);
                return new HttpResponseMessage(HttpStatusCode.OK);
            }
            catch (Exception ex)
            {
                Logger.Error(LogCategory.Repository, "RepositoryController: DeleteItem(ClientInstance: {0}, RepoItem: '{1}'): Error while deleting item: {2}", id, repoItemID, ex);
                return SerializeException(ex);
            }
        }


        /// <summary>
        /// Lock / unlock an item within the repository.
        /// </summary>
        [HttpPost]
        public HttpResponseMessage SetLockState(string id, string repoItemID, [FromBody] SetLockStateParameters setLockParams)
        {
            if (!WebHelper.IsValidGuid(id) || !RepositoryItem.IsValidItemId(repoItemID))
                throw new HttpResponseException(HttpStatusCode.BadRequest);

            var repo = GetRepositoryOfClient(id);
            try
            {

                Logger.Info(LogCategory.Repository, "RepositoryController: SetLockState(ClientInstance: {0}, RepoItem: '{1}', AcquireLock: {2})", id, repoItemID, setLockParams.AquireLock);

                // AquireLock picks the branch. True calls LockItem and returns its boolean result
                // in the WasLocked field of a serialized SetLockStateParameters. False unlocks and
                // answers 200 with no body.
                if (setLockParams.AquireLock)
                {
                    SetLockStateParameters result = new SetLockStateParameters { WasLocked = repo.LockItem(repoItemID) };
                    return new HttpResponseMessage() { Content = new StringContent(JsonConvert.SerializeObject(result)) };
                }
                else
                {
                    repo.UnlockItem(repoItemID);
                    return new HttpResponseMessage(HttpStatusCode.OK);
                }
            }
            catch (Exception ex)
            {
                Logger.Error(LogCategory.Repository, "RepositoryController: SetLockState(ClientInstance: {0}, RepoItem: '{1}', AcquireLock: {2}): Error while (un)locking item: {3}", id, repoItemID, setLockParams?.AquireLock, ex);
                return SerializeException(ex);
            }
        }

        /// <summary>
        /// Loads the content of an item within a repository.
        /// </summary>
        [HttpGet]
        public HttpResponseMessage LoadItemContent(string id, string repoItemID)
        {
            if (!WebHelper.IsValidGuid(id) || !RepositoryItem.IsValidItemId(repoItemID))
                throw new HttpResponseException(HttpStatusCode.BadRequest);

            IRepository repository = GetRepositoryOfClient(id);
            try
            {
                Logger.Info(LogCategory.Repository, "RepositoryController: LoadItemContent(ClientInstance: {0}, RepoItem: '{1}')", id, repoItemID);

                var buffer = new System.IO.MemoryStream(10 * 1024);

                // The delegate runs only when Web API writes the response body, after this method
                // has already returned status 200. A LoadItem failure there can no longer change
                // the status, so it is only logged; the outer catch covers only the building of
                // the content.
                var pushContent = new PushStreamContent((Action<System.IO.Stream, HttpContent, TransportContext>)((responseStream, httpContent, streamContext) =>
                {
                    try
                    {
                        repository.LoadItem(repoItemID, responseStream, new CancellationToken());
                    }
                    catch (Exception ex)
                    {
                        Logger.Error(LogCategory.Repository, "RepositoryController: LoadItemContent(ClientInstance: {0}, RepoItem: '{1}'): Error while loading item: {2}", id, repoItemID, ex);
                    }
                    finally
                    {
                        // Closing the response stream in finally ends the pushed body, on success
                        // and on failure alike.
                        responseStream.Close();
                    }
                }));
                // Content is always sent as application/octet-stream, whatever the item's type.
                pushContent.Headers.ContentType = new System.Net.Http.Headers.MediaTypeHeaderValue("application/octet-stream");
                return new HttpResponseMessage(HttpStatusCode.OK) { Content = pushContent };
            }
            catch (Exception ex)
            {
                Logger.Error(LogCategory.Repository, "RepositoryController: LoadItemContent(ClientInstance: {0}, RepoItem: '{1}'): Error while serving item: {2}", id, repoItemID, ex);
                return SerializeException(ex);
            }
        }

        /// <summary>
        /// Saves a file within the repository.
        /// </summary>
        [HttpPost]
        public HttpResponseMessage StoreItemContent(string id, [FromBody] StoreRepoItemItemArgs storeParams)
        {
            // ModelState is checked as well, so a body that failed model binding is rejected with
            // 400.
            if (!WebHelper.IsValidGuid(id) || !this.ModelState.IsValid)
                throw new HttpResponseException(HttpStatusCode.BadRequest);

            try
            {
                Logger.Info(LogCategory.Repository, "RepositoryController: StoreItemContent(ClientInstance: {0}, RepoItem: '{1}', Type: '{2}')", id, storeParams?.InternalID, storeParams?.Type);
                Logger.Debug(LogCategory.Repository, "Payload Length: {0} bytes", storeParams?.Payload?.Length);

                // The payload array is wrapped without write access, and the stream is disposed
                // once CreateOrUpdateItem returns.
                using (var stream = new System.IO.MemoryStream(storeParams.Payload, false))
                {
                    // Unlike the other actions, the repository lookup sits inside the try block;
                    // its 410 response is passed on by the first catch rather than turned into 520.
                    IRepository repo = GetRepositoryOfClient(id);
                    // The item is built entirely from fields in the request body, including the
                    // modification time in UTC.
                    var item = new RepositoryItem(storeParams.InternalID, storeParams.Descriptor, storeParams.Type, storeParams.LastModificationUTC);
                    repo.CreateOrUpdateItem(item, null, stream);
                }
                return new HttpResponseMessage(HttpStatusCode.OK);
            }
            catch (HttpResponseException)
            {
                throw;
            }
            catch (Exception ex)
            {
                Logger.Error(LogCategory.Repository, "RepositoryController: StoreItemContent(ClientInstance: {0}, RepoItem: '{1}'): Error while storing item: {2}", id, storeParams?.InternalID, ex);
                return SerializeException(ex);
            }
        }

        #region private members

        private readonly IWebDesignerClientManager _clientManager;

        /// <summary>
        /// Null until SetLogger is called. The Logger property falls back to
        /// LoggingHelper.DummyLogger, so logging calls need no null check.
        /// </summary>
        private ILlLogger _logger = null;
        private ILlLogger Logger { get => _logger ?? LoggingHelper.DummyLogger; }

        #endregion private members

        #region Utility functions

        /// <summary>
        /// Serialize an exception (Without this, all infos of the actual exception would be missing on the client...)
        /// </summary>
        private HttpResponseMessage SerializeException(Exception e)
        {
            // Throw 520 "Web server is returning an unknown error" and serialize the exception.
            // Required for proper passing since WebApi2 does nothing useful but return an empty response when the exception can't be serialized as XML.
            HttpResponseMessage resp = new HttpResponseMessage((HttpStatusCode)520);
            // Json.NET serializes the exception through its ISerializable data, so the body
            // carries fields such as the message and the stack trace.
            resp.Content = new StringContent(JsonConvert.SerializeObject(e));
            return resp;
        }

        /// <summary>
        /// Overrides the logger for this component.
        /// </summary>
        public void SetLogger(ILlLogger logger, bool overrideExisting) 
        {
            // An existing logger is kept unless overrideExisting is true. For example,
            // SetLogger(a, false) followed by SetLogger(b, false) leaves a in place, while
            // SetLogger(b, true) replaces it.
            if (this._logger is null || overrideExisting)
                this._logger = logger;
        }

        #endregion Utility functions
    }
}
