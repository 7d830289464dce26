// Stand-in for the CAD system: the host is about to quit.
namespace Autodesk.AutoCAD.ApplicationServices
{
    public class BeginQuitEventArgs : System.EventArgs
    {
    }
}
