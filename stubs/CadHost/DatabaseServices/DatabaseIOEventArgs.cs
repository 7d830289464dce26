// Stand-in for the CAD system: the file that a drawing database is saved to.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class DatabaseIOEventArgs : System.EventArgs
    {
        internal DatabaseIOEventArgs(string fileName)
        {
            FileName = fileName;
        }

        public string FileName { get; }
    }
}
