// Stand-in for the CAD system's action recorder module: the recorder's services as the user interface reaches them.
using Autodesk.AutoCAD.ApplicationServices;

namespace Autodesk.AutoCAD.MacroRecorder
{
    public interface IRecorderServices
    {
        MacroManager Macros { get; }

        RecorderFlags RecorderFlags { get; }

        TaskDialogUtil TaskDialogUtilities { get; }

        IDocumentData GetDocumentData();

        IDocumentData GetDocumentData(Document document);
    }
}
