// Stand-in for the CAD system's OLE DB interop: a database connection as its native side sees it.
using System;

namespace Autodesk.AutoCAD.OleDb32
{
    public interface IOleDbConnection
    {
        void Open();
        void Close();
        void Dispose();
        object GetOleDbSchemaTable(Guid schema, object[] restrictions);
        IOleDbCommand CreateCommand();
        int State { get; }
    }
}
