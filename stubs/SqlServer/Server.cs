// Stands in for the SQL Server database server: the listener, its login, its sessions and its data folder,
// in which each database is the SQLite file <name>.mdf.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Threading;

namespace SqlServer
{
    public class Server
    {
        private TcpListener m_oListener;
        internal readonly List<Session> Sessions = new List<Session>();
        internal readonly LockManager Locks = new LockManager();
        internal readonly string User;
        internal readonly string Password;
        private int m_iNextSpid = 51;

        public string DataDir { get; private set; }
        public int Port { get; private set; }
        public string Name { get { return Environment.MachineName; } }

        internal Server(string dataDir, string user, string password)
        {
            // Each *.mdf file here is a SQLite file, not a SQL Server data file, and a missing
            // master is created empty.
            DataDir = Path.GetFullPath(dataDir);
            User = user;
            Password = password;
            Directory.CreateDirectory(DataDir);
            if (DatabaseFile("master") == null)
            {
                Mono.Data.Sqlite.SqliteConnection.CreateFile(Path.Combine(DataDir, "master.mdf"));
            }
        }

        internal void Listen(int port)
        {
            // Listens on the loopback address only, where SQL Server listens on the interfaces it
            // is configured for.
            m_oListener = new TcpListener(IPAddress.Loopback, port);
            m_oListener.Start();
            Port = ((IPEndPoint)m_oListener.LocalEndpoint).Port;
            var t = new Thread(AcceptLoop) { IsBackground = true, Name = "SqlServer accept" };
            t.Start();
        }

        private void AcceptLoop()
        {
            while (true)
            {
                TcpClient client;
                try { client = m_oListener.AcceptTcpClient(); }
                catch (Exception) { return; }
                Session s;
                lock (Sessions)
                {
                    s = new Session(this, client, m_iNextSpid++);
                    Sessions.Add(s);
                }
                new Thread(s.Run) { IsBackground = true, Name = "SqlServer session " + s.Spid }.Start();
            }
        }

        public void Stop()
        {
            try { m_oListener.Stop(); } catch (Exception) { }
            Session[] all;
            lock (Sessions) all = Sessions.ToArray();
            foreach (Session s in all) s.Close();
        }

        internal void Remove(Session s)
        {
            lock (Sessions) Sessions.Remove(s);
        }

        // The file of a database, found whatever the case of its name; null when there is none.
        internal string DatabaseFile(string name)
        {
            foreach (string f in Directory.GetFiles(DataDir, "*.mdf"))
            {
                if (string.Equals(Path.GetFileNameWithoutExtension(f), name, StringComparison.OrdinalIgnoreCase)) return f;
            }
            return null;
        }

        // Database names, master first, each with its database_id.
        internal List<string> DatabaseNames()
        {
            var names = Directory.GetFiles(DataDir, "*.mdf").Select(Path.GetFileNameWithoutExtension)
                .Where(n => !n.Equals("master", StringComparison.OrdinalIgnoreCase))
                .OrderBy(n => n, StringComparer.OrdinalIgnoreCase).ToList();
            names.Insert(0, "master");
            return names;
        }

        internal bool InUse(string database, Session except)
        {
            lock (Sessions)
            {
                return Sessions.Any(s => s != except && s.LoggedIn && string.Equals(s.Database, database, StringComparison.OrdinalIgnoreCase));
            }
        }
    }
}
