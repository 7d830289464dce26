// Stand-in for the CAD system: a keyword prompt: its message (which shows the choices) and the
// keywords, given as one string separated by spaces.
namespace Autodesk.AutoCAD.EditorInput
{
    public sealed class PromptKeywordOptions : PromptOptions
    {
        public PromptKeywordOptions(string messageAndKeywords, string globalKeywords)
            : base(messageAndKeywords)
        {
            SetMessageAndKeywords(messageAndKeywords, globalKeywords);
        }

        public PromptKeywordOptions(string message)
            : base(message)
        {
        }

        public bool AllowNone { get; set; }

        public bool AllowArbitraryInput { get; set; }
    }
}
