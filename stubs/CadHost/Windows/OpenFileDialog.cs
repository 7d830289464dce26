// Stand-in for the CAD system: its file open dialog, shown as the WinForms one: the title, the
// folder or file it starts in, the file types' extensions (separated by ;).
using System.Linq;
using System.Windows.Forms;

namespace Autodesk.AutoCAD.Windows
{
    public class OpenFileDialog
    {
        private readonly System.Windows.Forms.OpenFileDialog dialog;

        public OpenFileDialog(string title, string defaultName, string extension, string dialogName, OpenFileDialogFlags flags)
        {
            string[] types = (extension ?? "").Split(';');
            dialog = new System.Windows.Forms.OpenFileDialog
            {
                Title = title,
                Filter = string.Join(";", types.Select(t => "*." + t)) + "|" + string.Join(";", types.Select(t => "*." + t)),
                Multiselect = (flags & OpenFileDialogFlags.AllowMultiple) != 0
            };
            if (System.IO.Directory.Exists(defaultName))
                dialog.InitialDirectory = defaultName;
            else
                dialog.FileName = defaultName;
        }

        [System.Flags]
        public enum OpenFileDialogFlags
        {
            None = 0,
            DefaultIsFolder = 1,
            ForceDefaultFolder = 2,
            AllowMultiple = 4,
            NoUrls = 8,
            NoFtpSites = 16,
            DoNotTransferRemoteFiles = 32
        }

        public string Filename => dialog.FileName;

        public string[] GetFilenames()
        {
            return dialog.FileNames;
        }

        public DialogResult ShowDialog()
        {
            return dialog.ShowDialog();
        }
    }
}
