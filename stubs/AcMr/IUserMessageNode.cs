// Stand-in for the CAD system's action recorder module: a message to the user, shown at playback.
namespace Autodesk.AutoCAD.MacroRecorder
{
    public interface IUserMessageNode : INode
    {
        string Message { get; set; }
    }
}
