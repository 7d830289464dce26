// Stands in for the error collections of the Oracle (ODP.NET) and DB2 .NET clients: the errors of an
// exception, by index.
using System.Collections.Generic;

namespace SqliteClient
{
    public class ClientErrorCollection<TError>
    {
        private readonly List<TError> m_oErrors;

        public ClientErrorCollection(params TError[] aoErrors)
        {
            m_oErrors = new List<TError>(aoErrors);
        }

        public TError this[int nIndex]
        {
            get { return m_oErrors[nIndex]; }
        }
    }
}
