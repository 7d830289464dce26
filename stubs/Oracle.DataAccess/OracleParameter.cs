// Stands in for Oracle.DataAccess.Client.OracleParameter (ODP.NET).
using SqliteClient;

namespace Oracle.DataAccess.Client
{
    public class OracleParameter : ClientParameter
    {
        public OracleDbType OracleDbType { get; set; } = OracleDbType.NVarchar2;
    }
}
