// Stand-in for the CAD system: its file open dialog, shown as the WinForms one: the title, the start
// folder, the file type's extension; AllowMultiple picks several files.
using System.Windows.Forms;

namespace Autodesk.AutoCAD.Windows
{
    public class OpenFileDialog
    {
        private readonly System.Windows.Forms.OpenFileDialog dialog;

        public OpenFileDialog(string title, string defaultName, string extension, string dialogName, OpenFileDialogFlags flags)
        {
            dialog = new System.Windows.Forms.OpenFileDialog
            {
                Title = title,
                InitialDirectory = defaultName,
                Filter = "*." + extension + "|*." + extension,
                Multiselect = (flags & OpenFileDialogFlags.AllowMultiple) != 0,
                CheckFileExists = (flags & OpenFileDialogFlags.FileMustExist) != 0
            };
        }

        [System.Flags]
        public enum OpenFileDialogFlags
        {
            NavigateToUrls = 4,
            AllowMultiple = 32,
            FileMustExist = 128,
        }

        public DialogResult ShowDialog()
        {
            return dialog.ShowDialog();
        }

        public string[] GetFilenames()
        {
            return dialog.FileNames;
        }
    }
}
