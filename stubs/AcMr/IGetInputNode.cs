// Stand-in for the CAD system's action recorder module: a value given at a prompt.
namespace Autodesk.AutoCAD.MacroRecorder
{
    public interface IGetInputNode : INode
    {
        string GetValueAsString(bool forDisplay);

        string PromptDisplay { get; }

        RETURNSTATUS ReturnStatus { get; }

        Autodesk.AutoCAD.Internal.PreviousInput.PreviousInput.InputModes InputMode { get; }

        bool Paused { get; set; }
    }
}
