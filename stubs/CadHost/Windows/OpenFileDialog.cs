// Stand-in for the CAD system: its file-open dialog, shown as a WinForms file dialog. The file name
// filter is the extensions given (separated by ';'), "*" for any file.
using System.Linq;

namespace Autodesk.AutoCAD.Windows
{
    public sealed class OpenFileDialog
    {
        [System.Flags]
        public enum OpenFileDialogFlags
        {
            None = 0,
            DefaultIsFolder = 0x1,
            ForceDefaultFolder = 0x2,
            NavigateToUrls = 0x4,
            NoUrls = 0x40,
            NoFtpSites = 0x80,
            DoNotTransferRemoteFiles = 0x100,
            AllowMultiple = 0x1000,
            FileMustExist = 0x2000,
        }

        private readonly System.Windows.Forms.OpenFileDialog dialog;

        /// <summary>
        /// Of the flags only AllowMultiple is read, and dialogName is ignored, whereas AutoCAD
        /// honors the other flags and keeps the dialog's settings under dialogName.
        /// </summary>
        public OpenFileDialog(string title, string defaultName, string extension, string dialogName, OpenFileDialogFlags flags)
        {
            string patterns = string.Join(";", (extension ?? "*").Split(';').Select(e => "*." + e.Trim().TrimStart('.')).Select(p => p == "**" || p == "*.*" ? "*" : p));
            dialog = new System.Windows.Forms.OpenFileDialog
            {
                Title = title,
                FileName = defaultName ?? "",
                Filter = patterns + "|" + patterns,
                Multiselect = (flags & OpenFileDialogFlags.AllowMultiple) != 0,
            };
        }

        public System.Windows.Forms.DialogResult ShowDialog() => dialog.ShowDialog();

        public string Filename => dialog.FileName;

        public string[] GetFilenames() => dialog.FileNames;
    }
}
