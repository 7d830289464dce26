// Stand-in for the CAD system: a document's lock, which a command holds while it changes the drawing
// (one command at a time here, so it guards nothing).
namespace Autodesk.AutoCAD.ApplicationServices
{
    public sealed class DocumentLock : System.IDisposable
    {
        public void Dispose()
        {
        }
    }
}
