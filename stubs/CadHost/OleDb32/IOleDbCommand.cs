// Stand-in for the CAD system's OLE DB interop: a command as its native side sees it.
namespace Autodesk.AutoCAD.OleDb32
{
    public interface IOleDbCommand
    {
        string CommandText { get; set; }
        int CommandType { get; set; }
        int ExecuteNonQuery();
        void Dispose();
        IOleDbParameterCollection Parameters { get; }
        IOleDbDataReader ExecuteReader();
    }
}
