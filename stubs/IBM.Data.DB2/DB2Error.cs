// Stands in for IBM.Data.DB2.DB2Error (the DB2 .NET client).
namespace IBM.Data.DB2
{
    public class DB2Error
    {
        internal DB2Error(string strSQLState)
        {
            SQLState = strSQLState;
        }

        public string SQLState { get; private set; }
    }
}
