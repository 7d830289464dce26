/*
 * Holds one client connection's host and client names, a numeric id and the time of its last
 * activity. Host and name are fixed at construction and must be non-empty, while the id and
 * activity time can change later from other threads. The id starts at -1 until
 * ConnectionRegistry.Add assigns one, and the activity time starts at the moment of construction.
 */
namespace Galtarix.Licensing
{
    using System;
    using System.Globalization;

    public class ConnectionEntry
    {
        /// <summary>
        /// Each mutable field has its own lock, so refreshing the activity time never waits on a
        /// thread reading or setting the id.
        /// </summary>
        private readonly object lastActivityLock = new object();
        private readonly object idLock = new object();

        private DateTime lastActivity ;
        private long id;
        private string host;
        private string name;

        public ConnectionEntry(string host, string name)
        {
            if (string.IsNullOrEmpty(host))
            {
                throw new ArgumentException("Host name is invalid.");
            }

            if (string.IsNullOrEmpty(name))
            {
                throw new ArgumentException("Client name is invalid.");
            }

            this.SetHost(host);
            this.SetName(name);
            // -1 marks an entry not yet registered; the registry hands out ids from 0 upward.
            this.id = -1;
            // Local time, matching the DateTime.Now that the registry's expiry check compares
            // against.
            this.lastActivity = DateTime.Now;
        }

        public string GetHost()
        {
            return this.host;
        }

        private void SetHost(string value)
        {
            this.host = value;
        }

        public string GetName()
        {
            return this.name;
        }

        private void SetName(string value)
        {
            this.name = value;
        }

        public DateTime GetLastActivity()
        {
            lock (this.lastActivityLock)
            {
                return this.lastActivity;
            }
        }

        public void SetLastActivity(DateTime value)
        {
            lock (this.lastActivityLock)
            {
                this.lastActivity = value;
            }
        }

        public long GetId()
        {
            lock (this.idLock)
            {
                return this.id;
            }
        }

        public void SetId(long value)
        {
            lock (this.idLock)
            {
                this.id = value;
            }
        }

        public override string ToString()
        {
            return string.Format(
                CultureInfo.InvariantCulture,
                "名前:{0}, Host:{1}, LastCall:{2}, PID:{3}",
                this.GetHost(),
                this.GetName(),
                this.GetLastActivity(),
                this.GetId());
        }
    }
}
