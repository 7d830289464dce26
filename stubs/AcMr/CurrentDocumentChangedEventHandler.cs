// Stand-in for the CAD system's action recorder module: a listener of the documents' changes.
namespace Autodesk.AutoCAD.MacroRecorder
{
    public delegate void CurrentDocumentChangedEventHandler(object sender, DocumentEventArgs e);
}
