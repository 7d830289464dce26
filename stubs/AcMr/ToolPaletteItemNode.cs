// Stand-in for the CAD system's action recorder module: a tool palette item used.
namespace Autodesk.AutoCAD.MacroRecorder
{
    public class ToolPaletteItemNode : Node, IToolPaletteItemNode
    {
        public string Name { get; set; }
    }
}
