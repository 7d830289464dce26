// Stand-in for the CAD system's OLE DB interop: the factory that its native side asks for connections, commands and parameters.
namespace Autodesk.AutoCAD.OleDb32
{
    public interface IJetDbMgr
    {
        IOleDbConnection CreateOleDbConnection(string initString);
        IOleDbCommand CreateOleDbCommand(string commandString, IOleDbConnection pOleDbConn);
        IOleDbParameter CreateOleDbParameter(string paramString, int lOleDbType);
    }
}
