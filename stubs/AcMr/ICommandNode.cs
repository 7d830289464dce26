// Stand-in for the CAD system's action recorder module: a recorded command.
namespace Autodesk.AutoCAD.MacroRecorder
{
    public interface ICommandNode : INode
    {
        string CommandNameDisplay { get; }
    }
}
