// Stand-in for the CAD system's action recorder module: what it keeps for a document.
namespace Autodesk.AutoCAD.MacroRecorder
{
    public interface IDocumentData
    {
        Autodesk.AutoCAD.ApplicationServices.Document Doc { get; }

        IRecorder MacroRecorder { get; }
    }
}
