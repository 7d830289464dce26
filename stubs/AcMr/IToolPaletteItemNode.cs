// Stand-in for the CAD system's action recorder module: a tool palette item used.
namespace Autodesk.AutoCAD.MacroRecorder
{
    public interface IToolPaletteItemNode : INode
    {
        string Name { get; }
    }
}
