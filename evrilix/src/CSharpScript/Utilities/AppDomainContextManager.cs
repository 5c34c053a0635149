/*
 * Keeps a process-wide registry of AppDomainContext instances keyed by a uint ID. It creates
 * contexts on demand, rebuilds one when a caller asks for a different assembly base directory, and
 * unloads them on removal or reset. GetAppDomainContext looks up the ID; if the ID is absent, it
 * starts creation on a background task and waits up to five seconds on a ManualResetEvent before
 * reading the entry. Creation is serialized by _appDomainAddLock with a second key check, while
 * unloading and ResetAppDomainContext's read of the base directory take _appDomainLock. Failures
 * are mostly logged through Logger rather than thrown, so callers see null or false.
 */
using evrilix.CSharpScript.Engine;
using System;
using System.Collections.Concurrent;
using System.Threading;
using System.Threading.Tasks;
namespace evrilix.CSharpScript.Utilities
{
    /// <summary>
    /// Class to manage AppDomainContexts.
    /// </summary>
    internal sealed class AppDomainContextManager
    {
        /// <summary>
        /// Lock object for concurrent appdomain switches.
        /// </summary>
        private static object _appDomainLock = new object();
        /// <summary>
        /// Lock object for concurrent appdomain additions.
        /// </summary>
        private static object _appDomainAddLock = new object();
        /// <summary>
        /// Dictionary for opened appdomains.
        /// Dictionary is thread safe.
        /// </summary>
        private static ConcurrentDictionary<uint, AppDomainContext> _openAppDomains = new ConcurrentDictionary<uint, AppDomainContext>();

        /// <summary>
        /// Retrieves AppDomainContext for ID.
        /// </summary>
        /// <param name="domainID">ID of AppDomain.</param>
        /// <returns>Requested AppDomainContext.</returns>
        public static AppDomainContext GetAppDomainContext(uint domainID, string assemblyBaseDirectory = null)
        {
            // Starts the depth count at 1. The private overload gives up with null once the depth
            // passes 10, which bounds how often a mismatched base directory can trigger a rebuild.
            return GetAppDomainContext(domainID, 1, assemblyBaseDirectory);
        }

        /// <summary>
        /// Creates and registers AppDomainContext with given ID.
        /// Does not throw exceptions and logs internally.
        /// </summary>
        /// <param name="domainID">AppDomainContext ID.</param>
        /// <param name="assemblyBaseDirectory">Optional different root for script assemblies.</param>
        internal static void CreateAppDomainContext(uint domainID, string assemblyBaseDirectory)
        {
            // Passes no event, so this returns as soon as the creation task is started, possibly
            // before the context exists. GetAppDomainContext passes an event and waits instead.
            CreateAppDomainContext(domainID, null, assemblyBaseDirectory);
        }

        /// <summary>
        /// Resets an AppDomainContext
        /// Does not throw exceptions and logs internally.
        /// </summary>
        /// <param name="domainID">AppDomainContext ID.</param>
        internal static void ResetAppDomainContext(uint domainID)
        {
            Logger.WriteLine("Resetting AppDomainContext");
            // The old base directory is captured before removal so the recreated context gets the
            // same root. If the ID is unknown it stays null, but then the removal below fails and
            // nothing is created.
            string assemblyBaseDirectory = null;
            lock (_appDomainLock)
            {
                AppDomainContext appDomainContext;
                if (_openAppDomains.TryGetValue(domainID, out appDomainContext))
                {
                    assemblyBaseDirectory = appDomainContext.DomainApplicationBase;
                }
            }
            if (!RemoveAppDomainContext(domainID))
            {
                Logger.WriteLine("AppDomain could not be reset");
                return;
            }
            // Creation here is asynchronous, so the ID can briefly be missing from the registry
            // after the reset returns.
            CreateAppDomainContext(domainID, assemblyBaseDirectory);
        }

        /// <summary>
        /// Removes AppDomainContext with given ID.
        /// Does not throw exceptions and logs internally.
        /// </summary>
        /// <param name="domainID">AppDomainContext ID.</param>
        /// <returns>True if domain was removed.</returns>
        internal static bool RemoveAppDomainContext(uint domainID)
        {
            bool fDomainUnloaded = false;
            AppDomainContext appDomainContext;
            // The entry leaves the dictionary before its domain is unloaded. From this point a
            // concurrent GetAppDomainContext no longer finds the ID and starts a new context while
            // the old domain may still be unloading.
            if (!_openAppDomains.TryRemove(domainID, out appDomainContext))
            {
                Logger.WriteLine(string.Format("Could not remove AppDomainContext with ID {0}", domainID));
                return fDomainUnloaded;
            }
            lock (_appDomainLock)
            {
                try
                {
                    // If Unload throws, the entry has already been removed from the registry, yet
                    // the method reports false.
                    AppDomain.Unload(appDomainContext.AppDomainInstance);
                    Logger.WriteLine("AppDomain unloaded");
                    fDomainUnloaded = true;
                }
                catch (Exception ex)
                {
                    Logger.WriteLine(string.Format("Exception while unloading appdomain:{0}{1}{2}", Environment.NewLine, Constants.LOGGER.WHITESPACEINDENT, ex.ToString()));
                }
            }
            return fDomainUnloaded;
        }

        // private helper methods
        private static void CreateAppDomainContext(uint domainID, ManualResetEvent mre, string assemblyBaseDirectory)
        {
            // A cheap check outside the lock. It is repeated under _appDomainAddLock because two
            // callers can both pass this check before either one adds an entry.
            if (!_openAppDomains.ContainsKey(domainID))
            {
                // Construction runs on a separate task. A caller learns that it has finished only
                // through mre.
                Task.Factory.StartNew(() =>
                {
                    lock (_appDomainAddLock)
                    {
                        if (!_openAppDomains.ContainsKey(domainID))
                        {
                            AppDomainContext appDomainContext = null;
                            try
                            {
                                appDomainContext = new AppDomainContext(assemblyBaseDirectory);
                                // TryAdd fails only if the key was added without going through
                                // this lock. The throw routes that case into the catch, which
                                // unloads the newly built domain and removes the ID's entry.
                                if (!_openAppDomains.TryAdd(domainID, appDomainContext))
                                {
                                    Logger.WriteLine(string.Format("Could not add AppDomainContext with ID '{0}'", domainID));
                                    throw new InvalidOperationException("AppDomainContext without reference must not exist");
                                }
                                Logger.WriteLine(string.Format("AppDomainContext with ID '{0}' created", domainID));
                            }
                            catch (Exception ex)
                            {
                                if (appDomainContext != null)
                                {
                                    AppDomain.Unload(appDomainContext.AppDomainInstance);
                                }
                                _openAppDomains.TryRemove(domainID, out appDomainContext);
                                Logger.WriteLine(string.Format("Exception while creating AppDomainContext:{0}{1}{2}", Environment.NewLine, Constants.LOGGER.WHITESPACEINDENT, ex.ToString()));
                            }
                        }
                        // Signalled after the try/catch, so a waiting caller is released both
                        // after a successful add and after a logged creation failure.
                        if (mre != null)
                        {
                            mre.Set();
                        }
                    }
                });
            }
            else
            {
                // No event is set on this path. If another thread registers the ID between the
                // caller's ContainsKey and this one, the waiting GetAppDomainContext sits out the
                // full 5000 ms timeout before it reads the entry.
                Logger.WriteLine(string.Format("AppDomainContext with ID '{0}' already exists", domainID));
            }
        }

        private static AppDomainContext GetAppDomainContext(uint domainID, int recursionDepth, string assemblyBaseDirectory)
        {
            // Depth starts at 1 from the public overload, so calls at depths 1 through 10 do work.
            // If the base directory keeps mismatching, the call at depth 11 ends the chain with
            // null.
            if (recursionDepth > 10)
            {
                Logger.WriteLine("Recursion depth too high");
                return null;
            }

            if (!_openAppDomains.ContainsKey(domainID))
            {
                ManualResetEvent mre = new ManualResetEvent(false);
                CreateAppDomainContext(domainID, mre, assemblyBaseDirectory);
                // Waits at most 5000 ms. On timeout the lookup below finds nothing and null is
                // returned, although the task may still finish later and register the context.
                mre.WaitOne(5000);
            }

            AppDomainContext appDomainContext = null;
            if (!_openAppDomains.TryGetValue(domainID, out appDomainContext) || appDomainContext == null)
            {
                Logger.WriteLine(string.Format("Could not get AppDomainContext with ID {0}", domainID));
            }
            else
            {
                // Uses string value equality. A context whose DomainApplicationBase differs from
                // the requested directory is removed and requested again one level deeper. The
                // removal result is ignored, so a failed removal leads the recursive call back to
                // the old entry.
                if (appDomainContext.DomainApplicationBase != assemblyBaseDirectory)
                {
                    RemoveAppDomainContext(domainID);
                    appDomainContext = GetAppDomainContext(domainID, recursionDepth + 1, assemblyBaseDirectory);
                }
                Logger.WriteLine(string.Format("AppDomainContext retrieved"));
            }
            return appDomainContext;
        }
    }
}
