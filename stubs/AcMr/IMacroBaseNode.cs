// Stand-in for the CAD system's action recorder module: a node that holds actions (a macro).
namespace Autodesk.AutoCAD.MacroRecorder
{
    public interface IMacroBaseNode : INode
    {
        string Name { get; set; }
    }
}
