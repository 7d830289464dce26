// Stand-in for the CAD system: a listener of the host's quit.
namespace Autodesk.AutoCAD.ApplicationServices
{
    public delegate void BeginQuitEventHandler(object sender, BeginQuitEventArgs e);
}
