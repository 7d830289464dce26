// Stand-in for the CAD system's action recorder module: a listener of the collection of macros.
namespace Autodesk.AutoCAD.MacroRecorder
{
    public delegate void MacroNameCollectionEventHandler(object sender, MacroProxyModifiedEventArgs e);
}
