// Stand-in for the CAD system: the answer to a selection prompt.
namespace Autodesk.AutoCAD.EditorInput
{
    public sealed class PromptSelectionResult
    {
        internal PromptSelectionResult(PromptStatus status, SelectionSet value)
        {
            Status = status;
            Value = value;
        }

        public PromptStatus Status { get; }

        public SelectionSet Value { get; }
    }
}
