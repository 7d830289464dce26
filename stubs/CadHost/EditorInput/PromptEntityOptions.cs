// Stand-in for the CAD system: the prompt for one entity.
namespace Autodesk.AutoCAD.EditorInput
{
    public class PromptEntityOptions : PromptOptions
    {
        public PromptEntityOptions(string message)
            : base(message)
        {
        }

        public PromptEntityOptions(string messageAndKeywords, string globalKeywords)
            : base(messageAndKeywords)
        {
            // Here local keyword names equal the global ones, unlike AutoCAD, which takes them
            // from the bracketed list in the message.
            SetMessageAndKeywords(messageAndKeywords, globalKeywords);
        }

        public bool AllowNone { get; set; }

        public bool AllowObjectOnLockedLayer { get; set; }
    }
}
