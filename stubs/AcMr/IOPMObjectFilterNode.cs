// Stand-in for the CAD system's action recorder module: the object filter of the properties palette.
namespace Autodesk.AutoCAD.MacroRecorder
{
    public interface IOPMObjectFilterNode : INode
    {
        string EntityName { get; }
    }
}
