// Stand-in for the CAD system: the prompts of a jig: a point typed on the command line.
namespace Autodesk.AutoCAD.EditorInput
{
    public sealed class JigPrompts
    {
        private readonly Editor editor;

        internal JigPrompts(Editor editor)
        {
            this.editor = editor;
        }

        /// <summary>How the last prompt ended.</summary>
        internal PromptStatus Status { get; private set; } = PromptStatus.Cancel;

        public PromptPointResult AcquirePoint(JigPromptPointOptions options)
        {
            PromptPointResult result = editor.GetPoint(options.Message);
            Status = result.Status;
            return result;
        }
    }
}
