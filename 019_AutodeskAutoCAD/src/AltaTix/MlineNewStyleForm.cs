/*
 * Dialog that collects a new multiline style's name and the existing style to copy from.
 * Initialize fills styleIds_ and styleNames_ from the active drawing in matching order, and the
 * combo box lists the names in that order, so its selected index also selects the id. Continue
 * checks the trimmed name against styleNames_ before setting StyleName and StyleId and closing
 * with OK, so Initialize has to run first.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Internal;

namespace Autodesk.AutoCAD.AltaTix {
    /// <summary>
    /// Asks for the name of a new multiline style and the style of the drawing it starts from.
    /// Continue takes a name that is valid and not yet used; StyleName and StyleId then hold them.
    /// </summary>
    public class MlineNewStyleForm : Form {
        internal TextBox nameTextBox;
        internal ComboBox startWithComboBox;
        /// <summary>
        /// Filled by Util.GetOrderedStyleIds: styleIds_[i] is the style named styleNames_[i] and
        /// shown at combo index i.
        /// </summary>
        ObjectId[] styleIds_;
        string[] styleNames_;

        public MlineNewStyleForm() {
            Text = "Create New Multiline Style";
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = MinimizeBox = ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            ClientSize = new Size(360, 120);
            nameTextBox = new TextBox { Name = "nameTextBox", Bounds = new Rectangle(120, 12, 228, 20) };
            startWithComboBox = new ComboBox { Name = "startWithComboBox", DropDownStyle = ComboBoxStyle.DropDownList, Bounds = new Rectangle(120, 44, 228, 21) };
            Button cont = new Button { Name = "continueButton", Text = "Continue", Bounds = new Rectangle(96, 84, 80, 25) };
            Button cancel = new Button { Name = "cancelButton", Text = "Cancel", DialogResult = DialogResult.Cancel, Bounds = new Rectangle(182, 84, 80, 25) };
            Button help = new Button { Name = "helpButton", Text = "Help", Bounds = new Rectangle(268, 84, 80, 25) };
            cont.Click += continueButton_Click;
            help.Click += (s, e) => HelpUtil.InvokeMlstyleNewHelp();
            Controls.AddRange(new Control[] {
                new Label { Text = "New style name:", Bounds = new Rectangle(12, 15, 105, 20) }, nameTextBox,
                new Label { Text = "Start with:", Bounds = new Rectangle(12, 47, 105, 20) }, startWithComboBox, cont, cancel, help });
            AcceptButton = cont;
            CancelButton = cancel;
        }

        /// <summary>
        /// The trimmed name accepted by Continue; null until then.
        /// </summary>
        public string StyleName { get; private set; }

        /// <summary>The style to start from.</summary>
        public ObjectId StyleId { get; private set; }

        /// <summary>Lists the drawing's styles and selects startId (ObjectId.Null: the current style).</summary>
        public void Initialize(ObjectId startId) {
            Database db = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database;
            Util.GetOrderedStyleIds(db, out styleIds_, out styleNames_);
            if (startId.IsNull) {
                // ObjectId.Null stands for the drawing's current multiline style.
                startId = db.CmlstyleID;
            }
            startWithComboBox.Items.Clear();
            startWithComboBox.Items.AddRange(styleNames_);
            // IndexOf gives -1 when startId is not among the listed styles; Math.Max turns that
            // into 0, so the first style is selected instead.
            startWithComboBox.SelectedIndex = Math.Max(0, Array.IndexOf(styleIds_, startId));
        }

        private void continueButton_Click(object sender, EventArgs e) {
            // Surrounding spaces are removed before the check, so "  Wall " is checked and stored
            // as "Wall".
            string name = nameTextBox.Text.Trim();
            if (!Util.IsValidName(name, styleNames_)) {
                MessageBox.Show(this, "Enter a style name that is valid and not in use yet.", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                // DialogResult stays unset, so the dialog remains open for the name to be
                // corrected.
                return;
            }
            StyleName = name;
            StyleId = styleIds_[startWithComboBox.SelectedIndex];
            DialogResult = DialogResult.OK;
        }
    }
}
