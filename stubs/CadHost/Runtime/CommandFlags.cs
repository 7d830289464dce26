// Stand-in for the CAD system: the flags a command is registered with.
namespace Autodesk.AutoCAD.Runtime
{
    [System.Flags]
    public enum CommandFlags
    {
        Modal = 0,
        Transparent = 1,
        NoBlockEditor = 0x8000000
    }
}
