// Stand-in for the CAD system: its file save dialog, shown as the WinForms one: the title, the
// default file name, the file type's extension.
using System.Windows.Forms;

namespace Autodesk.AutoCAD.Windows
{
    public class SaveFileDialog
    {
        private readonly System.Windows.Forms.SaveFileDialog dialog;

        public SaveFileDialog(string title, string defaultName, string extension, string dialogName, SaveFileDialogFlags flags)
        {
            dialog = new System.Windows.Forms.SaveFileDialog
            {
                Title = title,
                FileName = defaultName,
                DefaultExt = extension,
                Filter = "*." + extension + "|*." + extension,
                AddExtension = true,
                OverwritePrompt = (flags & SaveFileDialogFlags.DoNotWarnIfFileExist) == 0
            };
        }

        [System.Flags]
        public enum SaveFileDialogFlags
        {
            None = 0,
            DoNotWarnIfFileExist = 1,
            PromptOverwrite = 2,
            NoUrls = 4,
            NoFtpSites = 8,
            SetFilenameForLegacyTable = 16
        }

        public string Filename => dialog.FileName;

        public DialogResult ShowDialog()
        {
            return dialog.ShowDialog();
        }
    }
}
