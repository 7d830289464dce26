// Stand-in for the CAD system's action recorder module: a kind of node.
namespace Autodesk.AutoCAD.MacroRecorder
{
    public interface IPropertyInspectorDialogNode : INode
    {
    }
}
