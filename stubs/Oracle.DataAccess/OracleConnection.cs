// Stands in for Oracle.DataAccess.Client.OracleConnection (ODP.NET): "Data Source" names the database, the
// SQLite file <Data Source>.mdf of the stand-in data folder; the login is not checked.
using System;
using System.Data;
using Mono.Data.Sqlite;
using SqliteClient;

namespace Oracle.DataAccess.Client
{
    public class OracleConnection : ClientConnection
    {
        protected override string DatabaseKey
        {
            get { return "Data Source"; }
        }

        public override IDbCommand CreateCommand()
        {
            return new OracleCommand(this);
        }

        /// <summary>ORA-12514: the listener does not know the service.</summary>
        protected override Exception DatabaseNotFound(string strDatabase)
        {
            return new OracleException(12514, "ORA-12514: TNS:listener does not currently know of service requested in connect descriptor (" + strDatabase + ")");
        }

        /// <summary>ORA-00001 for a unique key, ORA-00942 for a missing table, ORA-00900 for bad SQL.</summary>
        protected override Exception TranslateError(SqliteException oException)
        {
            string strMessage = oException.Message;
            int nNumber = 604;
            if (strMessage.IndexOf("UNIQUE", StringComparison.OrdinalIgnoreCase) >= 0)
            {
                nNumber = 1;
            }
            else if (strMessage.IndexOf("no such table", StringComparison.OrdinalIgnoreCase) >= 0)
            {
                nNumber = 942;
            }
            else if (strMessage.IndexOf("syntax error", StringComparison.OrdinalIgnoreCase) >= 0)
            {
                nNumber = 900;
            }
            return new OracleException(nNumber, string.Format("ORA-{0:00000}: {1}", nNumber, strMessage));
        }
    }
}
