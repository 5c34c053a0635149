/*
 * Adapts a managed IRepository to the native ILlRepository interface that List & Label calls. Each
 * method forwards to the wrapped repository and returns 0 on success. On an exception it logs the
 * error and returns E_FAIL instead of letting the exception reach native code. Errors go to the
 * logger set through SetLogger if there is one; otherwise they go to an adapter built from the
 * debug sink pointer of that call. Load registers a cancellation source per call so that AbortLoad
 * can cancel in-flight loads by item ID.
 */
using System;
using System.Runtime.InteropServices;
using System.Threading;
using System.Collections.Generic;

namespace evrilix.ListLabel23.Repository
{
    /// <summary>
    /// USED INTERNALLY. Not supported or documented.
    /// </summary>
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
    [System.ComponentModel.Browsable(false)]
    internal sealed class LlCoreRepository : ILlRepository, ISupportsLogger, IDisposable
    {
        /// <summary>
        /// All repository calls are forwarded here; the constructor rejects null.
        /// </summary>
        readonly IRepository _wrappedRepository;

        /// <summary>
        /// The LoadItem operations in flight with their item ids, used to cancel them, since there is no other way with List & Label to do so.
        /// </summary>
        readonly List<KeyValuePair<string, CancellationTokenSource>> _activeLoadTokenSources = new List<KeyValuePair<string, CancellationTokenSource>>();

        /// <summary>
        /// Custom logger that is being used to manage log output
        /// </summary>
        ILlLogger _externalLogger;

        public LlCoreRepository(IRepository wrappedRepository)
        {
            if (wrappedRepository == null) throw new ArgumentNullException("wrappedRepository");
            _wrappedRepository = wrappedRepository;
        }


        /// <summary>
        /// Passes each item's ID and descriptor to the native sink. On failure, lastItemId names
        /// the item reached last, or "(unknown)" if the enumeration failed before the first item.
        /// </summary>
        public int DefineItems([In] IntPtr debugSink, ILLRepositoryItemSink itemsListSink)
        {
            string lastItemId = "(unknown)";
            try
            {
                foreach (var item in _wrappedRepository.GetAllItems())
                {
                    lastItemId = item.InternalID;
                    itemsListSink.DefineItem(item.InternalID, item.Descriptor);
                }
                return 0;
            }
            catch (Exception ex)
            {
                // The debug sink adapter is created only on the error path and disposed right
                // after the message is logged.
                using (var sl = new LoggingHelper.FixedDebugSink2LoggerAdapter(debugSink))
                {
                    var logger = _externalLogger ?? sl;
                    logger.Error(LogCategory.Net, "Error while defining repository items (last item: '{0}'): {1}", lastItemId, ex);
                }
                return (int)Error.E_FAIL;
            }
            finally
            {
                // Runs on success and failure, so the sink's COM reference is released exactly
                // once per call.
                Marshal.ReleaseComObject(itemsListSink); // Release, since it could be implicitly created
            }
        }

        /// <summary>
        /// Deletion and its failures are handled entirely by the wrapped repository; any exception
        /// is logged and returned as E_FAIL.
        /// </summary>
        public int Delete([In] IntPtr debugSink, [In, MarshalAs(UnmanagedType.LPWStr)] string id)
        {
            try
            {
                _wrappedRepository.DeleteItem(id);
                return 0;
            }
            catch (Exception ex)
            {
                using (var sl = new LoggingHelper.FixedDebugSink2LoggerAdapter(debugSink))
                {
                    var logger = _externalLogger ?? sl;
                    logger.Error(LogCategory.Net, "Error while deleting repository item '{0}': {1}", id, ex);
                }
                return (int)Error.E_FAIL;
            }
        }

        /// <summary>
        /// Writes the requested value into info and returns 0, or returns an error code when the
        /// item or the request is not supported.
        /// </summary>
        public int GetInfo([In] IntPtr debugSink, [In, MarshalAs(UnmanagedType.LPWStr)] string id, [In, MarshalAs(UnmanagedType.U4)] RepositoryItemInfo infoType, [In, Out] ref object info)
        {
            using(var sl = new LoggingHelper.FixedDebugSink2LoggerAdapter(debugSink))
            {
                try
                {
                    if(id == null)
                    {
                        // A null ID is valid only for the repository-wide threading query.
                        if (infoType == RepositoryItemInfo.ThreadedAccess)
                        {
                            var singleThreadedAttribute = System.Attribute.GetCustomAttribute(_wrappedRepository.GetType(), typeof(SingleThreadedAttribute));
                            // Reports threaded access as allowed unless the wrapped repository's
                            // class carries SingleThreadedAttribute.
                            info = singleThreadedAttribute == null;
                            return 0;
                        }
                        else
                        {
                            return -2147024809; // E_INVALIDARG, Invalid argument
                        }
                    }


                    // A missing item is logged and reported as E_FAIL rather than E_INVALIDARG.
                    var repositoryItem = _wrappedRepository.GetItem(id);
                    if (repositoryItem == null)
                    {
                        var logger = _externalLogger ?? sl;
                        logger.Error(LogCategory.Net, "Error while getting info '{0}' for repository item '{1}': Item does not exist", infoType, id);
                        return (int)Error.E_FAIL;
                    }

                    switch (infoType)
                    {
                        case RepositoryItemInfo.Timestamp:
                            // Empty items have no content date, so null is reported; stored times
                            // are UTC and are converted to local time for the caller.
                            if(repositoryItem.IsEmpty)
                            {
                                info = null;
                            }
                            else
                            {
                                var timestamp = repositoryItem.LastModificationUTC.ToLocalTime();
                                info = timestamp;
                            }
                            return 0;

                        case RepositoryItemInfo.BLOBData:
                            // BLOBData returns the stored descriptor string, not the item content.
                            info = repositoryItem.Descriptor;
                            return 0;

                        case RepositoryItemInfo.ReadOnly:
                            // Every item is reported as writable.
                            info = false;
                            return 0;

                        default: return -2147024809; // E_INVALIDARG, Invalid argument
                    }
                }
                catch (Exception ex)
                {
                    var logger = _externalLogger ?? sl;
                    logger.Error(LogCategory.Net, "Error while getting info '{0}' for repository item '{1}': {2}", infoType, id, ex);
                    return (int)Error.E_FAIL;
                }
                
            }
        }

        /// <summary>
        /// A zero stream pointer turns the call into an existence check that returns 0 if the item
        /// exists and 1 if it does not. Otherwise the item content is written into the native
        /// stream.
        /// </summary>
        public int Load([In] IntPtr debugSink, [In, MarshalAs(UnmanagedType.LPWStr)] string id, [In] IntPtr nativeStreamPtr)
        {
            try
            {
                if(nativeStreamPtr == IntPtr.Zero)
                {
                    return _wrappedRepository.ContainsItem(id) ? 0 : 1;
                }

                // Each load has its own source, released when that load ends.
                var cancelTokenSource = new CancellationTokenSource();
                // The exact pair is kept, so the matching Remove takes out this load's entry even
                // when other loads of the same ID are in flight.
                var activeLoad = new KeyValuePair<string, CancellationTokenSource>(id, cancelTokenSource);
                // Locked because AbortLoad may walk the list from another thread.
                lock(_activeLoadTokenSources)
                {
                    _activeLoadTokenSources.Add(activeLoad);
                }
                try
                {
                    using(var stream = new ComStreamWrapper(nativeStreamPtr))
                    {
                        _wrappedRepository.LoadItem(id, stream, cancelTokenSource.Token);
                    }
                }
                finally
                {
                    lock(_activeLoadTokenSources)
                    {
                        _activeLoadTokenSources.Remove(activeLoad);
                    }
                    // The source is disposed only after its entry is removed under the lock, so
                    // AbortLoad never cancels a disposed source.
                    cancelTokenSource.Dispose();
                }
                return 0;
            }
            catch (Exception ex)
            {
                using (var sl = new LoggingHelper.FixedDebugSink2LoggerAdapter(debugSink))
                {
                    var logger = _externalLogger ?? sl;
                    logger.Error(LogCategory.Net, "Error while loading repository item '{0}': {1}", id, ex);
                }
                return (int)Error.E_FAIL;
            }
        }

        /// <summary>
        /// Creates or updates the item, stamped with the current UTC time. When there is no stream
        /// it is stored as empty with a null stream, and GetInfo then reports a null timestamp for
        /// it.
        /// </summary>
        public int Save([In] IntPtr debugSink, [In, MarshalAs(UnmanagedType.LPWStr)] string id, [In, MarshalAs(UnmanagedType.LPWStr)] string type, [In, MarshalAs(UnmanagedType.LPWStr)] string importUserData, [In] IntPtr nativeStreamPtr, [In, MarshalAs(UnmanagedType.LPWStr)] string itemDescriptor)
        {
            try
            {
                var item = new RepositoryItem(id, itemDescriptor, type, DateTime.UtcNow)
                {
                    IsEmpty = nativeStreamPtr == IntPtr.Zero
                };

                if(nativeStreamPtr != IntPtr.Zero)
                {
                    using (var stream = new ComStreamWrapper(nativeStreamPtr))
                    {
                        _wrappedRepository.CreateOrUpdateItem(item, importUserData, stream);
                    }
                }
                else
                {
                    _wrappedRepository.CreateOrUpdateItem(item, importUserData, null);
                }
                
                return 0;
            }
            catch (Exception ex)
            {
                using (var sl = new LoggingHelper.FixedDebugSink2LoggerAdapter(debugSink))
                {
                    var logger = _externalLogger ?? sl;
                    logger.Error(LogCategory.Net, "Error while saving repository item '{0}' (importUserData: '{1}'): {2}", id, importUserData, ex);
                }
                return (int)Error.E_FAIL;
            }
        }

        /// <summary>
        /// Cancels every in-flight load with the given ID. An ID with no active load is ignored and
        /// still returns 0.
        /// </summary>
        public int AbortLoad([In] IntPtr debugSink, [In, MarshalAs(UnmanagedType.LPWStr)] string id)
        {
            try
            {
                lock(_activeLoadTokenSources)
                {
                    foreach (var activeLoad in _activeLoadTokenSources)
                    {
                        if (activeLoad.Key == id)
                            activeLoad.Value.Cancel();
                    }
                }
                return 0;
            }
            catch (Exception ex)
            {
                using (var sl = new LoggingHelper.FixedDebugSink2LoggerAdapter(debugSink))
                {
                    var logger = _externalLogger ?? sl;
                    logger.Error(LogCategory.Net, "Error while aborting repository load of '{0}': {1}", id, ex);
                }
                return (int)Error.E_FAIL;
            }
        }

        /// <summary>
        /// Returns 0 if the wrapped repository granted the lock and 1 if it refused.
        /// </summary>
        public int Lock([In] IntPtr debugSink, [In, MarshalAs(UnmanagedType.LPWStr)] string id)
        {
            try
            {
                var lockAcquired = _wrappedRepository.LockItem(id);
                return lockAcquired ? 0 : 1;
            }
            catch (Exception ex)
            {
                using (var sl = new LoggingHelper.FixedDebugSink2LoggerAdapter(debugSink))
                {
                    var logger = _externalLogger ?? sl;
                    logger.Error(LogCategory.Net, "Error while locking repository item '{0}': {1}", id, ex);
                }
                return (int)Error.E_FAIL;
            }
        }

        /// <summary>
        /// Errors from the wrapped repository are logged and returned as E_FAIL; otherwise the call
        /// always succeeds.
        /// </summary>
        public int Unlock([In] IntPtr debugSink, [In, MarshalAs(UnmanagedType.LPWStr)] string id)
        {
            try
            {
                _wrappedRepository.UnlockItem(id);
                return 0;
            }
            catch (Exception ex)
            {
                using (var sl = new LoggingHelper.FixedDebugSink2LoggerAdapter(debugSink))
                {
                    var logger = _externalLogger ?? sl;
                    logger.Error(LogCategory.Net, "Error while locking repository item '{0}': {1}", id, ex);
                }
                return (int)Error.E_FAIL;
            }
        }

        #region ISupportsLogger Members

        /// <summary>
        /// The first logger set stays unless overrideExisting is true. For example, SetLogger(a,
        /// false) then SetLogger(b, false) keeps a.
        /// </summary>
        public void SetLogger(ILlLogger logger, bool overrideExisting)
        {
            if(this._externalLogger == null || overrideExisting)
            {
                this._externalLogger = logger;
            }
        }

        #endregion

        #region IDisposable Members

        public void Dispose()
        {
            // Each load releases its own cancellation source when it ends.
        }

        #endregion
    }
}
