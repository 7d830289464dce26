// Stand-in for the CAD system's action recorder module: a layout switched to.
namespace Autodesk.AutoCAD.MacroRecorder
{
    public interface ILayoutEventNode : INode
    {
        string Name { get; }

        LayoutEventType EventType { get; }
    }
}
