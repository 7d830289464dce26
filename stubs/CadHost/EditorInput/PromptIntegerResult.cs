// Stand-in for the CAD system: the answer to a whole-number prompt.
namespace Autodesk.AutoCAD.EditorInput
{
    public sealed class PromptIntegerResult : PromptResult
    {
        internal PromptIntegerResult(PromptStatus status, int value, string stringResult)
            : base(status, stringResult)
        {
            Value = value;
        }

        public int Value { get; }
    }
}
