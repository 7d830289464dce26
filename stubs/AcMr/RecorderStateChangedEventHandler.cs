// Stand-in for the CAD system's action recorder module: a listener of a recorder's start and stop.
namespace Autodesk.AutoCAD.MacroRecorder
{
    public delegate void RecorderStateChangedEventHandler(object sender, System.EventArgs e);
}
