// Stand-in for the CAD system: the answer to a file prompt.
namespace Autodesk.AutoCAD.EditorInput
{
    public sealed class PromptFileNameResult : PromptResult
    {
        internal PromptFileNameResult(PromptStatus status, string stringResult)
            : base(status, stringResult)
        {
        }
    }
}
