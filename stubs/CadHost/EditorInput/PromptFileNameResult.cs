// Stand-in for the CAD system: the answer to a prompt for a file name.
namespace Autodesk.AutoCAD.EditorInput
{
    public class PromptFileNameResult : PromptResult
    {
        internal PromptFileNameResult(PromptStatus status, string stringResult)
            : base(status, stringResult)
        {
        }
    }
}
