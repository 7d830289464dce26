// Stand-in for the CAD system: what all prompts have: the message and the keywords.
namespace Autodesk.AutoCAD.EditorInput
{
    public abstract class PromptOptions
    {
        protected PromptOptions(string message)
        {
            Message = message;
        }

        public string Message { get; set; }

        public KeywordCollection Keywords { get; } = new KeywordCollection(null);

        public bool AppendKeywordsToMessage { get; set; } = true;

        /// <summary>The message with its keywords in brackets, and the global keyword names separated by spaces.</summary>
        public void SetMessageAndKeywords(string messageAndKeywords, string globalKeywords)
        {
            Message = messageAndKeywords;
            Keywords.Clear();
            foreach (string k in (globalKeywords ?? "").Split(new[] { ' ' }, System.StringSplitOptions.RemoveEmptyEntries))
                Keywords.Add(k);
        }
    }
}
