// Stand-in for the CAD system's action recorder module: what happened to a node (a macro started or ended its playback, a node added).
namespace Autodesk.AutoCAD.MacroRecorder
{
    public class NodeModifiedEventArgs : System.EventArgs
    {
        public enum EventId
        {
            NodeAdded,
            MacroStarted,
            MacroEnded,
            ResourceModified,
        }

        internal NodeModifiedEventArgs(INode node, EventId id)
        {
            Node = node;
            Id = id;
        }

        public INode Node { get; }

        public EventId Id { get; }
    }
}
