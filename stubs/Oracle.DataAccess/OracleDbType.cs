// Stands in for Oracle.DataAccess.Client.OracleDbType (ODP.NET): the types the database layer binds.
namespace Oracle.DataAccess.Client
{
    public enum OracleDbType
    {
        Blob,
        Double,
        Int16,
        Int32,
        NClob,
        NVarchar2,
        RefCursor,
        TimeStamp,
    }
}
