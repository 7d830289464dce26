// Stand-in for the CAD system's action recorder module: a document that was made, activated or closed.
namespace Autodesk.AutoCAD.MacroRecorder
{
    public class DocumentEventArgs : System.EventArgs
    {
        public enum EventId
        {
            DocumentCreated,
            DocumentActivated,
            DocumentDestroyed,
        }

        internal DocumentEventArgs(IDocumentData data, EventId id)
        {
            docData = data;
            Id = id;
        }

        public readonly IDocumentData docData;

        public EventId Id { get; }
    }
}
