/*
 * Keeps ConnectionEntry objects under increasing ids and drops the ones that sit idle too long.
 * Add assigns the next id under the write lock. Get looks an entry up under a read lock and
 * refreshes its activity time, so each lookup keeps a connection alive, while Remove deletes one
 * outright. A timer runs RemoveExpiredConnections at once and then every cleanup period, removing
 * each entry idle for at least the maximum alive time. Dispose waits for a running sweep before
 * disposing the lock, so calls made after Dispose fail on that lock.
 */
namespace Galtarix.Licensing
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Threading;
    using Galtarix.Licensing.TotalAgility.ProxyCommon.Logging;

    public partial class ConnectionRegistry : IDisposable
    {
        private static readonly Logger Log = Logger.GetAssemblyLogger<ConnectionRegistry>();

        private readonly Timer cleanupTimer;
        /// <summary>
        /// In seconds; IsExpired compares it with elapsed TotalSeconds.
        /// </summary>
        private readonly int connectionAliveMaxTimeSec;
        private readonly Dictionary<long, ConnectionEntry> connections;
        private readonly ReaderWriterLockSlim connectionsLock = new ReaderWriterLockSlim();

        /// <summary>
        /// Starts at -1 so that the first pre-incremented id is 0.
        /// </summary>
        private long lastConnectionId;
        private bool disposed;

        public ConnectionRegistry(int cleanupPeriodSec, int connectionAliveMaxTimeSec)
        {
            if (cleanupPeriodSec <= 0)
            {
                throw new ArgumentException("Cleanup period value should be a positive number of seconds!");
            }

            if (connectionAliveMaxTimeSec <= 0)
            {
                throw new ArgumentException("Connection maximum alive time value should be a positive number of seconds!");
            }

            this.connectionAliveMaxTimeSec = connectionAliveMaxTimeSec;
            this.connections = new Dictionary<long, ConnectionEntry>();
            this.lastConnectionId = -1;
            // A due time of 0 makes the first sweep run immediately on a thread-pool thread; the
            // period is in milliseconds, e.g. 60 s becomes 60000.
            this.cleanupTimer = new Timer(this.RemoveExpiredConnections, null, 0, cleanupPeriodSec * 1000);

            Log.LogVerbose("Cleanup period is {0} seconds", cleanupPeriodSec);
            Log.LogVerbose("Client connection maximum lifetime is {0} seconds", connectionAliveMaxTimeSec);
        }

        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }

        protected virtual void Dispose(bool disposing)
        {
            if (!this.disposed)
            {
                if (disposing)
                {
                    if (this.cleanupTimer != null)
                    {
                        // Timer.Dispose(WaitHandle) signals the handle once pending callbacks
                        // finish and returns false if the timer was already disposed, in which
                        // case the wait is skipped. Waiting keeps a sweep from touching
                        // connectionsLock after it is disposed below.
                        var waitHandle = new ManualResetEvent(false);
                        if (this.cleanupTimer.Dispose(waitHandle))
                        {
                            waitHandle.WaitOne();
                        }

                        waitHandle.Close();
                        this.cleanupTimer.Dispose();
                    }

                    if (this.connectionsLock != null)
                    {
                        this.connectionsLock.Dispose();
                    }
                }

                this.disposed = true;
            }
        }

        /// <summary>Keeps the entry under the next id, which it is given and which is returned.</summary>
        public long Add(ConnectionEntry entry)
        {
            this.connectionsLock.EnterWriteLock();
            try
            {
                // Incrementing under the write lock keeps ids unique across concurrent adds; the
                // id is stored in the entry before it is used as the key.
                entry.SetId(++this.lastConnectionId);
                this.connections.Add(entry.GetId(), entry);
                Log.LogVerbose("Connection added: {0}", entry);
                return entry.GetId();
            }
            finally
            {
                this.connectionsLock.ExitWriteLock();
            }
        }

        /// <summary>The entry kept under the id, now active again; null when there is none.</summary>
        public ConnectionEntry Get(long id)
        {
            this.connectionsLock.EnterReadLock();
            try
            {
                ConnectionEntry entry;
                if (!this.connections.TryGetValue(id, out entry))
                {
                    return null;
                }

                // Several readers can hold the read lock at once; the entry's own lock guards this
                // write.
                entry.SetLastActivity(DateTime.Now);
                return entry;
            }
            finally
            {
                this.connectionsLock.ExitReadLock();
            }
        }

        public void Remove(long id)
        {
            this.connectionsLock.EnterWriteLock();
            try
            {
                // An unknown id is ignored.
                this.connections.Remove(id);
            }
            finally
            {
                this.connectionsLock.ExitWriteLock();
            }
        }

        private void RemoveExpiredConnections(object state)
        {
            this.connectionsLock.EnterWriteLock();
            try
            {
                // ToList snapshots the matches first, because removing from the dictionary while
                // enumerating it would throw.
                foreach (var pair in this.connections.Where(this.IsExpired).ToList())
                {
                    this.connections.Remove(pair.Key);
                    Log.LogVerbose("Expired connection removed: {0}", pair.Value);
                }
            }
            finally
            {
                this.connectionsLock.ExitWriteLock();
            }
        }

        private bool IsExpired(KeyValuePair<long, ConnectionEntry> pair)
        {
            // With a maximum of 300 s, an entry last active exactly 300 s ago counts as expired,
            // since the comparison is >=.
            return (DateTime.Now - pair.Value.GetLastActivity()).TotalSeconds >= this.connectionAliveMaxTimeSec;
        }
    }
}
