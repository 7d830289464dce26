// Stand-in for the CAD system's action recorder module: a document's recorder. While it records, each command that the host has
// run to its end goes into the macro as a command node, unless a command with NoActionRecording (the
// recorder's own) runs; a pending pause (ACTUSERINPUT) goes on the next recorded node.
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.Runtime;

namespace Autodesk.AutoCAD.MacroRecorder
{
    internal class Recorder : IRecorder
    {
        private readonly Document document;
        private MacroNode macro;

        internal Recorder(Document document)
        {
            this.document = document;
        }

        /// <summary>The node that the recording goes into: the macro.</summary>
        public INode ActiveNode => macro;

        public INode RootNode => macro;

        public bool IsRecording { get; private set; }

        public bool PauseNextRecordedNode { get; set; }

        public void StartRecording(IMacroNode macro)
        {
            this.macro = (MacroNode)macro;
            IsRecording = true;
            PauseNextRecordedNode = false;
            document.CommandEnded += OnCommandEnded;
            RecorderServices.Instance().OnRecorderStateChanged(this);
        }

        public void StopRecording()
        {
            document.CommandEnded -= OnCommandEnded;
            IsRecording = false;
            PauseNextRecordedNode = false;
            RecorderServices.Instance().OnRecorderStateChanged(this);
        }

        private void OnCommandEnded(object sender, CommandEventArgs e)
        {
            if (Autodesk.AutoCAD.Internal.Utils.IsInCommandStack(CommandFlags.NoActionRecording | CommandFlags.ActionMacro))
                return;
            Add(new CommandNode(e.GlobalCommandName));
        }

        /// <summary>Adds the node at the end of the macro; it takes a pending pause.</summary>
        internal void Add(Node node)
        {
            if (PauseNextRecordedNode && node is CommandNode command)
            {
                command.Paused = true;
                PauseNextRecordedNode = false;
            }
            macro.Children.Add(node);
            RecorderServices.Instance().OnNodeModified(macro, node, NodeModifiedEventArgs.EventId.NodeAdded);
        }
    }
}
