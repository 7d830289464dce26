// Stands in for IBM.Data.DB2.DB2Connection (the DB2 .NET client): "Database" names the database, the
// SQLite file <Database>.mdf of the stand-in data folder; server and login are not checked.
using System;
using System.Data;
using Mono.Data.Sqlite;
using SqliteClient;

namespace IBM.Data.DB2
{
    public class DB2Connection : ClientConnection
    {
        protected override string DatabaseKey
        {
            get { return "Database"; }
        }

        public override IDbCommand CreateCommand()
        {
            return new DB2Command(this);
        }

        /// <summary>SQLSTATE 08004: the server rejected the connection (SQL30061N, database not found).</summary>
        protected override Exception DatabaseNotFound(string strDatabase)
        {
            return new DB2Exception("08004", "SQL30061N The database alias or database name \"" + strDatabase + "\" was not found at the remote node.");
        }

        /// <summary>SQLSTATE 23505 for a unique key, 42704 for a missing table, 42601 for bad SQL.</summary>
        protected override Exception TranslateError(SqliteException oException)
        {
            string strMessage = oException.Message;
            string strState = "58004";
            if (strMessage.IndexOf("UNIQUE", StringComparison.OrdinalIgnoreCase) >= 0)
            {
                strState = "23505";
            }
            else if (strMessage.IndexOf("no such table", StringComparison.OrdinalIgnoreCase) >= 0)
            {
                strState = "42704";
            }
            else if (strMessage.IndexOf("syntax error", StringComparison.OrdinalIgnoreCase) >= 0)
            {
                strState = "42601";
            }
            return new DB2Exception(strState, "SQLSTATE=" + strState + " " + strMessage);
        }
    }
}
