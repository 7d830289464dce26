// Stand-in for the CAD system's action recorder module: a message to the user, shown on the command line at playback.
namespace Autodesk.AutoCAD.MacroRecorder
{
    public class UserMessageNode : Node, IUserMessageNode
    {
        public string Message { get; set; } = "";
    }
}
