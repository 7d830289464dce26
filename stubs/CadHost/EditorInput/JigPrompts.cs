// Stand-in for the CAD system: a drag's source of input: the point typed on the command line.
namespace Autodesk.AutoCAD.EditorInput
{
    public sealed class JigPrompts
    {
        private readonly Editor editor;

        internal JigPrompts(Editor editor)
        {
            this.editor = editor;
        }

        public PromptPointResult AcquirePoint(JigPromptPointOptions options)
        {
            PromptPointResult result = editor.GetPoint(new PromptPointOptions(options.Message) { AllowNone = (options.UserInputControls & UserInputControls.NullResponseAccepted) != 0 });
            LastStatus = result.Status;
            return result;
        }

        internal PromptStatus LastStatus { get; private set; }
    }
}
