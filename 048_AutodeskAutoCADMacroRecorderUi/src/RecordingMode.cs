using Autodesk.AutoCAD.ApplicationServices;

namespace Autodesk.AutoCAD.MacroRecorderUi
{
    /// <summary>
    /// The per-document recorder mode. Idle is the default value.
    /// </summary>
    public enum RecordingMode
    {
        Idle,
        Recording,
        Playback,
        // Names under which the commands and the tree read the idle mode.
        NotRunning = Idle,
        Stopped = Idle
    }

}
