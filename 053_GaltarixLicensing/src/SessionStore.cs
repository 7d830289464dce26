/*
 * Keeps one LicenseSession per thread. GetSession returns that thread's session when one is set,
 * ignoring sessionId; otherwise it builds a new session and does not store it.
 */
using System;

namespace Galtarix.Licensing
{
    internal class SessionStore
    {
        [ThreadStatic]
        private static global::LicenseSession currentSession;

        internal static global::LicenseSession GetSession(string sessionId)
        {
            if (currentSession != null)
            {
                return currentSession;
            }
            return new global::LicenseSession(sessionId);
        }

        internal static void SetSession(global::LicenseSession session)
        {
            currentSession = session;
        }
    }
}
