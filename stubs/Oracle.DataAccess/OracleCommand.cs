// Stands in for Oracle.DataAccess.Client.OracleCommand (ODP.NET).
using System.Data;
using SqliteClient;

namespace Oracle.DataAccess.Client
{
    /// <summary>
    /// Commands for the SQLite-backed OracleConnection; parameters are OracleParameter.
    /// </summary>
    public class OracleCommand : ClientCommand
    {
        internal OracleCommand(OracleConnection oConnection) : base(oConnection)
        {
        }

        public override IDbDataParameter CreateParameter()
        {
            return new OracleParameter();
        }
    }
}
