// Stand-in for the CAD system's action recorder module: a dialog used.
namespace Autodesk.AutoCAD.MacroRecorder
{
    public interface IModalDialogNode : INode
    {
        string Title { get; }

        bool CanAutomated { get; }
    }
}
