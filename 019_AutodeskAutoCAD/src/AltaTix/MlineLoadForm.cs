/*
 * A modal dialog that reads the multiline styles stored in a file into styles_, lists their names
 * in the same order, and copies the chosen one into the active drawing's multiline style
 * dictionary. Initialize must run after CurrentFile is set and before the dialog is shown; the
 * File button sets CurrentFile and calls it again. Because the list and styles_ share indexes, the
 * OK handler finds the style from the selected row alone.
 */
using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Internal;

namespace Autodesk.AutoCAD.AltaTix {
    /// <summary>
    /// Lists the multiline styles of a .mln file (CurrentFile; File... picks another) and loads the
    /// selected one into the drawing. A style whose name the drawing already has is not loaded.
    /// </summary>
    public class MlineLoadForm : Form {
        internal ListBox stylesListBox;
        Label fileLabel;
        /// <summary>
        /// Empty until Initialize reads a file, and kept in step with stylesListBox.Items.
        /// </summary>
        MlineStyle[] styles_ = new MlineStyle[0];

        public MlineLoadForm() {
            Text = "Load Multiline Styles";
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = MinimizeBox = ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            ClientSize = new Size(360, 260);
            Button file = new Button { Name = "fileButton", Text = "File...", Bounds = new Rectangle(12, 10, 80, 25) };
            fileLabel = new Label { Name = "fileLabel", AutoEllipsis = true, Bounds = new Rectangle(100, 15, 248, 20) };
            stylesListBox = new ListBox { Name = "stylesListBox", Bounds = new Rectangle(12, 44, 336, 170) };
            Button ok = new Button { Name = "okButton", Text = "OK", Bounds = new Rectangle(96, 224, 80, 25) };
            Button cancel = new Button { Name = "cancelButton", Text = "Cancel", DialogResult = DialogResult.Cancel, Bounds = new Rectangle(182, 224, 80, 25) };
            Button help = new Button { Name = "helpButton", Text = "Help", Bounds = new Rectangle(268, 224, 80, 25) };
            file.Click += fileButton_Click;
            ok.Click += okButton_Click;
            stylesListBox.DoubleClick += okButton_Click;
            help.Click += (s, e) => HelpUtil.InvokeMlstyleLoadHelp();
            Controls.AddRange(new Control[] { file, fileLabel, stylesListBox, ok, cancel, help });
            AcceptButton = ok;
            CancelButton = cancel;
        }

        /// <summary>The .mln file whose styles are listed.</summary>
        public string CurrentFile { get; set; }

        /// <summary>Lists the styles of CurrentFile; a file that can't be read lists none and says why.</summary>
        public void Initialize() {
            // Cleared first so a second call, after File..., does not append to the old list.
            stylesListBox.Items.Clear();
            try {
                styles_ = MlinesMgdServices.ReadMlnFile(CurrentFile);
                fileLabel.Text = CurrentFile;
            } catch (Exception ex) when (ex is IOException || ex is UnauthorizedAccessException || ex is FormatException || ex is ArgumentException) {
                // A read, access, format or argument failure leaves an empty list and puts the
                // error text where the path would be; any other exception reaches the caller.
                styles_ = new MlineStyle[0];
                fileLabel.Text = ex.Message;
            }
            foreach (MlineStyle style in styles_) {
                stylesListBox.Items.Add(style.Name);
            }
            if (styles_.Length > 0) {
                // Preselects the first style so OK works without a click; with no styles nothing
                // is selected and OK does nothing.
                stylesListBox.SelectedIndex = 0;
            }
        }

        private void fileButton_Click(object sender, EventArgs e) {
            // The dialog proposes only the file name part of CurrentFile, or an empty name when
            // CurrentFile is null.
            using (OpenFileDialog dlg = new OpenFileDialog { Filter = "Multiline style files (*.mln)|*.mln", FileName = Path.GetFileName(CurrentFile ?? "") }) {
                if (dlg.ShowDialog(this) == DialogResult.OK) {
                    CurrentFile = dlg.FileName;
                    // On Cancel the list and CurrentFile stay as they were.
                    Initialize();
                }
            }
        }

        private void okButton_Click(object sender, EventArgs e) {
            int selIdx = stylesListBox.SelectedIndex;
            if (selIdx < 0) {
                return;
            }
            // Rows and styles_ share indexes, so selIdx picks the style whose name is selected.
            MlineStyle loaded = styles_[selIdx];
            Database db = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database;
            using (Transaction trans = db.TransactionManager.StartTransaction()) {
                // Returning inside the using without Commit lets the transaction be discarded, so
                // a duplicate name changes nothing and the dialog stays open for another choice.
                DBDictionary dict = (DBDictionary)trans.GetObject(db.MLStyleDictionaryId, OpenMode.ForWrite);
                if (dict.Contains(loaded.Name)) {
                    MessageBox.Show(this, "The drawing already has a multiline style " + loaded.Name + ".", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    return;
                }
                MlineStyle style = new MlineStyle();
                // A fresh MlineStyle takes the settings of the one read from the file, and only
                // this new object goes into the dictionary.
                style.Set(loaded, false);
                dict.SetAt(style.Name, style);
                // Registers the new object with the transaction so it is committed together with
                // its dictionary entry.
                trans.AddNewlyCreatedDBObject(style, true);
                trans.Commit();
            }
            DialogResult = DialogResult.OK;
        }
    }
}
