/*
 * Keeps designer sessions in the process-wide MemoryCache.Default under a prefixed key, each with
 * a sliding expiration. RegisterSession adds an entry with five minutes, SetSessionExpiration
 * replaces its policy with a caller-given grace period, and GetSession returns the session only
 * after it accepts the caller. When an entry expires, the removal callback disposes the session.
 */
namespace evrilix.ListLabel23.AdhocDesign.SessionHandling
{
    using System;
    using System.Runtime.Caching;
    using System.Security.Principal;
    using System.ComponentModel;

    using evrilix.ListLabel23.AdhocDesign.Utils;

    /// <summary>
    /// An implementation of the <see cref="IAdhocDesignerSessionManager"/> interface, which stores the ad-hoc designer sessions in the <see cref="MemoryCache"/>.
    /// </summary>
    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class MemoryCacheBasedDesignerSessionManager : IAdhocDesignerSessionManager
    {
        private string GetKeyFor(string sessionId)
        {
            return "cmbtadhocsession_" + sessionId;
        }

        /// <inheritdoc/>
        public void RegisterSession(IAdhocDesignerSession session)
        {
            // MemoryCache.Add does not replace an existing entry, so registering the same session
            // id twice keeps the first session.
            MemoryCache.Default.Add(GetKeyFor(session.SessionId), session, GetCachePolicy(TimeSpan.FromMinutes(5)));
        }

        private CacheItemPolicy GetCachePolicy(TimeSpan slidingExpiration)
        {
            return new CacheItemPolicy()
                       {   
                           // MemoryCache reads a zero sliding expiration as none at all: the shortest one ends the entry at once.
                           SlidingExpiration = slidingExpiration > TimeSpan.Zero ? slidingExpiration : TimeSpan.FromTicks(1), 
                           Priority = CacheItemPriority.NotRemovable,
                           RemovedCallback = delegate(CacheEntryRemovedArguments args)
                                               {
                                                   // Only expiry disposes the session. Other removals,
                                                   // such as the replacement made by Set in
                                                   // SetSessionExpiration, leave the session alive,
                                                   // which matters because Set stores the same session
                                                   // object again.
                                                   if (args.RemovedReason == CacheEntryRemovedReason.Expired)
                                                   {
                                                       (args.CacheItem.Value as IDisposable)?.Dispose();
                                                   }
                                               }
                       };
        }

        /// <inheritdoc/>
        public void SetSessionExpiration(string sessionId, IPrincipal userContext, TimeSpan gracePeriod)
        {
            var existingCacheEntry = MemoryCache.Default.GetCacheItem(GetKeyFor(sessionId));
            // An unknown or already expired id is ignored without error.
            if (existingCacheEntry == null)
            {
                return;
            }

            if (!(existingCacheEntry.Value as IAdhocDesignerSession).CheckAccessFor(userContext))
            {
                throw new Exception("Access denied");
            }

            // A zero or negative grace period becomes one tick in GetCachePolicy, so the entry
            // expires almost at once and its session is then disposed.
            MemoryCache.Default.Set(existingCacheEntry, this.GetCachePolicy(gracePeriod));
        }

        /// <inheritdoc/>
        public IAdhocDesignerSession GetSession(string sessionId, IPrincipal userContext)
        {
            var session = MemoryCache.Default.Get(GetKeyFor(sessionId)) as IAdhocDesignerSession;
            // A missing key and an entry of another type both give null here.
            if (session == null)
            {
                return null;
            }

            if (!session.CheckAccessFor(userContext))
            {
                throw new Exception("Access denied");
            }

            return session;
        }
    }
}
