// Stands in for IBM.Data.DB2.DB2Parameter (the DB2 .NET client).
using SqliteClient;

namespace IBM.Data.DB2
{
    public class DB2Parameter : ClientParameter
    {
    }
}
