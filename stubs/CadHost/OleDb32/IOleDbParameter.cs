// Stand-in for the CAD system's OLE DB interop: a command parameter as its native side sees it.
namespace Autodesk.AutoCAD.OleDb32
{
    public interface IOleDbParameter
    {
        object Value { get; set; }
        int Direction { get; set; }
    }
}
