// Stand-in for the CAD system's action recorder module: a macro: its name, description and playback settings, and its actions.
namespace Autodesk.AutoCAD.MacroRecorder
{
    public class MacroNode : Node, IMacroNode
    {
        internal MacroNode(string name)
        {
            Name = name;
        }

        public string Name { get; set; }

        public string MacroDescription { get; set; } = "";

        public bool RestoreViewAtInput { get; set; } = true;

        public bool RestoreViewAfterPlayback { get; set; }

        public bool CheckInconsistency { get; set; } = true;
    }
}
