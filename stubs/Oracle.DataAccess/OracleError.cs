// Stands in for Oracle.DataAccess.Client.OracleError (ODP.NET).
namespace Oracle.DataAccess.Client
{
    /// <summary>
    /// Holds only Number, unlike ODP.NET's OracleError, which also carries Message.
    /// </summary>
    public class OracleError
    {
        internal OracleError(int nNumber)
        {
            Number = nNumber;
        }

        public int Number { get; private set; }
    }
}
