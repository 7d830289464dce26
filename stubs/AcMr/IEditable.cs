// Stand-in for the CAD system's action recorder module: a node whose value may be edited.
namespace Autodesk.AutoCAD.MacroRecorder
{
    public interface IEditable : INode
    {
        bool IsEditable { get; }

        void SetValue(string value);
    }
}
