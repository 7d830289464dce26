// Stand-in for the CAD system's action recorder module: what it keeps for a document: its recorder.
namespace Autodesk.AutoCAD.MacroRecorder
{
    internal class DocumentData : IDocumentData
    {
        internal DocumentData(Autodesk.AutoCAD.ApplicationServices.Document document)
        {
            Doc = document;
            MacroRecorder = new Recorder(document);
        }

        public Autodesk.AutoCAD.ApplicationServices.Document Doc { get; }

        public IRecorder MacroRecorder { get; }
    }
}
