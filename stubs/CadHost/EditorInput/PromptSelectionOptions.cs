// Stand-in for the CAD system: how a selection prompt asks.
namespace Autodesk.AutoCAD.EditorInput
{
    public sealed class PromptSelectionOptions
    {
        public string MessageForAdding { get; set; }

        /// <summary>Picks take what lies under the point; with handles as picks this changes nothing.</summary>
        public bool SinglePickInSpace { get; set; }

        /// <summary>The first pick ends the selection.</summary>
        public bool SingleOnly { get; set; }

        /// <summary>The stand-in picks whole entities of model space on layer "0", which is never locked: these change nothing.</summary>
        public bool AllowSubSelections { get; set; }

        public bool RejectObjectsFromNonCurrentSpace { get; set; }

        public bool RejectObjectsOnLockedLayers { get; set; }
    }
}
