// Stand-in for the CAD system: a text prompt.
namespace Autodesk.AutoCAD.EditorInput
{
    public sealed class PromptStringOptions
    {
        public PromptStringOptions(string message)
        {
            Message = message;
        }

        internal string Message { get; }

        public bool AllowSpaces { get; set; }

        public string DefaultValue { get; set; } = "";
    }
}
