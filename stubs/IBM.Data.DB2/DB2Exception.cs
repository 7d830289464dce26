// Stands in for IBM.Data.DB2.DB2Exception (the DB2 .NET client): the SQLSTATE of each error.
using System;
using SqliteClient;

namespace IBM.Data.DB2
{
    public class DB2Exception : Exception
    {
        internal DB2Exception(string strSQLState, string strMessage) : base(strMessage)
        {
            Errors = new ClientErrorCollection<DB2Error>(new DB2Error(strSQLState));
        }

        public ClientErrorCollection<DB2Error> Errors { get; private set; }
    }
}
