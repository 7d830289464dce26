// Stand-in for the CAD system: how a selection prompt asks.
namespace Autodesk.AutoCAD.EditorInput
{
    public sealed class PromptSelectionOptions
    {
        public string MessageForAdding { get; set; }

        /// <summary>Picks take what lies under the point; with handles as picks this changes nothing.</summary>
        public bool SinglePickInSpace { get; set; }

        public bool AllowDuplicates { get; set; }

        public bool SelectEverythingInAperture { get; set; }

        /// <summary>The first pick ends the selection.</summary>
        public bool SingleOnly { get; set; }
    }
}
