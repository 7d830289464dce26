// Stands in for IBM.Data.DB2.DB2Command (the DB2 .NET client).
using System.Data;
using SqliteClient;

namespace IBM.Data.DB2
{
    public class DB2Command : ClientCommand
    {
        internal DB2Command(DB2Connection oConnection) : base(oConnection)
        {
        }

        public override IDbDataParameter CreateParameter()
        {
            return new DB2Parameter();
        }
    }
}
