// Stand-in for the CAD system: a jig's point prompt.
namespace Autodesk.AutoCAD.EditorInput
{
    public sealed class JigPromptPointOptions
    {
        public string Message { get; set; } = "";

        public UserInputControls UserInputControls { get; set; }
    }
}
