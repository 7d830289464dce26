// Stand-in for the CAD system: the document that a document collection event is about.
namespace Autodesk.AutoCAD.ApplicationServices
{
    public sealed class DocumentCollectionEventArgs : System.EventArgs
    {
        internal DocumentCollectionEventArgs(Document document)
        {
            Document = document;
        }

        public Document Document { get; }
    }
}
