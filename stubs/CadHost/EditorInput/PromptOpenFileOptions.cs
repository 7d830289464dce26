// Stand-in for the CAD system: the prompt for a file to open (typed on the command line).
namespace Autodesk.AutoCAD.EditorInput
{
    public sealed class PromptOpenFileOptions : PromptOptions
    {
        public PromptOpenFileOptions(string message)
            : base(message)
        {
        }

        public string DialogCaption { get; set; }

        public string Filter { get; set; }

        public int FilterIndex { get; set; }
    }
}
