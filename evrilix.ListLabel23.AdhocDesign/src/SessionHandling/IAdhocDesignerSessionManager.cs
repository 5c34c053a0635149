/*
 * Registers designer sessions, looks one up by id for a user principal, and sets an expiration
 * grace period for a session id.
 */
using System;
using System.Security.Principal;

namespace evrilix.ListLabel23.AdhocDesign.SessionHandling
{
    public interface IAdhocDesignerSessionManager
    {
        void RegisterSession(IAdhocDesignerSession session);
        IAdhocDesignerSession GetSession(string sessionId, IPrincipal userContext);
        void SetSessionExpiration(string sessionId, IPrincipal userContext, TimeSpan gracePeriod);
    }
}
