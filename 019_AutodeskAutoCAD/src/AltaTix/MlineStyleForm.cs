/*
 * Runs the dialog that manages the multiline styles of the drawing that was active when the dialog
 * was built. It lists the styles from the multiline style dictionary with a preview and a
 * description, and lets the user set the current style, create, modify, rename in place, delete,
 * load and save styles. The constructor opens one long-lived transaction. Each operation then runs
 * in its own short nested transaction and calls Initialize to rebuild the name and id arrays that
 * line up with the list box items. Closing the dialog commits the outer transaction if OK was
 * pressed and aborts it otherwise. An application-wide message filter sends F1, F2 and Delete to
 * the style list while the dialog has focus, and is switched off while child dialogs are shown.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Internal;
using Autodesk.AutoCAD.Internal.Forms;

namespace Autodesk.AutoCAD.AltaTix {
    public class MlineStyleForm : Form, IMessageFilter, IInPlaceEditUpdater {
        private Label label2;
        private Button helpButton;
        private Button cancelButton;
        private Button okButton;
        internal ListBox styleNamesListBox;
        LabelEllipsis currentStyleLabel;
        private LabelEllipsis previewLabel;
        private Button setCurrentButton;
        private Button newButton;
        private Button modifyButton;
        private Button deleteButton;
        private Button loadButton;
        private Button saveButton;
        private Button renameButton;
        private GroupBox descriptionGroupBox;
        private TextBox descriptionTextBox;
        private MlineStylePreviewControl mlineStylePreviewControl;
        private System.ComponentModel.Container components;
        private InPlaceEditControl iptextBox;
        private ToolStripMenuItem lbmiSetCurrent_;
        private ToolStripMenuItem lbmiRename_;
        private ToolStripMenuItem lbmiDelete_;
        Database database_;
        /// <summary>
        /// Outer transaction started in the constructor. Closing commits or aborts it, and Dispose
        /// disposes it, so the nested transactions opened by the other methods all run inside it.
        /// </summary>
        Transaction transaction_;
        /// <summary>
        /// Set true only by the OK button. Closing the dialog any other way, including Escape
        /// through CancelButton or the title bar, leaves it false and so leads to an abort.
        /// </summary>
        bool saveChanges_;
        /// <summary>
        /// Parallel to styleNames_: after Initialize sorts both arrays, index i of each array and
        /// item i of the list box all refer to the same style.
        /// </summary>
        ObjectId[] styleIds_;
        internal string[] styleNames_;
        /// <summary>
        /// Path of the .mln file handed to the load and save dialogs, and written back by both.
        /// Load fills in the default path when it is still null.
        /// </summary>
        string currentMlnFilename_;
        /// <summary>
        /// Raised around child dialogs and message boxes so PreFilterMessage does not act on key
        /// presses meant for them.
        /// </summary>
        private bool disableMessageFilter_;

        #region Implementation of IInPlaceEditUpdater

        /// <summary>
        /// Called by the in-place editor before it commits. Util.IsValidName checks the text
        /// against the existing style names, and a rejected name puts the edit box back to the text
        /// it started with.
        /// </summary>
        public bool IpeIsValidText(InPlaceEditControl edit, string text) {
            if (Util.IsValidName(text, styleNames_)) {
                return true;
            }
            edit.Text = edit.OriginalText;
            return false;
        }

        /// <summary>
        /// Accepted text from the in-place editor becomes the real rename; see RenameSelection.
        /// </summary>
        public void IpeUpdateText(InPlaceEditControl edit, string text) {
            RenameSelection(text);
        }

        #endregion Implementation of IInPlaceEditUpdater

        /// <summary>
        /// The three context menu items share one click handler, which dispatches on the sender.
        /// The in-place edit box is hosted inside the list box, so the item rectangles from
        /// GetItemRectangle can be used as its bounds directly.
        /// </summary>
        public MlineStyleForm() {
            this.InitializeComponent();
            // Gives the read-only description box an empty context menu in place of its default
            // one.
            this.descriptionTextBox.ContextMenuStrip = new ContextMenuStrip();
            EventHandler onClick = new EventHandler(styleNamesListBox_MenuOnClick);
            this.lbmiSetCurrent_ = new ToolStripMenuItem(ResourceUtil.GetString(typeof(Commands), "menuItemSetCurrent"), null, onClick);
            this.lbmiRename_ = new ToolStripMenuItem(ResourceUtil.GetString(typeof(Commands), "menuItemRename"), null, onClick);
            this.lbmiDelete_ = new ToolStripMenuItem(ResourceUtil.GetString(typeof(Commands), "menuItemDelete"), null, onClick);
            this.styleNamesListBox.ContextMenuStrip = new ContextMenuStrip();
            this.styleNamesListBox.ContextMenuStrip.Items.Add(this.lbmiSetCurrent_);
            this.styleNamesListBox.ContextMenuStrip.Items.Add(this.lbmiRename_);
            this.styleNamesListBox.ContextMenuStrip.Items.Add(this.lbmiDelete_);
            this.styleNamesListBox.DoubleClick += new EventHandler(this.styleNamesListBox_DoubleClick);
            this.styleNamesListBox.KeyDown += new KeyEventHandler(this.styleNamesListBox_KeyDown);
            this.styleNamesListBox.MouseDown += new MouseEventHandler(this.styleNamesListBox_MouseDown);
            this.styleNamesListBox.Click += new EventHandler(this.MlineStyleForm_Click);
            this.styleNamesListBox.SelectedIndexChanged += new EventHandler(this.styleNamesListBox_SelectedIndexChanged);
            this.Closing += new CancelEventHandler(this.MlineStyleForm_Closing);
            this.iptextBox = new InPlaceEditControl(this);
            this.iptextBox.BorderStyle = BorderStyle.FixedSingle;
            this.styleNamesListBox.Controls.Add(this.iptextBox);
            // Binds the dialog to the document active at construction time; every later read and
            // write goes to this database.
            database_ = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database;
            transaction_ = database_.TransactionManager.StartTransaction();
            saveChanges_ = false;
        }

        /// <summary>
        /// transaction_ is disposed whatever the value of disposing is, after Closing has already
        /// committed or aborted it.
        /// </summary>
        protected override void Dispose(bool disposing) {
            if (disposing) {
                if (components != null) {
                    components.Dispose();
                }
            }
            transaction_.Dispose();
            transaction_ = null;
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent() {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(MlineStyleForm));
            this.currentStyleLabel = new LabelEllipsis();
            this.label2 = new Label();
            this.styleNamesListBox = new ListBox();
            this.setCurrentButton = new Button();
            this.newButton = new Button();
            this.modifyButton = new Button();
            this.deleteButton = new Button();
            this.loadButton = new Button();
            this.saveButton = new Button();
            this.previewLabel = new LabelEllipsis();
            this.helpButton = new Button();
            this.cancelButton = new Button();
            this.okButton = new Button();
            this.renameButton = new Button();
            this.descriptionGroupBox = new GroupBox();
            this.descriptionTextBox = new TextBox();
            this.mlineStylePreviewControl = new MlineStylePreviewControl();
            this.descriptionGroupBox.SuspendLayout();
            this.SuspendLayout();
            //
            // currentStyleLabel
            //
            resources.ApplyResources(this.currentStyleLabel, "currentStyleLabel");
            this.currentStyleLabel.Name = "currentStyleLabel";
            //
            // label2
            //
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            //
            // styleNamesListBox
            //
            resources.ApplyResources(this.styleNamesListBox, "styleNamesListBox");
            this.styleNamesListBox.Name = "styleNamesListBox";
            //
            // setCurrentButton
            //
            resources.ApplyResources(this.setCurrentButton, "setCurrentButton");
            this.setCurrentButton.Name = "setCurrentButton";
            this.setCurrentButton.Click += new EventHandler(this.setCurrentButton_Click);
            //
            // newButton
            //
            resources.ApplyResources(this.newButton, "newButton");
            this.newButton.Name = "newButton";
            this.newButton.Click += new EventHandler(this.newButton_Click);
            //
            // modifyButton
            //
            resources.ApplyResources(this.modifyButton, "modifyButton");
            this.modifyButton.Name = "modifyButton";
            this.modifyButton.Click += new EventHandler(this.modifyButton_Click);
            //
            // deleteButton
            //
            resources.ApplyResources(this.deleteButton, "deleteButton");
            this.deleteButton.Name = "deleteButton";
            this.deleteButton.Click += new EventHandler(this.deleteButton_Click);
            //
            // loadButton
            //
            resources.ApplyResources(this.loadButton, "loadButton");
            this.loadButton.Name = "loadButton";
            this.loadButton.Click += new EventHandler(this.loadButton_Click);
            //
            // saveButton
            //
            resources.ApplyResources(this.saveButton, "saveButton");
            this.saveButton.Name = "saveButton";
            this.saveButton.Click += new EventHandler(this.saveButton_Click);
            //
            // previewLabel
            //
            resources.ApplyResources(this.previewLabel, "previewLabel");
            this.previewLabel.Name = "previewLabel";
            //
            // helpButton
            //
            resources.ApplyResources(this.helpButton, "helpButton");
            this.helpButton.Name = "helpButton";
            this.helpButton.Click += new EventHandler(this.helpButton_Click);
            //
            // cancelButton
            //
            resources.ApplyResources(this.cancelButton, "cancelButton");
            this.cancelButton.DialogResult = DialogResult.Cancel;
            this.cancelButton.Name = "cancelButton";
            this.cancelButton.Click += new EventHandler(this.cancelButton_Click);
            //
            // okButton
            //
            resources.ApplyResources(this.okButton, "okButton");
            this.okButton.Name = "okButton";
            this.okButton.Click += new EventHandler(this.okButton_Click);
            //
            // renameButton
            //
            resources.ApplyResources(this.renameButton, "renameButton");
            this.renameButton.Name = "renameButton";
            this.renameButton.Click += new EventHandler(this.renameButton_Click);
            //
            // descriptionGroupBox
            //
            resources.ApplyResources(this.descriptionGroupBox, "descriptionGroupBox");
            this.descriptionGroupBox.Controls.Add(this.descriptionTextBox);
            this.descriptionGroupBox.Name = "descriptionGroupBox";
            this.descriptionGroupBox.TabStop = false;
            //
            // descriptionTextBox
            //
            resources.ApplyResources(this.descriptionTextBox, "descriptionTextBox");
            this.descriptionTextBox.BorderStyle = BorderStyle.None;
            this.descriptionTextBox.Name = "descriptionTextBox";
            this.descriptionTextBox.ReadOnly = true;
            this.descriptionTextBox.TabStop = false;
            //
            // mlineStylePreviewControl
            //
            resources.ApplyResources(this.mlineStylePreviewControl, "mlineStylePreviewControl");
            this.mlineStylePreviewControl.BackColor = SystemColors.Control;
            this.mlineStylePreviewControl.ForeColor = SystemColors.ControlLight;
            this.mlineStylePreviewControl.Name = "mlineStylePreviewControl";
            //
            // MlineStyleForm
            //
            this.AcceptButton = this.okButton;
            resources.ApplyResources(this, "$this");
            this.CancelButton = this.cancelButton;
            this.Controls.Add(this.mlineStylePreviewControl);
            this.Controls.Add(this.descriptionGroupBox);
            this.Controls.Add(this.renameButton);
            this.Controls.Add(this.okButton);
            this.Controls.Add(this.cancelButton);
            this.Controls.Add(this.helpButton);
            this.Controls.Add(this.previewLabel);
            this.Controls.Add(this.saveButton);
            this.Controls.Add(this.loadButton);
            this.Controls.Add(this.deleteButton);
            this.Controls.Add(this.modifyButton);
            this.Controls.Add(this.newButton);
            this.Controls.Add(this.setCurrentButton);
            this.Controls.Add(this.styleNamesListBox);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.currentStyleLabel);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "MlineStyleForm";
            this.ShowInTaskbar = false;
            this.Load += new EventHandler(this.MlineStyleForm_Load);
            this.descriptionGroupBox.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        #endregion

        /// <summary>
        /// Can be set before the dialog is shown so the load and save dialogs start at that file.
        /// </summary>
        public string CurrentMlnFilename {
            get { return currentMlnFilename_; }
            set { currentMlnFilename_ = value; }
        }

        /// <summary>
        /// Reads the name of the database's current multiline style (CmlstyleID) in a short
        /// read-only transaction and formats it into the label.
        /// </summary>
        private void UpdateCurrentStyleLabel() {
            string name = string.Empty;
            using (Transaction trans = database_.TransactionManager.StartTransaction()) {
                MlineStyle style = (MlineStyle)trans.GetObject(database_.CmlstyleID, OpenMode.ForRead);
                name = style.Name;
                style.Dispose();
                trans.Commit();
            }

            this.currentStyleLabel.Text = ResourceUtil.FormatByLocale(typeof(Commands),
                "currentStyleLabel", name);
        }

        /// <summary>
        /// Recomputes the preview, the description and the enabled state of every button and menu
        /// item from the list selection. With no selection, name stays empty and isCurrentStyle
        /// stays true, so Set Current, Modify, Rename and Delete all end up disabled.
        /// </summary>
        private void UpdateSelected() {
            string name = string.Empty;
            string description = string.Empty;
            this.setCurrentButton.Enabled = false;
            bool alterable = false;
            bool isCurrentStyle = true;
            MlineStyle previewStyle = null;
            int selIdx = this.styleNamesListBox.SelectedIndex;
            if (selIdx >= 0 && selIdx < styleIds_.Length) {
                using (Transaction trans = database_.TransactionManager.StartTransaction()) {
                    MlineStyle style = (MlineStyle)trans.GetObject(styleIds_[selIdx], OpenMode.ForRead);
                    // Copies the selected style into a new MlineStyle through Set, so the preview
                    // control is given a separate object rather than the one opened in this
                    // transaction.
                    previewStyle = new MlineStyle();
                    previewStyle.Set(style, false);
                    name = style.Name;
                    description = style.Description;
                    trans.Commit();
                    alterable = MlinesMgdServices.IsStyleAlterable(name);
                    if (styleIds_[selIdx] != database_.CmlstyleID) {
                        isCurrentStyle = false;
                    }
                    // Insert at selIdx followed by RemoveAt(selIdx + 1) swaps the item text while
                    // keeping the selected index. alterable is forced false for this pass only.
                    if (!styleNamesListBox.Items[selIdx].ToString().Equals(name)) {
                        // there was a running inplace edit and one has renamed
                        // this style. we update the listbox item inline
                        styleNamesListBox.Items.Insert(selIdx, name);
                        styleNamesListBox.Items.RemoveAt(selIdx + 1);
                        alterable = false;
                    }
                }
            }
            mlineStylePreviewControl.PreviewStyle = previewStyle;
            this.setCurrentButton.Enabled = !isCurrentStyle;
            this.modifyButton.Enabled = alterable;
            // Example: for STANDARD when it is the current style, Set Current, Rename and Delete
            // are disabled. Modify is enabled only if IsStyleAlterable returns true.
            this.renameButton.Enabled = alterable && !isStandardStyle(name);
            this.deleteButton.Enabled = alterable && !isCurrentStyle;
            // The context menu items mirror their buttons, so the menu offers no action that the
            // buttons would refuse.
            this.lbmiSetCurrent_.Enabled = this.setCurrentButton.Enabled;
            this.lbmiRename_.Enabled = this.renameButton.Enabled;
            this.lbmiDelete_.Enabled = this.deleteButton.Enabled;
            this.previewLabel.Text = ResourceUtil.FormatByLocale(typeof(MlineStyleForm),
                "previewLabel.Text", name);
            this.descriptionTextBox.Text = description;
        }

        /// <summary>
        /// Rebuilds styleNames_, styleIds_ and the list box from the style dictionary, then selects
        /// the current style. Callers that want a different selection set it again afterwards.
        /// </summary>
        public void Initialize() {
            using (Transaction trans = database_.TransactionManager.StartTransaction()) {
                ObjectId styleDictId = database_.MLStyleDictionaryId;
                DBDictionary mlstyleDict =
                        (DBDictionary)trans.GetObject(styleDictId, OpenMode.ForRead);

                // Both arrays are sized from the dictionary Count, and the loop below fills one
                // slot per entry.
                this.styleNames_ = new string[mlstyleDict.Count];
                this.styleIds_ = new ObjectId[mlstyleDict.Count];
                int cnt = 0;
                foreach (DBDictionaryEntry entry in mlstyleDict) {
                    DictionaryEntry e = (DictionaryEntry)entry;
                    this.styleIds_[cnt] = (ObjectId)e.Value;

                    MlineStyle style = (MlineStyle)trans.GetObject(this.styleIds_[cnt], OpenMode.ForRead);
                    this.styleNames_[cnt] = style.Name;
                    style.Dispose();
                    cnt++;
                }
                // Sorts the names and carries the ids along with them. For example, names {WALL,
                // DOOR} with ids {a, b} become {DOOR, WALL} with {b, a}.
                Array.Sort(styleNames_, styleIds_);
                this.styleNamesListBox.Items.Clear();
                int curStyleIndex = -1;
                for (cnt = 0; cnt < styleNames_.Length; cnt++) {
                    _ = this.styleNamesListBox.Items.Add(styleNames_[cnt]);
                    if (styleIds_[cnt] == database_.CmlstyleID) {
                        curStyleIndex = cnt;
                    }
                }
                // The id passed in already equals CmlstyleID, so this call only refreshes the
                // current-style label and the button states.
                SetCurrentStyle(database_.CmlstyleID);
                if (curStyleIndex != -1) {
                    // Setting SelectedIndex raises SelectedIndexChanged, which runs UpdateSelected
                    // again for the new selection.
                    this.styleNamesListBox.SelectedIndex = curStyleIndex;
                }
                trans.Commit();
            }
        }

        /// <summary>
        /// Writes CmlstyleID only for a valid id that differs from the current one. Either way it
        /// refreshes the label and the selection state, so passing the current id acts as a plain
        /// refresh.
        /// </summary>
        private void SetCurrentStyle(ObjectId id) {
            if (id.IsValid && id != database_.CmlstyleID) {
                database_.CmlstyleID = id;
            }
            UpdateCurrentStyleLabel();
            UpdateSelected();
        }

        /// <summary>
        /// Exact, case-sensitive comparison; no other spelling counts as the standard style.
        /// </summary>
        private bool isStandardStyle(string name) {
            return name.Equals("STANDARD");
        }

        private DialogResult ShowModalDialogHelper(Form dialog) {
            // Disable the parent mline style manager dialog's input
            // filter hook while displaying a child dialog to prevent
            // the former from stealing that dialog's events.  Note 
            // that we shouldn't need to disable ourselves when 
            // displaying a MessageBox, since that dialog should
            // consume all events anyway.
            disableMessageFilter_ = true;
            DialogResult result = Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(this, dialog);
            disableMessageFilter_ = false;
            return result;
        }

        /// <summary>
        /// Returns true for a key it handled, which lets PreFilterMessage swallow that key. When
        /// called from the list's KeyDown handler, e.KeyData includes modifier bits, so for example
        /// Shift+F2 does not match there.
        /// </summary>
        private bool HandleStyleListKeyDown(Keys keyCode) {
            if (keyCode == Keys.F2) {
                StartInPlaceRename();
                return true;
            }

            if (keyCode == Keys.Delete) {
                DeleteSelection();
                return true;
            }

            if (keyCode == Keys.F1) {
                HelpUtil.InvokeMlstyleHelp();
                return true;
            }
            return false;
        }

        /// <summary>
        /// Sets the new name on the style object and reads it back. It then renames the dictionary
        /// key, looking up the old key by id with NameAt so the key and the object name stay in
        /// step. Initialize then re-sorts, so the renamed style can move, and it is selected again
        /// by its new name. Initialize runs even when the name check fails.
        /// </summary>
        public void RenameSelection(string name) {
            if (DebugUtil.Verify(Util.IsValidName(name, this.styleNames_), "Invalid name")) {
                int selIdx = this.styleNamesListBox.SelectedIndex;
                if (DebugUtil.Verify(selIdx != -1, "No actively selected style")) {
                    using (Transaction trans = database_.TransactionManager.StartTransaction()) {
                        MlineStyle style = (MlineStyle)trans.GetObject(styleIds_[selIdx], OpenMode.ForWrite);
                        style.Name = name;
                        name = style.Name; // potential change to scrub invalid characters
                        ObjectId dictId = database_.MLStyleDictionaryId;
                        DBDictionary mlstyleDict = (DBDictionary)trans.GetObject(dictId, OpenMode.ForWrite);
                        string oldname = mlstyleDict.NameAt(styleIds_[selIdx]);
                        mlstyleDict.SetName(oldname, name);
                        this.styleNames_[selIdx] = name;
                        trans.Commit();
                    }

                    if (styleIds_[selIdx].Equals(database_.CmlstyleID)) {
                        UpdateCurrentStyleLabel();
                    }
                }
            }

            Initialize();
            SetFocusedStyleByName(name);
        }

        /// <summary>
        /// Linear search by exact name. When nothing matches, i ends at styleNames_.Length, which
        /// equals the item count after Initialize, so the selection is left unchanged.
        /// </summary>
        private void SetFocusedStyleByName(string name) {
            int i;
            for (i = 0; i < styleNames_.Length; i++) {
                if (styleNames_[i].Equals(name)) {
                    break;
                }
            }

            if (i < this.styleNamesListBox.Items.Count) {
                _ = this.styleNamesListBox.Focus();
                this.styleNamesListBox.SelectedIndex = i;
            }
        }

        /// <summary>
        /// The style name is read fresh from the database, not taken from the list text. The guard
        /// also needs the Delete button to be enabled, and that button is disabled for the current
        /// style, so the Delete key cannot remove the current style either.
        /// </summary>
        private void DeleteSelection() {
            int selIdx = this.styleNamesListBox.SelectedIndex;
            if (selIdx == -1) {
                return;
            }

            string name;

            using (Transaction trans = database_.TransactionManager.StartTransaction()) {
                name = ((MlineStyle)trans.GetObject(styleIds_[selIdx], OpenMode.ForRead)).Name;
                trans.Commit();
            }

            if (!isStandardStyle(name)
                    && MlinesMgdServices.IsStyleAlterable(name)
                    && DebugUtil.Verify(this.deleteButton.Enabled)) {
                string message = ResourceUtil.FormatByLocale(typeof(Commands), "confirmDeleteText",
                    styleNames_[selIdx]);

                // Blocks the key filter while the confirmation box is open.
                disableMessageFilter_ = true;
                DialogResult ds = MessageBox.Show(message,
                    HostApplicationServices.Current.Product,
                    MessageBoxButtons.YesNo, MessageBoxIcon.Question);
                disableMessageFilter_ = false;

                // Removes the dictionary entry found by id, drops the list item, erases the object
                // and commits. Initialize then rebuilds the arrays so the indices line up with the
                // list again.
                if (ds == DialogResult.Yes) {
                    using (Transaction trans = database_.TransactionManager.StartTransaction()) {
                        ObjectId styleId = styleIds_[selIdx];
                        ObjectId styleDictId = database_.MLStyleDictionaryId;
                        DBDictionary mlstyleDict = (DBDictionary)trans.GetObject(styleDictId, OpenMode.ForWrite);
                        string styleName = mlstyleDict.NameAt(styleId);
                        _ = mlstyleDict.Remove(styleName);
                        this.styleNamesListBox.Items.RemoveAt(selIdx);
                        DBObject obj = trans.GetObject(styleId, OpenMode.ForWrite);
                        obj.Erase(true);
                        trans.Commit();
                    }
                    Initialize();
                }
            }
        }

        /// <summary>
        /// Opens the edit box over the selected item's rectangle, only for an alterable style other
        /// than STANDARD. The outcome comes back later through IpeIsValidText and IpeUpdateText.
        /// </summary>
        private void StartInPlaceRename() {
            int selIdx = this.styleNamesListBox.SelectedIndex;
            if (selIdx == -1) {
                return;
            }

            using (Transaction trans = database_.TransactionManager.StartTransaction()) {
                string styleName = ((MlineStyle)trans.GetObject(styleIds_[selIdx],
                    OpenMode.ForRead)).Name;
                trans.Commit();
                if (MlinesMgdServices.IsStyleAlterable(styleName) && !isStandardStyle(styleName)) {
                    Rectangle rect = styleNamesListBox.GetItemRectangle(selIdx);
                    this.iptextBox.BeginEdit(rect, styleNamesListBox.Items[selIdx].ToString());
                }
            }
        }


        /// <summary>
        /// Uses the same bounds check as the Set Current button, so a double-click on empty space
        /// or a stale index does nothing.
        /// </summary>
        private void SetSelectionToCurrentStyle() {
            int selIdx = this.styleNamesListBox.SelectedIndex;
            if (selIdx >= 0 && selIdx < styleIds_.Length) {
                SetCurrentStyle(styleIds_[selIdx]);
            }
        }

        #region Event Handlers

        /// <summary>
        /// Dispatches on the sender's reference, so one handler serves the three context menu
        /// items.
        /// </summary>
        private void styleNamesListBox_MenuOnClick(object sender, EventArgs e) {
            ToolStripMenuItem mi = (ToolStripMenuItem)sender;
            if (mi == lbmiSetCurrent_) {
                SetSelectionToCurrentStyle();
            } else if (mi == lbmiRename_) {
                StartInPlaceRename();
            } else if (mi == lbmiDelete_) {
                DeleteSelection();
            }
        }

        /// <summary>
        /// A right-click selects the item under the pointer before the context menu opens, so the
        /// menu acts on that item. A click on empty space (index -1) keeps the old selection.
        /// </summary>
        private void styleNamesListBox_MouseDown(object sender, MouseEventArgs e) {
            if (e.Button == System.Windows.Forms.MouseButtons.Right) {
                int idx = styleNamesListBox.IndexFromPoint(new Point(e.X, e.Y));
                if (idx != -1) {
                    styleNamesListBox.SelectedIndex = idx;
                }
            }
        }

        private void styleNamesListBox_DoubleClick(object sender, EventArgs e) {
            SetSelectionToCurrentStyle();
        }

        private void styleNamesListBox_KeyDown(object sender, KeyEventArgs e) {
            _ = HandleStyleListKeyDown(e.KeyData);
        }

        private void styleNamesListBox_SelectedIndexChanged(object sender, EventArgs e) {
            UpdateSelected();
        }

        private void setCurrentButton_Click(object sender, EventArgs e) {
            int selIdx = this.styleNamesListBox.SelectedIndex;
            if (selIdx >= 0 && selIdx < styleIds_.Length) {
                SetCurrentStyle(styleIds_[selIdx]);
            }
        }

        /// <summary>
        /// The selected style, or ObjectId.Null when nothing is selected, seeds the new-style
        /// dialog. The edit dialog opens only after OK and is initialized with true. saveId starts
        /// as a default ObjectId, which is not valid, so after Initialize the new style is
        /// reselected only when the edit dialog returned a valid id.
        /// </summary>
        private void newButton_Click(object sender, EventArgs e) {
            ObjectId saveId = new ObjectId();
            MlineNewStyleForm dlg = new MlineNewStyleForm();
            ObjectId id;
            int selIdx = this.styleNamesListBox.SelectedIndex;
            if (selIdx >= 0 && selIdx < styleIds_.Length) {
                id = styleIds_[selIdx];
            } else {
                id = ObjectId.Null;
            }
            dlg.Initialize(id);
            if (ShowModalDialogHelper(dlg) == DialogResult.OK) {
                MlineStyleEditForm dlg2 = new MlineStyleEditForm();
                dlg2.PreviewControl = mlineStylePreviewControl;
                dlg2.Initialize(dlg.StyleName, dlg.StyleId, true);
                _ = ShowModalDialogHelper(dlg2);
                saveId = dlg2.StyleId;
                dlg2.Dispose();
            }
            Initialize();
            if (saveId.IsValid) {
                for (int i = 0; i < styleIds_.Length; i++) {
                    if (styleIds_[i] == saveId) {
                        this.styleNamesListBox.SelectedIndex = i;
                        break;
                    }
                }
            }
            dlg.Dispose();
        }

        /// <summary>
        /// Reads the selected style's name, runs the edit dialog, then rebuilds the list. The
        /// earlier index is restored because Initialize would otherwise select the current style.
        /// Activate and Focus bring input back to this dialog after the child closes.
        /// </summary>
        private void modifyButton_Click(object sender, EventArgs e) {
            string name = null;
            int selIdx = this.styleNamesListBox.SelectedIndex;
            if (DebugUtil.Verify(selIdx >= 0 && selIdx < styleIds_.Length,
                        "Modify button should not have been enabled")) {
                using (Transaction trans = database_.TransactionManager.StartTransaction()) {
                    name = ((MlineStyle)trans.GetObject(styleIds_[selIdx],
                                OpenMode.ForRead)).Name;

                    trans.Commit();
                }
            }

            if (DebugUtil.Verify(name != null, "Could not determine style name of style to be modified")) {
                MlineStyleEditForm dlg = new MlineStyleEditForm();
                dlg.PreviewControl = this.mlineStylePreviewControl;
                dlg.Initialize(name, styleIds_[selIdx], false);
                _ = ShowModalDialogHelper(dlg);
                dlg.Dispose();
                Initialize();
                this.styleNamesListBox.SelectedIndex = selIdx;
                this.Activate();
                _ = this.modifyButton.Focus();
            }
        }

        private void renameButton_Click(object sender, EventArgs e) {
            StartInPlaceRename();
        }

        private void deleteButton_Click(object sender, EventArgs e) {
            DeleteSelection();
        }

        /// <summary>
        /// Passes the .mln path into the load dialog and keeps whatever file it ends on. Initialize
        /// then picks up any styles it added.
        /// </summary>
        private void loadButton_Click(object sender, EventArgs e) {
            MlineLoadForm dlg = new MlineLoadForm();
            dlg.CurrentFile = currentMlnFilename_;
            dlg.Initialize();
            _ = ShowModalDialogHelper(dlg);
            currentMlnFilename_ = dlg.CurrentFile;
            Initialize();
            UpdateSelected();
        }

        /// <summary>
        /// ShowSaveDialog gets the field by ref, so a file chosen there becomes the default for
        /// later loads and saves.
        /// </summary>
        private void saveButton_Click(object sender, EventArgs e) {
            int selIdx = this.styleNamesListBox.SelectedIndex;
            if (DebugUtil.Verify(selIdx != -1, "No actively selected style")) {
                ObjectId id = styleIds_[selIdx];
                disableMessageFilter_ = true;
                MlinesMgdServices.ShowSaveDialog(id, ref currentMlnFilename_);
                disableMessageFilter_ = false;
            }
        }

        private void okButton_Click(object sender, EventArgs e) {
            saveChanges_ = true;
            this.Close();
        }

        private void cancelButton_Click(object sender, EventArgs e) {
            saveChanges_ = false;
            this.Close();
        }

        private void helpButton_Click(object sender, EventArgs e) {
            HelpUtil.InvokeMlstyleHelp();
        }

        #endregion Event Handlers

        /// <summary>
        /// Fixing MinimumSize at the designed size lets the dialog grow but not shrink. The message
        /// filter registered here is removed in Closing.
        /// </summary>
        private void MlineStyleForm_Load(object sender, EventArgs e) {
            this.MinimumSize = this.Size;
            if (currentMlnFilename_ == null) {
                currentMlnFilename_ = MlinesMgdServices.GetDefaultMlnFilename();
            }
            System.Windows.Forms.Application.AddMessageFilter(this);
            UpdateSelected();
        }

        /// <summary>
        /// Closing is refused while an in-place rename is open. Otherwise the filter is removed,
        /// the outer transaction is committed or aborted according to saveChanges_, and the preview
        /// control lets go of its style copy.
        /// </summary>
        private void MlineStyleForm_Closing(object sender, CancelEventArgs e) {
            // do not close when inplace mode is active
            if (iptextBox.Visible) {
                e.Cancel = true;
                return;
            }
            System.Windows.Forms.Application.RemoveMessageFilter(this);
            if (saveChanges_) {
                transaction_.Commit();
            } else {
                transaction_.Abort();
            }
            mlineStylePreviewControl.PreviewStyle = null;
            MlinesMgdServices.CloseCachedMLStyle();
        }

        private void MlineStyleForm_Click(object sender, EventArgs e) {
        }

        #region IMessageFilter Members

        /// <summary>
        /// Sees every keydown in the application before any control does. It acts only when it is
        /// not suppressed, the form can be selected, no in-place edit is open, and the focus is
        /// inside this form. The low 16 bits of WParam give the key without modifiers, so for
        /// example Delete pressed while the OK button has focus still deletes the selected style.
        /// Returning true consumes the key, so the list's KeyDown handler does not see it.
        /// </summary>
        public bool PreFilterMessage(ref Message m) {
            const int WM_KEYDOWN = 0x0100;

            if (!disableMessageFilter_ && CanSelect && !iptextBox.Visible) {
                if (m.Msg == WM_KEYDOWN && ContainsFocus) {
                    Keys key = (Keys)((int)m.WParam & 0xFFFF);
                    return HandleStyleListKeyDown(key);
                }
            }
            return false;
        }

        #endregion
    }
}
