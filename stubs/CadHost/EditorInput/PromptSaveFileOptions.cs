// Stand-in for the CAD system: the options of a prompt for the name of a file to write.
namespace Autodesk.AutoCAD.EditorInput
{
    public class PromptSaveFileOptions
    {
        public PromptSaveFileOptions(string message)
        {
            Message = message;
        }

        public string Message { get; }

        public string DialogCaption { get; set; }

        public string InitialDirectory { get; set; }

        public string InitialFileName { get; set; }

        public string Filter { get; set; }

        public bool ForceOverwriteWarningForScriptsAndLisp { get; set; }

        public bool DisplaySaveOptionsMenuItem { get; set; }

        public bool DeriveInitialFilenameFromDrawingName { get; set; }
    }
}
