// Stand-in for the CAD system's action recorder module: what happened to a layout.
namespace Autodesk.AutoCAD.MacroRecorder
{
    public enum LayoutEventType
    {
        Activated,
    }
}
