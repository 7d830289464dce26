// Stand-in for the CAD system: the open documents; the stand-in has one open document at a time.
namespace Autodesk.AutoCAD.ApplicationServices
{
    public sealed class DocumentCollection
    {
        internal DocumentCollection()
        {
        }

        public Document MdiActiveDocument { get; internal set; }
    }
}
