// Stand-in for the CAD system's action recorder module: a document's recorder.
namespace Autodesk.AutoCAD.MacroRecorder
{
    public interface IRecorder
    {
        INode ActiveNode { get; }

        INode RootNode { get; }

        bool IsRecording { get; }

        bool PauseNextRecordedNode { get; set; }

        void StartRecording(IMacroNode macro);

        void StopRecording();
    }
}
