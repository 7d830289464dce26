// Stand-in for the CAD system: the flags a command is registered with.
namespace Autodesk.AutoCAD.Runtime
{
    [System.Flags]
    public enum CommandFlags
    {
        Modal = 0,
        Transparent = 1,
        UsePickSet = 2,
        NoPaperSpace = 64
    }
}
