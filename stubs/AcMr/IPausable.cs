// Stand-in for the CAD system's action recorder module: a node that may pause for the user's input at playback.
namespace Autodesk.AutoCAD.MacroRecorder
{
    public interface IPausable
    {
        bool Paused { get; set; }

        bool CanPause { get; }
    }
}
