// Stand-in for the CAD system: a keyword prompt: its message (which shows the choices) and the
// keywords, given as one string separated by spaces.
namespace Autodesk.AutoCAD.EditorInput
{
    public sealed class PromptKeywordOptions
    {
        public PromptKeywordOptions(string messageAndKeywords, string globalKeywords)
        {
            Message = messageAndKeywords;
            Keywords = new KeywordCollection(globalKeywords);
        }

        internal string Message { get; }

        public KeywordCollection Keywords { get; }
    }
}
