// Stand-in for the CAD system's action recorder module: a recorded command (by its global name), which pauses for the user's input
// at playback when it was marked so (ACTUSERINPUT).
namespace Autodesk.AutoCAD.MacroRecorder
{
    public class CommandNode : Node, ICommandNode, IPausable
    {
        internal CommandNode(string globalName)
        {
            GlobalName = globalName;
        }

        internal string GlobalName { get; }

        public string CommandNameDisplay => GlobalName;

        public bool Paused { get; set; }

        public bool CanPause => true;
    }
}
