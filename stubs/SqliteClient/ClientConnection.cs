// Stands in for the connection part that the Oracle (ODP.NET) and DB2 .NET clients share: a database is
// the SQLite file <name>.mdf in the stand-in data folder (environment variable STANDIN_DATA_DIR, else the
// folder Data beside the program), the store that stubs/SqlServer keeps its databases in; the client's catalog
// views are read from SQLite's own when it opens.
using System;
using System.Data;
using System.IO;
using System.Text.RegularExpressions;
using Mono.Data.Sqlite;

namespace SqliteClient
{
    public abstract class ClientConnection : IDbConnection
    {
        private SqliteConnection m_oSqlite;

        public string ConnectionString { get; set; } = "";

        public int ConnectionTimeout
        {
            get { return 15; }
        }

        /// <summary>The connection string key that names the database.</summary>
        protected abstract string DatabaseKey { get; }

        /// <summary>The client's error for a database that does not exist.</summary>
        protected abstract Exception DatabaseNotFound(string strDatabase);

        /// <summary>The client's error for a failed SQLite statement.</summary>
        protected abstract Exception TranslateError(SqliteException oException);

        public string Database
        {
            get { return Setting(DatabaseKey); }
        }

        public ConnectionState State
        {
            get { return m_oSqlite == null ? ConnectionState.Closed : m_oSqlite.State; }
        }

        public static string DataDir
        {
            get { return Environment.GetEnvironmentVariable("STANDIN_DATA_DIR") ?? Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data"); }
        }

        /// <summary>A value of the connection string; keys ignore case.</summary>
        public string Setting(string strKey)
        {
            foreach (string strPart in ConnectionString.Split(';'))
            {
                string[] astrPair = strPart.Split(new[] { '=' }, 2);
                if (astrPair.Length == 2 && astrPair[0].Trim().Equals(strKey, StringComparison.OrdinalIgnoreCase))
                {
                    return astrPair[1].Trim();
                }
            }
            return string.Empty;
        }

        public void Open()
        {
            string strFile = Path.Combine(DataDir, Database + ".mdf");
            if (Database.Length == 0 || !File.Exists(strFile))
            {
                throw DatabaseNotFound(Database);
            }
            m_oSqlite = new SqliteConnection("Data Source=" + strFile);
            m_oSqlite.Open();
            ClientProcedure.ListParameters(m_oSqlite);
            foreach (string strView in CatalogViews)
            {
                using (SqliteCommand oCommand = m_oSqlite.CreateCommand())
                {
                    oCommand.CommandText = "CREATE TEMP TABLE " + strView;
                    oCommand.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// The catalog views of the client's system over SQLite's own (pragma_table_info and the
        /// like), "name AS SELECT ..." each; they are read into TEMP tables when the connection opens
        /// (SQLite's DISTINCT over views of pragma functions returns no rows).
        /// </summary>
        protected virtual string[] CatalogViews
        {
            get { return new string[0]; }
        }

        /// <summary>The statement text as SQLite takes it: N'...' (a national character literal of both systems) is a plain literal.</summary>
        protected virtual string RewriteStatement(string strSql)
        {
            return Regex.Replace(strSql, @"(?<![\w'])N'", "'");
        }

        /// <summary>The schema of the connection's user, for the catalog views.</summary>
        protected string SchemaName(string strUserKey)
        {
            return "'" + Setting(strUserKey).ToUpperInvariant().Replace("'", "''") + "'";
        }

        public void Close()
        {
            if (m_oSqlite != null)
            {
                m_oSqlite.Close();
                m_oSqlite.Dispose();
                m_oSqlite = null;
            }
        }

        public IDbTransaction BeginTransaction()
        {
            return Sqlite.BeginTransaction();
        }

        /// <summary>SQLite transactions are serializable whatever level is asked for.</summary>
        public IDbTransaction BeginTransaction(IsolationLevel eLevel)
        {
            return Sqlite.BeginTransaction();
        }

        public void ChangeDatabase(string strDatabase)
        {
            throw new NotSupportedException("ChangeDatabase");
        }

        public abstract IDbCommand CreateCommand();

        public void Dispose()
        {
            Close();
        }

        internal SqliteConnection Sqlite
        {
            get
            {
                if (m_oSqlite == null)
                {
                    throw new InvalidOperationException("The connection is not open.");
                }
                return m_oSqlite;
            }
        }

        internal string Rewrite(string strSql)
        {
            return RewriteStatement(strSql);
        }

        internal Exception Translate(SqliteException oException)
        {
            return TranslateError(oException);
        }
    }
}
