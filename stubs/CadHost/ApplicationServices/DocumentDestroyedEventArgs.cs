// Stand-in for the CAD system: the file of a document that has been closed.
namespace Autodesk.AutoCAD.ApplicationServices
{
    public sealed class DocumentDestroyedEventArgs : System.EventArgs
    {
        internal DocumentDestroyedEventArgs(string fileName)
        {
            FileName = fileName;
        }

        public string FileName { get; }
    }
}
