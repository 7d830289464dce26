// Stands in for the SQL Server database server: one client connection. It reads TDS packets (pre-login, login,
// SQL batch, RPC, transaction manager requests, attention) and answers them.
using System;
using System.Collections.Generic;
using System.IO;
using System.Net.Sockets;
using System.Text;
using Mono.Data.Sqlite;

namespace SqlServer
{
    internal class Session
    {
        private readonly Server m_oServer;
        private readonly TcpClient m_oClient;
        private NetworkStream m_oStream;
        private int m_iPacketSize = 4096;
        private long m_lNextTransaction = 1;
        private byte[] m_abTransaction = new byte[8];

        public readonly int Spid;
        public readonly TdsWriter W = new TdsWriter();
        public Interpreter Interp;
        public bool LoggedIn;
        public string Database = "master";
        public string UserName = "", HostName = "", AppName = "";
        public SqliteConnection Db;
        public int TranCount;
        // A transaction holds a SQLite transaction only from its first write on, so that what it reads
        // keeps no lock, as under READ COMMITTED.
        public bool SqliteTransaction;
        /// <summary>
        /// Here -1 means a 20-second limit in SqliteTimeout, whereas in SQL Server -1 means waiting
        /// without limit. A set timeout is rounded up to whole seconds.
        /// </summary>
        public int LockTimeout = -1;
        public bool NoCount;
        public long LastRowCount;

        public Server Server { get { return m_oServer; } }

        public Session(Server server, TcpClient client, int spid)
        {
            m_oServer = server;
            m_oClient = client;
            Spid = spid;
            Interp = new Interpreter(this);
        }

        public void Run()
        {
            try
            {
                m_oStream = m_oClient.GetStream();
                while (true)
                {
                    byte type;
                    bool reset;
                    byte[] payload = ReadMessage(out type, out reset);
                    if (payload == null) break;
                    if (reset) Reset();
                    switch (type)
                    {
                        case 0x12: PreLogin(); break;
                        case 0x10: if (!Login(payload)) return; break;
                        case 0x01: Batch(payload); break;
                        case 0x03: Rpc(payload); break;
                        case 0x0E: TransactionRequest(payload); break;
                        // Attention gets only a done token, because each request is finished
                        // before the next packet is read. SQL Server cancels the running request.
                        case 0x06: W.Done(0xFD, TdsWriter.DoneAttn, 0, 0); W.Send(m_oStream, 4, m_iPacketSize); break;
                        default: return;
                    }
                }
            }
            catch (IOException) { }
            catch (ObjectDisposedException) { }
            catch (Exception e) { if (!m_bClosed) Console.Error.WriteLine("session {0}: {1}", Spid, e); }
            finally { Close(); }
        }

        private volatile bool m_bClosed;

        public void Close()
        {
            m_bClosed = true;
            try { m_oClient.Close(); } catch (Exception) { }
            lock (this)
            {
                if (Db != null)
                {
                    try { if (SqliteTransaction) Exec("ROLLBACK"); } catch (Exception) { }
                    Db.Dispose();
                    Db = null;
                }
                TranCount = 0;
                SqliteTransaction = false;
            }
            m_oServer.Locks.ReleaseAll(this);
            LoggedIn = false;
            m_oServer.Remove(this);
        }

        // Reads packets until the end of a message; null when the client has gone.
        private byte[] ReadMessage(out byte type, out bool reset)
        {
            var ms = new MemoryStream();
            type = 0;
            reset = false;
            var header = new byte[8];
            while (true)
            {
                if (!ReadFull(header, 8)) return null;
                type = header[0];
                // RESETCONNECTION (0x08) or RESETCONNECTIONSKIPTRAN (0x10): a pooled connection is handed on
                if (ms.Length == 0) reset = (header[1] & 0x18) != 0;
                int len = (header[2] << 8 | header[3]) - 8;
                var body = new byte[len];
                if (!ReadFull(body, len)) return null;
                ms.Write(body, 0, len);
                if ((header[1] & 1) != 0) return ms.ToArray();
            }
        }

        private bool ReadFull(byte[] buf, int len)
        {
            int pos = 0;
            while (pos < len)
            {
                int n = m_oStream.Read(buf, pos, len - pos);
                if (n <= 0) return false;
                pos += n;
            }
            return true;
        }

        private string m_strLoginDatabase;

        // A pooled connection starts again as it was after its login.
        private void Reset()
        {
            // Both reset flags roll back an open transaction here, whereas RESETCONNECTIONSKIPTRAN
            // on SQL Server keeps it. Only these options and the database are restored.
            if (TranCount > 0) RollbackTransaction();
            W.Truncate();
            NoCount = false;
            LockTimeout = -1;
            if (!Database.Equals(m_strLoginDatabase, StringComparison.OrdinalIgnoreCase)) OpenDatabase(m_strLoginDatabase);
        }

        private void Send() { W.Send(m_oStream, 4, m_iPacketSize); }

        private void PreLogin()
        {
            // VERSION, ENCRYPTION (not supported), INSTOPT, THREADID, MARS, terminator.
            var options = new List<byte[]>
            {
                new byte[] { 11, 0, 0x0B, 0xB8, 0, 0 },
                new byte[] { 2 },
                new byte[] { 0 },
                new byte[0],
                new byte[] { 0 },
            };
            var ms = new MemoryStream();
            int offset = options.Count * 5 + 1;
            for (int i = 0; i < options.Count; i++)
            {
                ms.WriteByte((byte)i);
                ms.WriteByte((byte)(offset >> 8)); ms.WriteByte((byte)offset);
                ms.WriteByte((byte)(options[i].Length >> 8)); ms.WriteByte((byte)options[i].Length);
                offset += options[i].Length;
            }
            ms.WriteByte(0xFF);
            foreach (byte[] o in options) ms.Write(o, 0, o.Length);
            W.W.Write(ms.ToArray());
            Send();
        }

        private static string LoginString(byte[] p, int at, bool password = false)
        {
            int ib = BitConverter.ToUInt16(p, at), cch = BitConverter.ToUInt16(p, at + 2);
            if (cch == 0 || ib + cch * 2 > p.Length) return "";
            var b = new byte[cch * 2];
            Array.Copy(p, ib, b, 0, b.Length);
            if (password)
            {
                for (int i = 0; i < b.Length; i++)
                {
                    int x = b[i] ^ 0xA5;
                    b[i] = (byte)(((x << 4) | (x >> 4)) & 0xFF);
                }
            }
            return Encoding.Unicode.GetString(b);
        }

        private bool Login(byte[] p)
        {
            // Only the packet size, host, user, password, application and database are read from
            // the login record; the TDS version, language and other fields are ignored. The user
            // is checked against the one configured login only.
            int packetSize = BitConverter.ToInt32(p, 8);
            HostName = LoginString(p, 36);
            UserName = LoginString(p, 40);
            string password = LoginString(p, 44, true);
            AppName = LoginString(p, 48);
            string database = LoginString(p, 68);
            if (UserName != m_oServer.User || password != m_oServer.Password)
            {
                W.Message(true, 18456, 1, 14, "Login failed for user '" + UserName + "'.", m_oServer.Name, "", 1);
                W.Done(0xFD, TdsWriter.DoneError, 0, 0);
                Send();
                return false;
            }
            if (string.IsNullOrEmpty(database)) database = "master";
            string file = m_oServer.DatabaseFile(database);
            if (file == null)
            {
                W.Message(true, 4060, 1, 11, "Cannot open database \"" + database + "\" requested by the login. The login failed.", m_oServer.Name, "", 1);
                W.Message(true, 18456, 1, 14, "Login failed for user '" + UserName + "'.", m_oServer.Name, "", 1);
                W.Done(0xFD, TdsWriter.DoneError, 0, 0);
                Send();
                return false;
            }
            OpenDatabase(System.IO.Path.GetFileNameWithoutExtension(file));
            m_strLoginDatabase = Database;
            LoggedIn = true;
            W.EnvChange(1, Database, "master");
            W.Message(false, 5701, 2, 0, "Changed database context to '" + Database + "'.", m_oServer.Name, "", 1);
            W.EnvChange(7, TdsType.DefaultCollation, new byte[0]);
            W.EnvChange(2, "us_english", "");
            W.LoginAck("Microsoft SQL Server");
            if (packetSize >= 512 && packetSize <= 32767)
            {
                W.EnvChange(4, packetSize.ToString(), m_iPacketSize.ToString());
            }
            W.Done(0xFD, 0, 0, 0);
            Send();
            if (packetSize >= 512 && packetSize <= 32767) m_iPacketSize = packetSize;
            return true;
        }

        // Opens the SQLite file of a database as this session's connection.
        public void OpenDatabase(string name)
        {
            string file = m_oServer.DatabaseFile(name);
            if (file == null) throw new SqlError(911, "Database '" + name + "' does not exist. Make sure that the name is entered correctly.");
            if (TranCount > 0 && Db != null) throw new SqlError(226, "USE statement not allowed within multi-statement transaction.");
            lock (this)
            {
                if (Db != null) Db.Dispose();
                Db = new SqliteConnection("Data Source=" + file + ";Version=3;Pooling=False");
                Db.Open();
            }
            Database = System.IO.Path.GetFileNameWithoutExtension(file);
            Exec("PRAGMA foreign_keys = ON");
            Exec("ATTACH DATABASE ':memory:' AS sys");
            Exec("ATTACH DATABASE ':memory:' AS INFORMATION_SCHEMA");
            Catalog.CreateTables(this);
        }

        public void Exec(string sql)
        {
            using (var cmd = new SqliteCommand(sql, Db) { CommandTimeout = SqliteTimeout }) cmd.ExecuteNonQuery();
        }

        // Seconds that a statement waits for a SQLite lock held by another session: LOCK_TIMEOUT, or 20.
        public int SqliteTimeout { get { return LockTimeout < 0 ? 20 : Math.Max(1, (LockTimeout + 999) / 1000); } }

        private static int SkipHeaders(byte[] p)
        {
            return BitConverter.ToInt32(p, 0);
        }

        private void Batch(byte[] p)
        {
            int start = SkipHeaders(p);
            string sql = Encoding.Unicode.GetString(p, start, p.Length - start);
            try { Interp.RunBatch(sql, Interpreter.NewVars(), false); }
            catch (SqlError e) { Error(e, null); }
            W.Done(0xFD, W.HasError ? TdsWriter.DoneError : (ushort)0, 0, 0);
            Send();
        }

        public void Error(SqlError e, string proc)
        {
            W.Message(true, e.Number, e.State, e.Class, e.Message, m_oServer.Name, proc, 1);
        }

        private void Rpc(byte[] p)
        {
            var r = new BinaryReader(new MemoryStream(p), Encoding.Unicode);
            r.BaseStream.Position = SkipHeaders(p);
            while (r.BaseStream.Position < p.Length)
            {
                string name;
                int nameLen = r.ReadUInt16();
                if (nameLen == 0xFFFF)
                {
                    int id = r.ReadUInt16();
                    // Of the numbered system procedures only number 10, sp_executesql, gets its
                    // name. Any other number goes on to the interpreter as the name "#proc" plus
                    // that number.
                    name = id == 10 ? "sp_executesql" : "#proc" + id;
                }
                else name = Encoding.Unicode.GetString(r.ReadBytes(nameLen * 2));
                // The option flags are read and ignored, so recompile or no-metadata requests
                // change nothing here.
                r.ReadUInt16();
                var parameters = new List<Parameter>();
                SqlError parseError = null;
                try
                {
                    while (r.BaseStream.Position < p.Length)
                    {
                        byte next = p[r.BaseStream.Position];
                        if (next == 0x80 || next == 0xFF) { r.ReadByte(); break; }
                        var prm = new Parameter();
                        prm.Name = Encoding.Unicode.GetString(r.ReadBytes(r.ReadByte() * 2));
                        prm.Output = (r.ReadByte() & 1) != 0;
                        prm.Type = TdsType.Read(r);
                        prm.Value = prm.Type.ReadValue(r);
                        parameters.Add(prm);
                    }
                }
                catch (SqlError e) { parseError = e; r.BaseStream.Position = p.Length; }
                try
                {
                    if (parseError != null) throw parseError;
                    int status = Interp.CallProcedure(name, parameters);
                    W.ReturnStatus(status);
                    for (int i = 0; i < parameters.Count; i++)
                    {
                        if (parameters[i].Output) W.ReturnValue(i, parameters[i].Name, parameters[i].Type, parameters[i].Value);
                    }
                    W.Done(0xFE, TdsWriter.DoneMore, 0, 0);
                }
                catch (SqlError e)
                {
                    Error(e, name);
                    W.Done(0xFE, TdsWriter.DoneError | TdsWriter.DoneMore, 0, 0);
                }
            }
            W.Done(0xFD, W.HasError ? TdsWriter.DoneError : (ushort)0, 0, 0);
            Send();
        }

        private void TransactionRequest(byte[] p)
        {
            var r = new BinaryReader(new MemoryStream(p), Encoding.Unicode);
            r.BaseStream.Position = SkipHeaders(p);
            int request = r.ReadUInt16();
            try
            {
                switch (request)
                {
                    // The isolation level and name that a begin request carries are not read, and
                    // the name in a commit or rollback request is discarded. So a rollback always
                    // ends the whole transaction here.
                    case 5: BeginTransaction(); break;
                    case 7:
                    case 8:
                        {
                            Encoding.Unicode.GetString(r.ReadBytes(r.ReadByte() * 2));
                            bool beginNew = r.BaseStream.Position < p.Length && (r.ReadByte() & 1) != 0;
                            if (request == 7) CommitTransaction(); else RollbackTransaction();
                            if (beginNew) BeginTransaction();
                            break;
                        }
                    // Only begin, commit and rollback are supported. The save, promote and
                    // distributed requests that SQL Server accepts fail with this error.
                    default: throw new SqlError(8016, "Transaction manager request " + request + " is not supported.");
                }
            }
            catch (SqlError e) { Error(e, null); }
            W.Done(0xFD, W.HasError ? TdsWriter.DoneError : (ushort)0, 0, 0);
            Send();
        }

        public void BeginTransaction()
        {
            if (TranCount == 0)
            {
                m_abTransaction = BitConverter.GetBytes(((long)Spid << 32) | m_lNextTransaction++);
                W.EnvChange(8, m_abTransaction, new byte[0]);
            }
            TranCount++;
        }

        // Starts the SQLite transaction before the first write of an open transaction.
        public void BeforeWrite()
        {
            if (TranCount == 0 || SqliteTransaction) return;
            try { Exec("BEGIN IMMEDIATE"); }
            catch (SqliteException e) { throw Interpreter.Translate(e); }
            SqliteTransaction = true;
        }

        public void CommitTransaction()
        {
            if (TranCount == 0) throw new SqlError(3902, "The COMMIT TRANSACTION request has no corresponding BEGIN TRANSACTION.");
            if (--TranCount > 0) return;
            try { if (SqliteTransaction) Exec("COMMIT"); }
            catch (SqliteException e) { TranCount = 1; throw Interpreter.Translate(e); }
            SqliteTransaction = false;
            W.EnvChange(9, new byte[0], m_abTransaction);
            m_oServer.Locks.ReleaseAll(this);
        }

        public void RollbackTransaction()
        {
            if (TranCount == 0) throw new SqlError(3903, "The ROLLBACK TRANSACTION request has no corresponding BEGIN TRANSACTION.");
            TranCount = 0;
            try { if (SqliteTransaction) Exec("ROLLBACK"); } catch (SqliteException) { }
            SqliteTransaction = false;
            W.EnvChange(10, new byte[0], m_abTransaction);
            m_oServer.Locks.ReleaseAll(this);
        }
    }
}
