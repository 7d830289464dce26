// Stand-in for the CAD system's action recorder module: a system variable set.
namespace Autodesk.AutoCAD.MacroRecorder
{
    public interface ISysvarNode : INode
    {
        string Name { get; }

        object Value { get; }
    }
}
