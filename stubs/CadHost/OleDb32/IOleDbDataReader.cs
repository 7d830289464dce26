// Stand-in for the CAD system's OLE DB interop: a forward-only reader as its native side sees it.
namespace Autodesk.AutoCAD.OleDb32
{
    public interface IOleDbDataReader
    {
        bool Read();
        object GetObject(string name);
        void Close();
    }
}
