// Stand-in for the CAD system's action recorder module: its state flags.
namespace Autodesk.AutoCAD.MacroRecorder
{
    [System.Flags]
    public enum RecorderFlags
    {
        None = 0,
        DisabledActionRecorder = 1,
        PlaybackActive = 2,
        Recording = 4,
    }
}
