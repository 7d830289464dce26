/*
 * Shows a list of drawing files supplied by the caller, each one unchecked, and gives back the
 * checked ones as full paths. Each row shows the name and the folder in separate columns. OK
 * rebuilds SelectedFiles from those two columns and closes with DialogResult.OK, while Cancel
 * closes without touching the list. A context menu checks, unchecks or inverts every row.
 * Mouse-down records every check state so that mouse-up can restore them when Shift or Ctrl is
 * held, undoing check changes a modified click makes in the list view.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.IO;
using System.Collections.Generic;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Windows;
using Autodesk.AutoCAD.Internal.Forms;
using Autodesk.Windows.Forms;

namespace Autodesk.AutoCAD.DataExtractionWizard
{
    public class NewDrawingFoundDialog : System.Windows.Forms.Form
    {
    #region Properties & member variables
        List<string> m_selectedFiles;

        const string DEXT_HIDC_NEWDRAWING_LISTVIEW  = "DEXT_HIDC_NEWDRAWING_LISTVIEW";
        const string DEXT_HIDC_CANCEL_BTN           = "DEXT_HIDC_CANCEL_BTN";
        const string DEXT_HIDC_OK_BTN               = "DEXT_HIDC_OK_BTN";
    #endregion

    #region Constructor
        /// <summary>
        /// Provides a dialog to decide if any new drawings in the folder
        /// are to be included in the data extraction.
        /// </summary>
        public NewDrawingFoundDialog(List<string> filelist)
        {
            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();
            newDrawinglistView.EnableAutoScaleColumnHeader(this);

            // Add context help.
            helpProvider = new Autodesk.AutoCAD.Internal.Forms.HelpProvider();
            // Sets the help topic for the dialog and gives the list and both buttons their own
            // context-help ids.
            helpProvider.HelpTopic = "NewDrawingFoundDialog";
            helpProvider.Add( newDrawinglistView, DEXT_HIDC_NEWDRAWING_LISTVIEW );
            helpProvider.Add( okButton, DEXT_HIDC_OK_BTN );
            helpProvider.Add( cancelButton, DEXT_HIDC_CANCEL_BTN );

            // Display each new file that's been found
            foreach (string file in filelist)
            {
                FileInfo fileInfo = new FileInfo(file);
                // The first column is left empty for the check box; sub-items 1 and 2 hold the
                // name and the folder, which okButton_Click joins back into a path.
                ListViewItem lvItem = new ListViewItem(new string[3] { null, fileInfo.Name, fileInfo.DirectoryName });
                // Unchecked by default
                lvItem.Checked = false;
                newDrawinglistView.Items.Add(lvItem);
            }
        }
    #endregion

        /// <summary>
        /// Check states captured on mouse-down, one per list row in row order.
        /// </summary>
        List<bool> bListViewCheckState = new List<bool>();
        #region Public Properties
        [System.Runtime.InteropServices.DllImport("user32.dll", EntryPoint = "GetKeyState")]
        protected static extern int GetKeyState(int nVirtKey);

        /// <summary>
        /// Left and right Shift and Ctrl are tested separately; GetKeyState is negative while a key
        /// is down.
        /// </summary>
        protected const int VK_LSHIFT = 0xA0;
        protected const int VK_RSHIFT = 0xA1;
        protected const int VK_LCONTROL = 0xA2;
        protected const int VK_RCONTROL = 0xA3;

        protected override void ScaleControl(System.Drawing.SizeF factor, System.Windows.Forms.BoundsSpecified specified)
        {
            base.ScaleControl(factor, specified);
            this.OnScaleControl(factor);
        }

        //The files that have been selected by the user
        public List<string> SelectedFiles
        {
            get
            {
                // Created on first access, so the getter returns null only if the setter was given
                // null.
                if (m_selectedFiles == null)
                {
                    m_selectedFiles = new List<string>();
                }
                return m_selectedFiles;
            }
            set
            {
                m_selectedFiles = value;
            }
        }
        #endregion

    #region callbacks
        private void okButton_Click(object sender, EventArgs e)
        {
            // Clearing through the property drops any list the caller set and makes sure
            // m_selectedFiles exists, since the loop adds to the field directly.
            SelectedFiles.Clear();
            foreach (ListViewItem lv in newDrawinglistView.Items)
            {
                if (lv.Checked == true)
                {
                    // Rebuilds the path from folder and name; for example folder X and name a.dwg
                    // give X\a.dwg.
                    string fullname = lv.SubItems[2].Text + "\\" + lv.SubItems[1].Text;
                    m_selectedFiles.Add(fullname);
                }
            }
            DialogResult = DialogResult.OK;
        }

        private void checkAllToolStripMenuItem_Click(object sender, EventArgs e)
        {
            foreach (ListViewItem lv in newDrawinglistView.Items)
            {
                lv.Checked = true;
            }
        }

        private void unCheckAllToolStripMenuItem_Click(object sender, EventArgs e)
        {
            foreach (ListViewItem lv in newDrawinglistView.Items)
            {
                lv.Checked = false;
            }
        }

        private void invertSelectionToolStripMenuItem_Click(object sender, EventArgs e)
        {
            foreach (ListViewItem lv in newDrawinglistView.Items)
            {
                lv.Checked = !lv.Checked;
            }
        }

        private void newDrawinglistView_MouseUp(object sender, MouseEventArgs e)
        {
            // Runs only while a modifier key is held, and restores each row from the snapshot
            // taken on mouse-down; this relies on that snapshot holding one entry for every
            // current row.
            if (GetKeyState(VK_LSHIFT) < 0 || GetKeyState(VK_RSHIFT) < 0 ||
                GetKeyState(VK_LCONTROL) < 0 || GetKeyState(VK_RCONTROL) < 0)
            {
                // Workaround the selection issue caused by list view
                for (int i = 0; i < newDrawinglistView.Items.Count; i++)
                {
                    newDrawinglistView.Items[i].Checked = bListViewCheckState[i];
                }
            }
        }

        private void newDrawinglistView_MouseDown(object sender, MouseEventArgs e)
        {
            // The snapshot is taken on every mouse-down, whatever keys are held.
            bListViewCheckState.Clear();
            for (int i = 0; i < newDrawinglistView.Items.Count; i++)
            {
                bListViewCheckState.Add(newDrawinglistView.Items[i].Checked);
            }
        }
    #endregion

        #region Windows Form Designer generated code
        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose( bool disposing )
        {
            if( disposing )
            {
                if(components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose( disposing );
        }

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(NewDrawingFoundDialog));
            this.label1 = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.label3 = new System.Windows.Forms.Label();
            this.okButton = new System.Windows.Forms.Button();
            this.cancelButton = new System.Windows.Forms.Button();
            this.contextMenuStrip = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.checkAllToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.unCheckAllToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.invertSelectionToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.newDrawinglistView = new System.Windows.Forms.ListView();
            this.columnCheckBox = new System.Windows.Forms.ColumnHeader();
            this.drawingNameHeader = new System.Windows.Forms.ColumnHeader();
            this.drawingFolderHeader = new System.Windows.Forms.ColumnHeader();
            this.contextMenuStrip.SuspendLayout();
            this.SuspendLayout();
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // label2
            // 
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            // 
            // label3
            // 
            resources.ApplyResources(this.label3, "label3");
            this.label3.Name = "label3";
            // 
            // okButton
            // 
            resources.ApplyResources(this.okButton, "okButton");
            this.okButton.Name = "okButton";
            this.okButton.UseVisualStyleBackColor = true;
            this.okButton.Click += new System.EventHandler(this.okButton_Click);
            // 
            // cancelButton
            // 
            resources.ApplyResources(this.cancelButton, "cancelButton");
            this.cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.cancelButton.Name = "cancelButton";
            this.cancelButton.UseVisualStyleBackColor = true;
            // 
            // contextMenuStrip
            // 
            this.contextMenuStrip.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.checkAllToolStripMenuItem,
            this.unCheckAllToolStripMenuItem,
            this.toolStripSeparator1,
            this.invertSelectionToolStripMenuItem});
            this.contextMenuStrip.Name = "contextMenuStrip";
            resources.ApplyResources(this.contextMenuStrip, "contextMenuStrip");
            // 
            // checkAllToolStripMenuItem
            // 
            this.checkAllToolStripMenuItem.Name = "checkAllToolStripMenuItem";
            resources.ApplyResources(this.checkAllToolStripMenuItem, "checkAllToolStripMenuItem");
            this.checkAllToolStripMenuItem.Click += new System.EventHandler(this.checkAllToolStripMenuItem_Click);
            // 
            // unCheckAllToolStripMenuItem
            // 
            this.unCheckAllToolStripMenuItem.Name = "unCheckAllToolStripMenuItem";
            resources.ApplyResources(this.unCheckAllToolStripMenuItem, "unCheckAllToolStripMenuItem");
            this.unCheckAllToolStripMenuItem.Click += new System.EventHandler(this.unCheckAllToolStripMenuItem_Click);
            // 
            // toolStripSeparator1
            // 
            this.toolStripSeparator1.Name = "toolStripSeparator1";
            resources.ApplyResources(this.toolStripSeparator1, "toolStripSeparator1");
            // 
            // invertSelectionToolStripMenuItem
            // 
            this.invertSelectionToolStripMenuItem.Name = "invertSelectionToolStripMenuItem";
            resources.ApplyResources(this.invertSelectionToolStripMenuItem, "invertSelectionToolStripMenuItem");
            this.invertSelectionToolStripMenuItem.Click += new System.EventHandler(this.invertSelectionToolStripMenuItem_Click);
            // 
            // newDrawinglistView
            // 
            resources.ApplyResources(this.newDrawinglistView, "newDrawinglistView");
            this.newDrawinglistView.CheckBoxes = true;
            this.newDrawinglistView.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnCheckBox,
            this.drawingNameHeader,
            this.drawingFolderHeader});
            this.newDrawinglistView.ContextMenuStrip = this.contextMenuStrip;
            this.newDrawinglistView.FullRowSelect = true;
            this.newDrawinglistView.Name = "newDrawinglistView";
            this.newDrawinglistView.UseCompatibleStateImageBehavior = false;
            this.newDrawinglistView.View = System.Windows.Forms.View.Details;
            this.newDrawinglistView.MouseUp += new System.Windows.Forms.MouseEventHandler(this.newDrawinglistView_MouseUp);
            this.newDrawinglistView.MouseDown += new System.Windows.Forms.MouseEventHandler(this.newDrawinglistView_MouseDown);
            // 
            // columnCheckBox
            // 
            resources.ApplyResources(this.columnCheckBox, "columnCheckBox");
            // 
            // drawingNameHeader
            // 
            resources.ApplyResources(this.drawingNameHeader, "drawingNameHeader");
            // 
            // drawingFolderHeader
            // 
            resources.ApplyResources(this.drawingFolderHeader, "drawingFolderHeader");
            // 
            // NewDrawingFoundDialog
            // 
            this.AcceptButton = this.okButton;
            this.CancelButton = this.cancelButton;
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.newDrawinglistView);
            this.Controls.Add(this.cancelButton);
            this.Controls.Add(this.label3);
            this.Controls.Add(this.okButton);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.label1);
            this.HelpButton = true;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "NewDrawingFoundDialog";
            this.ShowInTaskbar = false;
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show;
            this.EnableDefaultAutoScale(System.Windows.Forms.AutoScaleMode.Dpi, true);
            this.contextMenuStrip.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion

        private System.ComponentModel.IContainer components;
        private Label label1;
        private Label label2;
        private Label label3;
        private Button okButton;
        private Button cancelButton;
        Autodesk.AutoCAD.Internal.Forms.HelpProvider helpProvider;
        private ContextMenuStrip contextMenuStrip;
        private ToolStripMenuItem checkAllToolStripMenuItem;
        private ToolStripMenuItem unCheckAllToolStripMenuItem;
        private ToolStripSeparator toolStripSeparator1;
        private ToolStripMenuItem invertSelectionToolStripMenuItem;
        private ListView newDrawinglistView;
        private ColumnHeader drawingNameHeader;
        private ColumnHeader drawingFolderHeader;
        private ColumnHeader columnCheckBox;
   }
}
