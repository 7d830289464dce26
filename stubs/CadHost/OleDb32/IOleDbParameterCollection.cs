// Stand-in for the CAD system's OLE DB interop: a command's parameters as its native side sees them.
namespace Autodesk.AutoCAD.OleDb32
{
    public interface IOleDbParameterCollection
    {
        IOleDbParameter Add(string parameterName, int oleDbType);
        IOleDbParameter AddParam(IOleDbParameter oleDbParameter);
    }
}
