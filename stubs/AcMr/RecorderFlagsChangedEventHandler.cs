// Stand-in for the CAD system's action recorder module: a listener of the state flags.
namespace Autodesk.AutoCAD.MacroRecorder
{
    public delegate void RecorderFlagsChangedEventHandler(object sender, System.EventArgs e);
}
