/*
 * A modal dialog that edits four folder choices. The parameterless constructor builds and lays out
 * the controls, the second constructor fills them from earlier choices, and the read-only
 * properties hand back the controls' current state. No property checks the dialog's result, so the
 * caller decides whether to take the values after an OK or a Cancel.
 */
using System.Windows.Forms;

namespace Autodesk.AutoCAD.DataExtractionWizard
{
    /// <summary>
    /// Picks a folder of drawings for the source page: the folder, whether its subfolders count,
    /// whether drawings added to it later are taken too (a live folder), and a file name pattern.
    /// </summary>
    public class FolderMonitoringDialog : Form
    {
        private readonly TextBox m_folderTextBox = new TextBox { Left = 12, Top = 30, Width = 300 };
        private readonly CheckBox m_subFolderCheckBox = new CheckBox { Left = 12, Top = 62, Width = 380 };
        private readonly CheckBox m_liveCheckBox = new CheckBox { Left = 12, Top = 88, Width = 380 };
        private readonly CheckBox m_wildcardCheckBox = new CheckBox { Left = 12, Top = 114, Width = 200 };
        /// <summary>
        /// The pattern starts as "*.dwg" unless the second constructor replaces it.
        /// </summary>
        private readonly TextBox m_wildcardTextBox = new TextBox { Left = 216, Top = 114, Width = 176, Text = "*.dwg" };

        public FolderMonitoringDialog()
        {
            Text = LocalResources.GetString("Folder.Title");
            ClientSize = new System.Drawing.Size(404, 186);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = MinimizeBox = false;
            m_subFolderCheckBox.Text = LocalResources.GetString("Folder.SubFolders");
            m_liveCheckBox.Text = LocalResources.GetString("Folder.Live");
            m_wildcardCheckBox.Text = LocalResources.GetString("Folder.Wildcard");
            var label = new Label { Left = 12, Top = 10, Width = 380, Text = LocalResources.GetString("Folder.Folder") };
            var browse = new Button { Left = 318, Top = 28, Width = 74, Text = LocalResources.GetString("Folder.Browse") };
            browse.Click += (s, e) =>
            {
                // The browser opens at the folder already typed, is disposed after use, and
                // changes the text box only on OK.
                using (var dialog = new FolderBrowserDialog { SelectedPath = m_folderTextBox.Text })
                    if (dialog.ShowDialog(this) == DialogResult.OK)
                        m_folderTextBox.Text = dialog.SelectedPath;
            };
            // Setting DialogResult on the buttons closes the modal dialog with that result without
            // any click handler; AcceptButton and CancelButton below tie them to Enter and Escape.
            var ok = new Button { Left = 236, Top = 150, Text = LocalResources.GetString("OK"), DialogResult = DialogResult.OK };
            var cancel = new Button { Left = 318, Top = 150, Text = LocalResources.GetString("Cancel"), DialogResult = DialogResult.Cancel };
            Controls.AddRange(new Control[] { label, m_folderTextBox, browse, m_subFolderCheckBox, m_liveCheckBox, m_wildcardCheckBox, m_wildcardTextBox, ok, cancel });
            AcceptButton = ok;
            CancelButton = cancel;
        }

        public FolderMonitoringDialog(string folderName, bool isLiveFolder, bool isIncludingSubFolder, bool isUsingWildCard, string wildcard)
            : this()
        {
            // The chained constructor runs first, so the controls exist here and these values
            // overwrite its defaults.
            m_folderTextBox.Text = folderName;
            m_liveCheckBox.Checked = isLiveFolder;
            m_subFolderCheckBox.Checked = isIncludingSubFolder;
            m_wildcardCheckBox.Checked = isUsingWildCard;
            m_wildcardTextBox.Text = wildcard;
        }

        /// <summary>
        /// No validation: the folder may be empty or not exist.
        /// </summary>
        public string FolderName => m_folderTextBox.Text;

        public bool IsIncludingSubFolder => m_subFolderCheckBox.Checked;

        public bool IsLiveFolder => m_liveCheckBox.Checked;

        public bool IsUsingWildCard => m_wildcardCheckBox.Checked;

        /// <summary>
        /// The pattern is returned even when IsUsingWildCard is false, so the caller checks both.
        /// </summary>
        public string Wildcard => m_wildcardTextBox.Text;
    }
}
