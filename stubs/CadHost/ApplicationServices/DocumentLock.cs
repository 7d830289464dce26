// Stand-in for the CAD system: a lock on a document while a session command works on it.
namespace Autodesk.AutoCAD.ApplicationServices
{
    public sealed class DocumentLock : System.IDisposable
    {
        internal DocumentLock(Document document)
        {
            Document = document;
        }

        internal Document Document { get; }

        public void Dispose()
        {
        }
    }
}
