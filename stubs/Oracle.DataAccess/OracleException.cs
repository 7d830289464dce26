// Stands in for Oracle.DataAccess.Client.OracleException (ODP.NET): the error number of each error.
using System;
using SqliteClient;

namespace Oracle.DataAccess.Client
{
    public class OracleException : Exception
    {
        internal OracleException(int nNumber, string strMessage) : base(strMessage)
        {
            Errors = new ClientErrorCollection<OracleError>(new OracleError(nNumber));
        }

        public ClientErrorCollection<OracleError> Errors { get; private set; }
    }
}
