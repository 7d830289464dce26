// Stands in for the parameter collection of the Oracle (ODP.NET) and DB2 .NET clients: parameters by
// position and by name.
using System.Collections;
using System.Data;

namespace SqliteClient
{
    public class ClientParameterCollection : ArrayList, IDataParameterCollection
    {
        public object this[string strName]
        {
            get { return this[IndexOf(strName)]; }
            set { this[IndexOf(strName)] = value; }
        }

        public bool Contains(string strName)
        {
            return IndexOf(strName) >= 0;
        }

        public int IndexOf(string strName)
        {
            for (int i = 0; i < Count; i++)
            {
                if (((IDataParameter)this[i]).ParameterName == strName)
                {
                    return i;
                }
            }
            return -1;
        }

        public void RemoveAt(string strName)
        {
            RemoveAt(IndexOf(strName));
        }
    }
}
