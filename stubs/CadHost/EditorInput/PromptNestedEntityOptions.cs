// Stand-in for the CAD system: the prompt for an entity, also one nested in blocks.
namespace Autodesk.AutoCAD.EditorInput
{
    public sealed class PromptNestedEntityOptions : PromptOptions
    {
        public PromptNestedEntityOptions(string message)
            : base(message)
        {
        }

        public PromptNestedEntityOptions(string messageAndKeywords, string globalKeywords)
            : base(messageAndKeywords)
        {
            SetMessageAndKeywords(messageAndKeywords, globalKeywords);
        }

        public bool AllowNone { get; set; }
    }
}
