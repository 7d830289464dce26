// Stand-in for the CAD system's action recorder module: a listener of the macros' nodes.
namespace Autodesk.AutoCAD.MacroRecorder
{
    public delegate void NodeModifiedEventHandler(object sender, NodeModifiedEventArgs e);
}
