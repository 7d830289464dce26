// Stands in for the SQL Server database server: the table locks that table hints (XLOCK, HOLDLOCK, ...) take,
// held by a session until its transaction ends.
using System.Collections.Generic;
using System.Threading;

namespace SqlServer
{
    internal class LockManager
    {
        // key "database.table" -> holding session and mode; shared locks may have several holders.
        private readonly Dictionary<string, Dictionary<Session, bool>> m_oLocks = new Dictionary<string, Dictionary<Session, bool>>(System.StringComparer.OrdinalIgnoreCase);

        // Takes an exclusive or shared lock, waiting up to timeoutMs (-1 for ever); error 1222 when it can't.
        public void Acquire(Session session, string key, bool exclusive, int timeoutMs)
        {
            lock (m_oLocks)
            {
                int waited = 0;
                while (true)
                {
                    Dictionary<Session, bool> holders;
                    if (!m_oLocks.TryGetValue(key, out holders)) m_oLocks[key] = holders = new Dictionary<Session, bool>();
                    bool conflict = false;
                    foreach (var h in holders)
                    {
                        if (h.Key != session && (exclusive || h.Value)) conflict = true;
                    }
                    if (!conflict)
                    {
                        bool had;
                        holders[session] = (holders.TryGetValue(session, out had) && had) || exclusive;
                        return;
                    }
                    if (timeoutMs >= 0 && waited >= timeoutMs)
                    {
                        throw new SqlError(1222, "Lock request time out period exceeded.");
                    }
                    int slice = timeoutMs < 0 ? 100 : System.Math.Min(100, timeoutMs - waited);
                    Monitor.Wait(m_oLocks, slice);
                    waited += slice;
                }
            }
        }

        public void ReleaseAll(Session session)
        {
            lock (m_oLocks)
            {
                foreach (var holders in m_oLocks.Values) holders.Remove(session);
                Monitor.PulseAll(m_oLocks);
            }
        }
    }
}
