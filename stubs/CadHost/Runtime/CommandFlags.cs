// Stand-in for the CAD system: the flags a command is registered with.
namespace Autodesk.AutoCAD.Runtime
{
    [System.Flags]
    public enum CommandFlags
    {
        Modal = 0,
        Transparent = 1,
        UsePickSet = 2,
        Session = 4,
        NoPerspective = 8,
        NoTileMode = 16,
        NoPaperSpace = 32,
        NoInternalLock = 64,
        ActionMacro = 0x400000,
        NoActionRecording = 0x800000,
        NoBlockEditor = 0x8000000
    }
}
