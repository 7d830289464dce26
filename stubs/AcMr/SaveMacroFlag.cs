// Stand-in for the CAD system's action recorder module: how a macro is saved.
namespace Autodesk.AutoCAD.MacroRecorder
{
    [System.Flags]
    public enum SaveMacroFlag
    {
        None = 0,
        ReplaceExisting = 1,
        SaveOptions = 2,
        OverwriteMacro = ReplaceExisting,
        AllowOverwrite = ReplaceExisting,
        NoPlayMacro = 4,
        SaveMacro = 8,
        Silent = 16,
    }
}
