// Stand-in for the CAD system's action recorder module: a listener of the list of recently played macros.
namespace Autodesk.AutoCAD.MacroRecorder
{
    public delegate void MacroMRUListEventHandler(object sender, MacroMRUListEventArgs e);
}
