// Stand-in for the CAD system: the prompt for a text.
namespace Autodesk.AutoCAD.EditorInput
{
    public sealed class PromptStringOptions : PromptOptions
    {
        public PromptStringOptions(string message)
            : base(message)
        {
        }

        public bool AllowSpaces { get; set; }

        public string DefaultValue { get; set; }
    }
}
