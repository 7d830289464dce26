// Stand-in for the CAD system's action recorder module: a macro: the root of its tree.
namespace Autodesk.AutoCAD.MacroRecorder
{
    public interface IMacroNode : IMacroBaseNode
    {
        string MacroDescription { get; set; }

        bool RestoreViewAtInput { get; set; }

        bool RestoreViewAfterPlayback { get; set; }

        bool CheckInconsistency { get; set; }
    }
}
