/*
 * Builds the wizard page where the user picks what to extract from: either entities selected in
 * the current drawing, or a set of drawing files and folders shown in a checkbox tree. The tree
 * has a Folders root, whose FolderInfoTreeNode children list the drawings found in each folder,
 * and a Drawings root of individually added files. While object selection is chosen, a third
 * Drawings root holding only the current drawing replaces both. InitPanel loads the tree from the
 * shared SourcePanelData through DoDataExchange(false), user actions edit only the tree, and
 * TryNext writes the tree back through DoDataExchange(true) before the type table is built.
 * EnableDisableNextButton runs after each change, so Next is enabled only when there is something
 * to extract.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Data;
using System.IO;
using System.Text;
using System.Windows.Forms;
using System.ComponentModel;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DataExtraction;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Windows;
using Autodesk.Windows;
using Autodesk.Windows.Forms;
using AcadTaskDialog = Autodesk.AutoCAD.Internal.AcadTaskDialogs;
using TaskDialog = Autodesk.Windows.TaskDialog;
using ActiveXTaskDialogEventHandler = System.EventHandler;
using ActiveXTaskDialog = Autodesk.AutoCAD.Windows.TaskDialog;
using Application = Autodesk.AutoCAD.ApplicationServices.Application;
using OpenFileDialog = Autodesk.AutoCAD.Windows.OpenFileDialog;
using OpenFileDialogFlags = Autodesk.AutoCAD.Windows.OpenFileDialog.OpenFileDialogFlags;
using Autodesk.AutoCAD.Internal;

namespace Autodesk.AutoCAD.DataExtractionWizard
{
    /// <summary>
    /// Overrides InitPanel, TryNext and EnableNavigateNext of the navigation base panel; those
    /// overrides are where this page's tree is synchronised with the wizard's shared
    /// SourcePanelData.
    /// </summary>
    public class DefineSourcePanel : WizardPanelWithNavigation
    {
        #region Private members

        /// <summary>
        /// Shared source settings taken from the wizard data; it is re-read in Initialize and
        /// InitPanel, so it always points at the current wizard data object rather than a private
        /// copy.
        /// </summary>
        SourcePanelData _sourceData;
        private Autodesk.AutoCAD.Internal.Forms.HelpProvider _helpProvider;
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.Button settingsButton;

        /// <summary>
        /// Created lazily by Add Folder and kept between clicks, so reopening it shows the values
        /// last entered; Edit Folder Settings replaces it with a dialog pre-filled from the chosen
        /// folder.
        /// </summary>
        FolderMonitoringDialog folderMonitoringDlg = null;
        private System.Windows.Forms.GroupBox DataSourceGroupBox;
        private System.Windows.Forms.Panel dataSourcePanel;
        private System.Windows.Forms.RadioButton SelectObjectsRadioButton;
        private System.Windows.Forms.RadioButton drawingsRadioButton;
        private System.Windows.Forms.Label SourceViewLabel;
        private System.Windows.Forms.CheckBox includeCurrentDrawingCheckBox;
        private System.Windows.Forms.Button addDrawingsButton;
        private System.Windows.Forms.Button addFolderButton;

        /// <summary>
        /// Root that owns one FolderInfoTreeNode per folder; its grandchildren are the drawings
        /// found in those folders.
        /// </summary>
        private System.Windows.Forms.TreeNode folderTreeNode;
        /// <summary>
        /// Root for drawings added one by one or through a sheet set; each child's Tag is an
        /// IDxFileReference and its Name is the lower-cased path.
        /// </summary>
        private System.Windows.Forms.TreeNode dwgTreeNode;
        /// <summary>
        /// Root shown instead of the other two while object selection is active; Initialize gives
        /// it exactly one child, the current drawing, which DoDataExchange(true) reads as Nodes[0].
        /// </summary>
        private System.Windows.Forms.TreeNode dwgTreeNodeCurrentDwgOnly;
        private CheckBoxTreeView drawingFilesTreeView;
        /// <summary>
        /// Full path of the drawing open when Initialize ran; compared case-insensitively against
        /// node keys to find the current drawing in the tree.
        /// </summary>
        private string currentDwgName;
        private System.Windows.Forms.ImageList Panel2imageList;
        /// <summary>
        /// Image indices into Panel2imageList; they match the insertion order of the three images
        /// added in the constructor (0, 1, 2) and FolderInfoTreeNode picks 1 for live folders and 0
        /// for static ones.
        /// </summary>
        private const int kStaticFolderBmpIndex = 0;
        private const int kLiveFolderBmpIndex = 1;
        private const int kDwgBmpIndex = 2;

        /// <summary>
        /// Snapshot of the tree's multi-selection taken in MouseDown on a right click, so
        /// NodeMouseClick can restore it after the click changes the selection.
        /// </summary>
        private List<TreeNode> selectedNodes = new List<TreeNode>();
        private ContextMenuStrip foldercontextMenuStrip;
        private ToolStripMenuItem removeToolStripMenuItem;
        private Button selectObjectButton;

        private ToolStripMenuItem editFolderSettingToolStripMenuItem;
        private ToolTip toolTip;
        private Button removeButton;
        private ToolStripMenuItem checkAllToolStripMenuItem;
        private ToolStripSeparator toolStripSeparator1;
        private ToolStripMenuItem uncheckAllToolStripMenuItem;
        private ToolStripMenuItem invertSelectionToolStripMenuItem;
        private ContextMenuStrip folderdwgcontextMenuStrip;
        private ToolStripSeparator toolStripSeparator2;
        private ToolStripMenuItem folderdwgCheckAlltoolStripMenuItem;
        private ToolStripMenuItem folderdwgUncheckAlltoolStripMenuItem;
        private ToolStripMenuItem folderdwgInvertSelectiontoolStripMenuItem;
        private ContextMenuStrip dwgcontextMenuStrip;
        private ToolStripMenuItem dwgremoveToolStripMenuItem;
        #endregion

        #region Constructors and Initializers

        public DefineSourcePanel(WizardManager wManager, string name,
            string previous, string next, bool finish)
            : base(wManager, name, previous, next, finish)
        {
            // The designer code must run first because the image list and tree view it creates are
            // used below and by Initialize.
            InitializeComponent();
            // The images are added in code after InitializeComponent, so their keys "0", "1" and
            // "2" land at the positions the kStaticFolderBmpIndex, kLiveFolderBmpIndex and
            // kDwgBmpIndex constants use.
            this.Panel2imageList.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit;
            this.Panel2imageList.Images.Add("0", Autodesk.Windows.Forms.AdaptiveImage.Bitmap(new System.Uri("pack://application:,,,/AcDxWizard;component/Resources/Images/Block_Folder.tif")));
            this.Panel2imageList.Images.Add("1", Autodesk.Windows.Forms.AdaptiveImage.Bitmap(new System.Uri("pack://application:,,,/AcDxWizard;component/Resources/Images/Block_Folder.tif")));
            this.Panel2imageList.Images.Add("2", Autodesk.Windows.Forms.AdaptiveImage.Bitmap(new System.Uri("pack://application:,,,/AcDxWizard;component/Resources/Images/DWG_16.tif")));
            Initialize();

            // The select-objects tooltip text is copied onto the help provider and then cleared
            // from the plain ToolTip, so the button shows only the help provider's tip and not
            // two.
            _helpProvider = new Autodesk.AutoCAD.Internal.Forms.HelpProvider();
            _helpProvider.SetToolTip(this.selectObjectButton, this.toolTip.GetToolTip(this.selectObjectButton));
            this.toolTip.RemoveAll();
        }

        /// <summary>
        /// Resets the tree to its default state: empty Folders root, Drawings root holding only the
        /// current drawing (checked), and the drawings option selected. InitPanel calls it again
        /// when the wizard is not using a template, which discards anything DoDataExchange(false)
        /// had loaded.
        /// </summary>
        public void Initialize()
        {
            drawingFilesTreeView.Nodes.Clear();
            _sourceData = wizardManager.DataExtractionManager.WizardData.SourcePanelData;


            // "NoCheckBox" in ToolTipText is a marker, not user text:
            // drawingFilesTreeView_DrawNode looks for it and hides the node's checkbox, so the
            // root nodes never show one.
            folderTreeNode = new TreeNode(LocalResources.GetString("Folders"), kStaticFolderBmpIndex, kStaticFolderBmpIndex);
            dwgTreeNode = new TreeNode(LocalResources.GetString("Drawings"), kDwgBmpIndex, kDwgBmpIndex);
            dwgTreeNodeCurrentDwgOnly = new TreeNode(LocalResources.GetString("Drawings"), kDwgBmpIndex, kDwgBmpIndex);
            folderTreeNode.ToolTipText = "NoCheckBox";
            dwgTreeNode.ToolTipText = "NoCheckBox";
            dwgTreeNodeCurrentDwgOnly.ToolTipText = "NoCheckBox";

            drawingFilesTreeView.Nodes.Add(folderTreeNode);
            drawingFilesTreeView.Nodes.Add(dwgTreeNode);

            // Add CurrentDwg node to both dwgTreeNode collections
            currentDwgName = WizardManager.CurrentDwgFileName;
            // The current drawing goes into both Drawings roots so that switching between the two
            // source modes in UpdateDrawingFilesTreeView needs no rebuild.
            AddDwgNode(dwgTreeNodeCurrentDwgOnly, currentDwgName, false, true/*set the check box of the current drawing*/);
            AddDwgNode(dwgTreeNode, currentDwgName, false, true/*set the check box of the current drawing*/);
            dwgTreeNode.Expand();

            // Mode is set before EnableDisableControls so the buttons are enabled to match the
            // drawings option.
            drawingsRadioButton.Checked = true;
            includeCurrentDrawingCheckBox.Checked = true;
            EnableDisableControls();
        }

        #endregion


        #region HighDpi support
        /// <summary>
        /// Forwards the DPI scale factor to OnScaleControl after the normal scaling, so the panel's
        /// own scaling logic runs whenever Windows Forms rescales the control.
        /// </summary>
        protected override void ScaleControl(SizeF factor, BoundsSpecified specified)
        {
            base.ScaleControl(factor, specified);
            this.OnScaleControl(factor);
        }
        #endregion


        #region event handlers

        /// <summary>
        /// Runs an entity selection in the drawing editor; a null result leaves the previous
        /// selection and types untouched. Otherwise it replaces the stored object handles and the
        /// object panel's type list with those of the new selection, then re-evaluates Next.
        /// </summary>
        private void selectObjectsButton_Click(object sender, System.EventArgs e)
        {

            ObjectIdCollection selectionSet = ExtractionManager.SelectEntities();
            if (selectionSet != null)
            {
                // The datasource has changed so clear old selected objects and clear old selected types.
                if (_sourceData.SelectedObjects != null)
                {
                    _sourceData.SelectedObjects.Clear();
                }
                wizardManager.DataExtractionManager.WizardData.ObjectPanelData.SelectedTypes.Clear();

                // Each id is opened read-only only to learn its runtime class name; the handle is
                // stored rather than the ObjectId, and the type name (for example the full .NET
                // name of the entity class) seeds the object panel's selected types.
                using (ReadOnlyTransaction trans = new ReadOnlyTransaction(ExtractionManager.CurDb()))
                {
                    foreach (ObjectId id in selectionSet)
                    {
                        _sourceData.SelectedObjects.Add(id.Handle);

                        // This could be a code that is not supported by DBX.
                        // We haven't found any of those in our test yet
                        // but if it does happen this will throw which should be
                        // ok
                        string entityType = (trans.GetObject(id) as Entity).GetType().ToString();
                        wizardManager.DataExtractionManager.WizardData.ObjectPanelData.SelectedTypes.Add(entityType);
                    }
                }

                EnableDisableNextButton();
            }
        }

        /// <summary>
        /// Opens the additional settings dialog modally over the wizard form; the dialog works on
        /// the shared wizard data directly, so nothing is copied back here.
        /// </summary>
        private void settingsButton_Click(object sender, EventArgs e)
        {
            AdditionalSettingsDialog _settingsDialog = new AdditionalSettingsDialog(wizardManager.DataExtractionManager.WizardData);
            Application.ShowModalDialog(ParentForm, _settingsDialog, false);
        }

        /// <summary>
        /// Shared by both radio buttons through SelectObjectsRadioButton's CheckedChanged; order
        /// matters: controls first, then the tree roots are swapped, then Next is evaluated against
        /// the newly shown mode.
        /// </summary>
        private void SelectRadioButton_CheckedChanged(object sender, System.EventArgs e)
        {
            EnableDisableControls();
            UpdateDrawingFilesTreeView();
            EnableDisableNextButton();
        }

        /// <summary>
        /// Keeps the Drawings root in step with the checkbox. Keys are lower-cased paths, so
        /// looking up currentDwgName.ToLower() finds the node whatever the case of the stored path;
        /// adding only when absent and removing only when present makes repeated toggles harmless.
        /// </summary>
        private void includeCurrentDrawingCheckBox_CheckedChanged(object sender, EventArgs e)
        {
            string name = currentDwgName.ToLower();
            if (includeCurrentDrawingCheckBox.Checked)
            {
                //add the current drawing if it does not exist.
                if (dwgTreeNode.Nodes.ContainsKey(name) == false)
                    AddDwgNode(dwgTreeNode, currentDwgName, false, true/*set the check box of the current drawing*/);
            }
            else
            {//remove the current drawing if it exists.
                if (dwgTreeNode.Nodes.ContainsKey(name))
                    dwgTreeNode.Nodes.RemoveByKey(name);
            }
            EnableDisableNextButton();
        }

        /// <summary>
        /// On OK, turns the dialog's choices into a DxFolder with its matching drawings, appends it
        /// under Folders (which also drops duplicates from the Drawings root), and expands the
        /// Folders root so the new entry is visible. Cancel changes nothing.
        /// </summary>
        private void addFolderButton_Click(object sender, System.EventArgs e)
        {
            if (folderMonitoringDlg == null)
            {
                folderMonitoringDlg = new FolderMonitoringDialog();
            }

            DialogResult res = Application.ShowModalDialog(ParentForm, folderMonitoringDlg, false);
            if (res == DialogResult.OK)
            {
                DxFolder dxfolder = CreateDxFolderFromFolderDialog(folderMonitoringDlg);
                AddFolderNode(dxfolder);
                if (!folderTreeNode.IsExpanded)
                    folderTreeNode.Expand();
                EnableDisableNextButton();
            }
        }


        #endregion

        /// <summary>
        /// Builds a DxFolder from the dialog values. The stored pattern always ends in .DWG: for
        /// wildcard "*.dxf" the text after the last dot is replaced, giving "*.DWG"; for "A*" with
        /// no dot, ".DWG" is appended, giving "A*.DWG"; for "plan.v2" it becomes "plan.DWG". The
        /// display name gets the wildcard in brackets only when wildcards are on.
        /// </summary>
        private DxFolder CreateDxFolderFromFolderDialog(FolderMonitoringDialog folderMonitoringDlg)
        {
            IDxFileReference fileref = wizardManager.DataExtractionManager.WizardData.NewFileReference(folderMonitoringDlg.FolderName);

            StringBuilder displayName = new StringBuilder();
            displayName.Append(fileref);
            if (folderMonitoringDlg.IsUsingWildCard)
            {
                displayName.AppendFormat(" ( {0} - {1} )", LocalResources.GetString("IDS_WILDCARD"), folderMonitoringDlg.Wildcard);
            }

            string drawingExt = ".DWG";
            string patten = folderMonitoringDlg.Wildcard;
            int pos = patten.LastIndexOf('.');
            if (pos < 0)
            {
                patten += drawingExt;
            }
            else
            {
                patten = patten.Substring(0, pos) + drawingExt;
            }
            DxFolder dxfolder = new DxFolder(fileref, patten,
                                    folderMonitoringDlg.IsIncludingSubFolder,
                                    folderMonitoringDlg.IsUsingWildCard,
                                    folderMonitoringDlg.IsLiveFolder);


            // Every enumerated file whose extension upper-cases to .DWG is put in SelectedFiles,
            // so a newly added static folder starts with all of its drawings checked when
            // PopulateChildren compares against this list.
            dxfolder.SelectedFiles.Clear();
            IEnumerator<System.IO.FileInfo> files = dxfolder.GetEnumerator(RootDir);
            while (files.MoveNext())
            {
                System.IO.FileInfo info = files.Current;
                if (System.IO.Path.GetExtension(info.FullName).ToUpper() != drawingExt)
                    continue;
                IDxFileReference fileRef = new DxFileReference(info.DirectoryName, info.FullName);
                dxfolder.SelectedFiles.Add(fileRef);
            }
            return dxfolder;
        }



        /// <summary>
        /// Lets the user pick several .dwg or .dst files. A .dwg is added to the Drawings root
        /// unless its lower-cased path is already a key there; a .dst sheet set is expanded into
        /// the drawings it lists and only those that exist on disk are added, each with the same
        /// duplicate check.
        /// </summary>
        private void addDrawingsButton_Click(object sender, System.EventArgs e)
        {
            OpenFileDialogFlags flags = OpenFileDialogFlags.ForceDefaultFolder
                                            | OpenFileDialogFlags.DoNotTransferRemoteFiles
                                            | OpenFileDialogFlags.AllowMultiple;
            string defaultFolder = System.Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments);
            OpenFileDialog dlg = new OpenFileDialog(
                LocalResources.GetString("SelectFiles"),
                defaultFolder,
                "dwg;dst",
                "AcDxWzdP2SelectDrawings",
                flags);
            DialogResult result = dlg.ShowDialog();

            // Each file sets result to None, so after one pass the loop ends unless a dialog
            // reopened inside the pass returned OK and no later file in that pass reset result; in
            // that case the new selection is processed on the next iteration.
            while (result == DialogResult.OK)
            {
                Hashtable ht = new Hashtable();
                string[] files = dlg.GetFilenames();
                foreach (string file in files)
                {
                    result = DialogResult.None;
                    // At this point, we know the file name doesn't exist in the list
                    // because the standard file open dialog enforces unique file names,
                    // In this case, it just means that the file name might not have upper case drive name
                    string norm_name = file.ToLower();
                    if (dwgTreeNode.Nodes.ContainsKey(norm_name) == false)
                    {
                        if (System.IO.File.Exists(file))
                        {
                            // The table is cleared before each sheet set so drawings from an
                            // earlier .dst in the same selection are not added again.
                            ht.Clear();
                            if (String.Compare(System.IO.Path.GetExtension(norm_name), ".dst", StringComparison.Ordinal) == 0)
                            {
                                // Unpack the sheet set and add all the drawings to the tree,
                                // but don't bother with the sheet set.
                                AcSmUtils.GetDrawingsFromSheetSet(file, ht);
                                // Only the table's keys are used; each key is treated as a drawing
                                // path and checked for existence before it is added.
                                foreach (DictionaryEntry de in ht)
                                {
                                    string key = de.Key as string;
                                    if (System.IO.File.Exists(key))
                                    {
                                        norm_name = key.ToLower();
                                        if (dwgTreeNode.Nodes.ContainsKey(norm_name) == false)
                                            AddDwgNode(dwgTreeNode, key, /*hasCheckBox*/ false, /*check*/ true);
                                    }
                                }

                                if (result != DialogResult.None)
                                {
                                    System.Windows.Forms.MessageBox.Show(
                                        String.Format(LocalResources.GetString("NoDwgsFoundInSheetSet"), norm_name),
                                        LocalResources.GetString("AppName"),
                                        MessageBoxButtons.OK,
                                        MessageBoxIcon.Warning);
                                    result = dlg.ShowDialog();
                                }
                            }
                            else
                            {
                                // This is a single file and not a .dst, so just
                                // add it to the dwgTreeNode
                                if (dwgTreeNode.Nodes.ContainsKey(norm_name) == false)
                                    AddDwgNode(dwgTreeNode, file, /*hasCheckBox*/ false, /*check*/ true);
                            }
                        }
                        else
                        {
                            // A missing file is reported by name and the file dialog is reopened
                            // so the user can pick again.
                            System.Windows.Forms.MessageBox.Show(
                                string.Format(LocalResources.GetString("FileNotFound"), file),
                                LocalResources.GetString("AppName"),
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Warning);
                            result = dlg.ShowDialog();
                        }
                    }
                }

                // Next is re-evaluated once per pass, after all files of that selection have been
                // handled.
                EnableDisableNextButton();
            }

        }


        #region Drawing File Treeview Event Handlers
        /// <summary>
        /// Restores a multi-selection lost on right click, then picks the context menu from the
        /// first selected node: folder entries get the folder menu, loose drawings the remove-only
        /// menu, and drawings inside a folder the check/uncheck menu. Roots and object-selection
        /// mode get no menu. Remove is allowed only when no selected node is a root or a drawing
        /// inside a folder; edit only when exactly one folder entry is selected.
        /// </summary>
        private void drawingFilesTreeView_NodeMouseClick(object sender, TreeNodeMouseClickEventArgs e)
        {
            // di-select on the currently selected nodes if not right clicked
            // the node.
            if (e.Button == MouseButtons.Right)
            {
                // MouseDown runs before NodeMouseClick and stored the selection; if the
                // right-clicked node is part of it, the whole stored set is put back so the menu
                // acts on all of them.
                if (selectedNodes.Contains(drawingFilesTreeView.SelectedNode))
                {
                    drawingFilesTreeView.SelectedNodes.Clear();
                    foreach (TreeNode node in selectedNodes)
                        drawingFilesTreeView.SelectedNodes.Add(node);
                }
            }

            List<TreeNode> _selectedlist = drawingFilesTreeView.SelectedNodes;
            TreeNode selectedNode = _selectedlist.Count > 0 ? _selectedlist[0] : null;
            if (selectedNode == null)
            {
                this.drawingFilesTreeView.ContextMenuStrip = null;
            }
            else if (selectedNode.Tag is IDxFolder)
            {
                this.drawingFilesTreeView.ContextMenuStrip = foldercontextMenuStrip;
            }
            else if (selectedNode.Tag is IDxFileReference)
            {
                if (selectedNode.Parent == dwgTreeNode)
                    this.drawingFilesTreeView.ContextMenuStrip = dwgcontextMenuStrip;
                else
                    this.drawingFilesTreeView.ContextMenuStrip = folderdwgcontextMenuStrip;
            }
            else
                this.drawingFilesTreeView.ContextMenuStrip = null;

            if (this.SelectObjectsRadioButton.Checked == true)
            {// no context menu is need when it is selecting entity.
                this.drawingFilesTreeView.ContextMenuStrip = null;
            }


            // we can only enable "remove" functions if user selects file/drawing
            bool enableRemove = _selectedlist.Count > 0;
            foreach (TreeNode node in _selectedlist)
            {
                // A node whose grandparent is folderTreeNode is a drawing listed inside a folder;
                // such files can only be unchecked, not removed, because the folder's contents
                // come from disk.
                if (node == folderTreeNode ||
                    node == dwgTreeNode ||
                    (node.Parent != null && node.Parent.Parent == folderTreeNode))
                {
                    enableRemove = false;
                    break;
                }
            }
            if (this.SelectObjectsRadioButton.Checked == true)
                enableRemove = false;

            removeButton.Enabled = dwgremoveToolStripMenuItem.Enabled = removeToolStripMenuItem.Enabled = enableRemove;
            // The second test repeats the count check and adds that the node must be a direct
            // child of Folders, i.e. a folder entry.
            bool enableEdit = (_selectedlist.Count == 1);
            if (enableEdit)
                enableEdit = _selectedlist.Count < 2 && _selectedlist[0].Parent == folderTreeNode;
            editFolderSettingToolStripMenuItem.Enabled = enableEdit;
        }

        /// <summary>
        /// Delete does not remove anything; it only clears the checkbox of the focused node if it
        /// is checked, which through AfterCheck re-evaluates Next.
        /// </summary>
        private void drawingFilesTreeView_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
        {
            if (Keys.Delete == e.KeyData)
            {
                TreeNode nodeSelected = drawingFilesTreeView.SelectedNode;

                if (nodeSelected != null && nodeSelected.Checked == true)
                {
                    nodeSelected.Checked = false;
                }
            }
        }

        /// <summary>
        /// Captures the selection on right mouse down, before the tree changes it, for use in
        /// NodeMouseClick.
        /// </summary>
        private void drawingFilesTreeView_MouseDown(object sender, MouseEventArgs e)
        {
            if (e.Button == MouseButtons.Right)
            {
                selectedNodes.Clear();
                foreach (TreeNode node in drawingFilesTreeView.SelectedNodes)
                    selectedNodes.Add(node);
            }
        }

        /// <summary>
        /// Owner draw is on for the tree, so each node passes through here; nodes carrying the
        /// "NoCheckBox" marker (roots, folder entries and loose drawings) have their checkbox
        /// hidden.
        /// </summary>
        private void drawingFilesTreeView_DrawNode(object sender, DrawTreeNodeEventArgs e)
        {
            if (e.Node.ToolTipText == "NoCheckBox")
                drawingFilesTreeView.HideCheckBox(e.Node);
        }

        /// <summary>
        /// Any check change can decide whether a folder still has a selected drawing, so Next is
        /// re-evaluated every time.
        /// </summary>
        private void drawingFilesTreeView_AfterCheck(object sender, TreeViewEventArgs e)
        {
            EnableDisableNextButton();
        }

        /// <summary>
        /// For each selected node, checks every drawing of the related folder: a folder entry's own
        /// children, or all siblings of a selected drawing. Selecting one file therefore affects
        /// its whole folder.
        /// </summary>
        private void checkAllToolStripMenuItem_Click(object sender, EventArgs e)
        {
            foreach (TreeNode node in drawingFilesTreeView.SelectedNodes)
            {
                if (node == null) continue;
                List<TreeNode> FolderList = new List<TreeNode>();

                if (node.Tag is IDxFolder)
                {
                    if (FolderList.Contains(node) == false)
                    {

                        foreach (TreeNode n in node.Nodes)
                            n.Checked = true;

                        FolderList.Add(node);
                    }
                }
                else if (node.Tag is IDxFileReference)
                {
                    if (FolderList.Contains(node.Parent) == false)
                    {
                        foreach (TreeNode n in node.Parent.Nodes)
                            n.Checked = true;
                        FolderList.Add(node.Parent);
                    }

                }

            }
        }

        /// <summary>
        /// Same target set as Check All, but clears every checkbox; a folder with nothing checked
        /// no longer counts towards enabling Next.
        /// </summary>
        private void uncheckAllToolStripMenuItem_Click(object sender, EventArgs e)
        {
            foreach (TreeNode node in drawingFilesTreeView.SelectedNodes)
            {
                if (node == null) continue;
                List<TreeNode> FolderList = new List<TreeNode>();

                if (node.Tag is IDxFolder)
                {
                    if (FolderList.Contains(node) == false)
                    {
                        foreach (TreeNode n in node.Nodes)
                            n.Checked = false;
                        FolderList.Add(node);
                    }
                }
                else if (node.Tag is IDxFileReference)
                {
                    if (FolderList.Contains(node.Parent) == false)
                    {

                        foreach (TreeNode n in node.Parent.Nodes)
                            n.Checked = false;
                        FolderList.Add(node.Parent);
                    }
                }
            }
        }

        /// <summary>
        /// Same target set as Check All, flipping each drawing's checkbox; a folder reached through
        /// several selected drawings is flipped once per selected node.
        /// </summary>
        private void invertSelectionToolStripMenuItem_Click(object sender, EventArgs e)
        {
            foreach (TreeNode node in drawingFilesTreeView.SelectedNodes)
            {
                if (node == null) continue;
                List<TreeNode> FolderList = new List<TreeNode>();

                if (node.Tag is IDxFolder)
                {
                    if (FolderList.Contains(node) == false)
                    {
                        foreach (TreeNode n in node.Nodes)
                            n.Checked = !n.Checked;
                        FolderList.Add(node);
                    }
                }
                else if (node.Tag is IDxFileReference)
                {
                    if (FolderList.Contains(node.Parent) == false)
                    {
                        foreach (TreeNode n in node.Parent.Nodes)
                            n.Checked = !n.Checked;

                        FolderList.Add(node.Parent);
                    }
                }
            }
        }

        #endregion
        #region Folder Treeview Event Handlers

        private void contextMenuStrip_Opening(object sender, CancelEventArgs e)
        {
        }
        /// <summary>
        /// Root directory of the wizard data, passed to Resolve and to folder enumeration so
        /// relative file references become full paths.
        /// </summary>
        private static string RootDir
        {
            get { return (WizardManager.Instance.DataExtractionManager.WizardData.GetRootDirectory()); }
        }

        /// <summary>
        /// Tree node for one folder entry; its Tag holds the IDxFolder and its children are the
        /// drawings the folder currently yields.
        /// </summary>
        private class FolderInfoTreeNode : TreeNode
        {
            /// <summary>
            /// Image index 1 (live) or 0 (static) follows the folder's LiveFolder flag. The text is
            /// the resolved folder path, or the reference's own string when Resolve returns empty,
            /// plus the wildcard in brackets when used; Name is the lower-cased text so the node
            /// can be found by key.
            /// </summary>
            public FolderInfoTreeNode(IDxFolder dxfolder)
                : base("", dxfolder.LiveFolder ? 1 : 0, dxfolder.LiveFolder ? 1 : 0)
            {
                // update folder name with wildcard pattern
                IDxFileReference fileRef = dxfolder.Folder;
                string rootDir = (fileRef).ToString();
                string patten = fileRef.Resolve(rootDir);
                if (patten.Length == 0)
                    patten = fileRef.ToString();

                if (dxfolder.UsingWildcard)
                    patten += string.Format(" ( {0} - {1} )", LocalResources.GetString("IDS_WILDCARD"), dxfolder.WildcardPattern);
                this.Text = patten;
                this.Name = (patten.ToLower());
                this.Tag = dxfolder;
            }

            private string RootDir
            {
                get { return (WizardManager.Instance.DataExtractionManager.WizardData.GetRootDirectory()); }
            }

            /// <summary>
            /// Returns null when the Tag is not an IDxFolder, which PopulateChildren treats as
            /// nothing to list.
            /// </summary>
            public IDxFolder Folder
            {
                get
                {
                    return this.Tag as IDxFolder;
                }
            }

            /// <summary>
            /// Create children nodes for the folder
            /// </summary>
            public void PopulateChildren()
            {
                // Rebuilds the child list from disk each time it is called. Live folder: every
                // enumerated file is added checked, with checkboxes shown. Static folder: a file
                // is checked only if its full path equals the string of an entry in SelectedFiles,
                // so files found later start unchecked unless CheckStaticFolder added them.
                IDxFolder dxfolder = this.Folder;
                if (dxfolder == null)
                    return;
                DxFolder _dxfolder = dxfolder as DxFolder;
                // A live folder enumerates relative to its own folder reference string, while the
                // static branch below uses the wizard root directory.
                string rootDir = (_dxfolder.Folder).ToString();
                // It's a live Folder, then populate all the files found ( ignore check box only display the files found
                if (_dxfolder.LiveFolder)
                {
                    IEnumerator<System.IO.FileInfo> files = dxfolder.GetEnumerator(rootDir);

                    //clear up the old nodes
                    this.Nodes.Clear();

                    while (files.MoveNext())
                    {
                        System.IO.FileInfo info = files.Current;
                        DxFileReference fileRef = new DxFileReference(rootDir, info.FullName);
                        // Existing children are cleared first, so calling this again after edits
                        // does not duplicate drawing nodes.
                        DefineSourcePanel.AddDwgNode(this, fileRef, true, true);
                    }
                }
                else
                {
                    // Load files from folder
                    IEnumerator<System.IO.FileInfo> files = dxfolder.GetEnumerator(RootDir);

                    //clear up the old nodes
                    this.Nodes.Clear();

                    while (files.MoveNext())
                    {
                        System.IO.FileInfo info = files.Current;
                        DxFileReference fileRef = new DxFileReference(RootDir, info.FullName);
                        bool isSelectedFile = false;
                        // Update the check status
                        foreach (IDxFileReference file in dxfolder.SelectedFiles)
                        {
                            if (file.ToString() == info.FullName)
                            {
                                isSelectedFile = true;
                                break;
                            }
                        }
                        AddDwgNode(this, fileRef, true, isSelectedFile);

                    }

                }

            }

        }

        /// <summary>
        /// Reopens the folder dialog pre-filled from the selected folder entry. On OK a new
        /// DxFolder replaces the old node at the same index, so the folder keeps its place in the
        /// list; its children are rebuilt from disk, and check states from the previous node are
        /// not carried over.
        /// </summary>
        private void editFolderSettingToolStripMenuItem_Click(object sender, EventArgs e)
        {
            if (drawingFilesTreeView.SelectedNode != null)
            {
                FolderInfoTreeNode folderNode = (FolderInfoTreeNode)drawingFilesTreeView.SelectedNode;
                if (folderNode == null)
                    return;

                IDxFolder dxfolder = folderNode.Folder;
                IDxFileReference rootDir = dxfolder.Folder;
                // Resolve can return an empty string; the reference's own text is then shown as
                // the folder path, matching how FolderInfoTreeNode names the node.
                string fileDir = rootDir.Resolve(RootDir);
                if (fileDir.Length == 0)
                    fileDir = rootDir.ToString();

                folderMonitoringDlg = new FolderMonitoringDialog(
                    fileDir,
                    dxfolder.LiveFolder,
                    dxfolder.IncludeSubFolders,
                    dxfolder.UsingWildcard,
                    dxfolder.WildcardPattern);

                DialogResult res = Application.ShowModalDialog(ParentForm, folderMonitoringDlg, false);
                if (res == DialogResult.OK)
                {
                    dxfolder = CreateDxFolderFromFolderDialog(folderMonitoringDlg);
                    int selectedNodeIndex = folderNode.Index;
                    folderNode.Remove();
                    AddFolderNode(selectedNodeIndex, dxfolder);

                    if (!folderTreeNode.IsExpanded)
                        folderTreeNode.Expand();
                    EnableDisableNextButton();
                }

            }

        }

        /// <summary>
        /// Asks for confirmation with one of three task dialogs chosen by the selection (several
        /// nodes, one folder, one drawing), passing the folder or drawing key for the message. On
        /// Yes, removes selected folder entries and loose drawings; roots and drawings inside
        /// folders are skipped.
        /// </summary>
        private void removeToolStripMenuItem_Click(object sender, EventArgs e)
        {
            Dictionary<string, string> keyValues = new Dictionary<string, string>();
            TaskDialogResult result = TaskDialogResult.Cancel;

            if (drawingFilesTreeView.SelectedNode == null && drawingFilesTreeView.SelectedNodes.Count <= 1)
                return;
            else if (drawingFilesTreeView.SelectedNode == null && drawingFilesTreeView.SelectedNodes.Count > 1)
            {
                result = DoTaskDialog(AcadTaskDialog.AcDxWizardRemoveDrawings, null, this.Handle, new TaskDialogCallback(DXRemoveFolderOrDrawingCallback));
            }
            else
            {

                // The node's Name is its lower-cased key, so the dialog shows the path in lower
                // case.
                if (drawingFilesTreeView.SelectedNode.Parent == folderTreeNode)
                {
                    keyValues.Add("FolderName", drawingFilesTreeView.SelectedNode.Name);
                    result = DoTaskDialog(AcadTaskDialog.AcDxWizardRemoveFolder, keyValues, this.Handle, new TaskDialogCallback(DXRemoveFolderOrDrawingCallback));
                }
                else
                {
                    keyValues.Add("DrawingName", drawingFilesTreeView.SelectedNode.Name);
                    result = DoTaskDialog(AcadTaskDialog.AcDxWizardRemoveDrawing, keyValues, this.Handle, new TaskDialogCallback(DXRemoveFolderOrDrawingCallback));
                }
            }

            if (TaskDialogResult.Yes == result)
            {
                List<TreeNode> removeList = new List<TreeNode>();
                foreach (TreeNode node in drawingFilesTreeView.SelectedNodes)
                {
                    if (node.Parent != null)
                    {
                        // If the current drawing is among the removed loose drawings, the include
                        // checkbox is cleared so it does not claim the drawing is still included.
                        if (dwgTreeNode == node.Parent)
                        {
                            if (CoreUtils.AreFilesSame(currentDwgName, node.Name))
                            {
                                this.includeCurrentDrawingCheckBox.Checked = false;
                            }

                            removeList.Add(node);
                        }
                        else if (node.Parent == folderTreeNode)
                        {
                            // Removing a folder that lists the current drawing also clears the
                            // include checkbox.
                            for (TreeNode child = node.FirstNode; child != null; child = child.NextNode)
                            {
                                if (CoreUtils.AreFilesSame(currentDwgName, child.Name))
                                {
                                    this.includeCurrentDrawingCheckBox.Checked = false;
                                }
                            }

                            removeList.Add(node);

                        }
                    }
                }

                // Nodes are detached only after the scan, so the SelectedNodes enumeration above
                // is not disturbed by removals.
                for (int i = removeList.Count - 1; i >= 0; i--)
                    removeList[i].Remove();

                EnableDisableNextButton();
                // The selection has just been removed, so both remove commands are disabled until
                // a new click re-enables them.
                this.removeButton.Enabled = false;
                this.removeToolStripMenuItem.Enabled = false;
            }
        }

        /// <summary>
        /// Loads the named task dialog from the shared source with its placeholder values and shows
        /// it modally over hwndOwner. Returns Cancel when the name is null or the dialog cannot be
        /// created, which callers treat as "do not remove".
        /// </summary>
        private TaskDialogResult DoTaskDialog(string taskDialogName, Dictionary<string, string> keyValues, System.IntPtr hwndOwner, TaskDialogCallback callBack)
        {
            TaskDialogResult result = TaskDialogResult.Cancel;
            if (taskDialogName == null) return result;

            TaskDialog staticTaskDialog = null;

            staticTaskDialog = TaskDialog.CreateFromFile(AcadTaskDialog.Source(), taskDialogName, keyValues);

            if (staticTaskDialog == null) return result;
            if (callBack != null) staticTaskDialog.Callback = callBack;
            result = (TaskDialogResult)staticTaskDialog.Show(hwndOwner);

            return result;
        }

        /// <summary>
        /// While the verification checkbox is ticked, the No button is disabled, so the user can
        /// only confirm or cancel; unticking enables No again.
        /// </summary>
        private bool DXRemoveFolderOrDrawingCallback(ActiveTaskDialog taskDialog,
            TaskDialogCallbackArgs args,
            object mpCallbackData)
        {
            // Only interested in disabling the buttons, if necessary
            if (args.Notification == TaskDialogNotification.VerificationClicked)
            {
                taskDialog.EnableButton((int)TaskDialogResult.No, !args.VerificationFlagChecked);
            }

            // No other handling, so default behavior applies
            return false;
        }
        #endregion
        #region Implementation of IWizardPanel interface
         /// <summary>
         /// Runs when the page is shown; it reloads only when the source data is marked dirty, then
         /// clears the flag, so returning to the page keeps the user's edits.
         /// </summary>
         public override void InitPanel()
        {
            _sourceData = wizardManager.DataExtractionManager.WizardData.SourcePanelData;

            if (_sourceData.Dirty)
            {
                // Load the attributes
                DoDataExchange(false);
                if (!wizardManager.DataExtractionManager.WizardData.IsUsingTemplate)
                {
                    drawingFilesTreeView.Nodes.Clear();
                    // Without a template the page is reset to defaults, replacing what
                    // DoDataExchange(false) just loaded.
                    Initialize();
                }
                else
                {
                    // we don't really need to load the folders because
                    // they are already in the file list.
                    bool curfileFound = false;
                    // With a template the loaded list is kept and the checkbox reflects whether
                    // the current drawing is among the loose drawings; setting it runs the
                    // CheckedChanged handler, which adds or removes the node to match.
                    foreach (TreeNode node in dwgTreeNode.Nodes)
                    {
                        if (currentDwgName.ToLower() == node.Name.ToLower())
                        {
                            curfileFound = true;
                            break;
                        }
                    }

                    includeCurrentDrawingCheckBox.Checked = curfileFound;
                }

                _sourceData.Dirty = false;

                this.removeButton.Enabled = false;
            }
        }

        /// <summary>
        /// In object mode only the select button works; in drawings mode the three drawing-related
        /// controls are enabled and the select button is disabled.
        /// </summary>
        private void EnableDisableControls()
        {
            if (SelectObjectsRadioButton.Checked == true)
            {
                this.selectObjectButton.Enabled = true;
                this.includeCurrentDrawingCheckBox.Enabled = false;
                this.addDrawingsButton.Enabled = false;
                this.addFolderButton.Enabled = false;
            }
            else
            {
                this.selectObjectButton.Enabled = false;
                this.includeCurrentDrawingCheckBox.Enabled = true;
                this.addDrawingsButton.Enabled = true;
                this.addFolderButton.Enabled = true;
            }
        }

        /// <summary>
        /// Objects mode: Next needs at least one stored object handle. Drawings mode: Next is
        /// enabled if the Drawings root has any child, or failing that if any drawing under any
        /// folder is checked; an empty folder or one with all drawings unchecked does not count.
        /// </summary>
        private void EnableDisableNextButton()
        {
            if (SelectObjectsRadioButton.Checked == true)
            {
                if (_sourceData.SelectedObjects == null ||
                    _sourceData.SelectedObjects.Count == 0)
                {
                    wizardManager.WizardBase.NavigateNext.Enabled = false;
                }
                else
                {
                    wizardManager.WizardBase.NavigateNext.Enabled = true;
                }
            }
            else
            {
                // Enable Next if there is any node in the folderView listbox
                if (dwgTreeNode.GetNodeCount(false) > 0)
                    wizardManager.WizardBase.NavigateNext.Enabled = true;
                else
                {
                    // Enable Next if at least one file is selected.
                    foreach (TreeNode folderNode in folderTreeNode.Nodes)
                    {
                        foreach (TreeNode fileNode in folderNode.Nodes)
                        {
                            if (fileNode.Checked)
                            {
                                wizardManager.WizardBase.NavigateNext.Enabled = true;
                                return;// quit loop if there is any file has been selected.
                            }
                        }
                    }
                    wizardManager.WizardBase.NavigateNext.Enabled = false;
                }
            }
        }

        /// <summary>
        /// Swaps which roots are visible for the chosen mode; BeginUpdate and EndUpdate keep the
        /// tree from repainting between the removals and additions.
        /// </summary>
        private void UpdateDrawingFilesTreeView()
        {
            drawingFilesTreeView.BeginUpdate();
            if (SelectObjectsRadioButton.Checked == true)
            {
                // hide Folders and Drawings node and add Drawings node for
                // CurrentDrawingNode only.
                drawingFilesTreeView.Nodes.Remove(folderTreeNode);
                drawingFilesTreeView.Nodes.Remove(dwgTreeNode);
                drawingFilesTreeView.Nodes.Add(dwgTreeNodeCurrentDwgOnly);
                dwgTreeNodeCurrentDwgOnly.Expand();
            }
            else
            {
                drawingFilesTreeView.Nodes.Remove(dwgTreeNodeCurrentDwgOnly);
                drawingFilesTreeView.Nodes.Add(folderTreeNode);
                drawingFilesTreeView.Nodes.Add(dwgTreeNode);

                folderTreeNode.Expand();
                dwgTreeNode.Expand();
            }
            drawingFilesTreeView.EndUpdate();
        }

        /// <summary>
        /// Reading this property recomputes the Next state first, so the value returned reflects
        /// the tree as it is now.
        /// </summary>
        public override bool EnableNavigateNext
        {
            get
            {
                // We need this function to be called when the tree is updated as well.
                // We need to enable the next button if there are drawings in the tree.
                EnableDisableNextButton();

                return wizardManager.WizardBase.NavigateNext.Enabled;
            }
        }

        /// <summary>
        /// Saves the page into the wizard data, then populates the type table; if either fails, or
        /// an exception occurs, the wizard stays on this page. When the drawings use different
        /// units the user may stop here with No. On success the object panel is marked dirty so it
        /// reloads from the new source.
        /// </summary>
        public override bool TryNext()
        {
            try
            {
                if (IsDirty() == true && DoDataExchange(true)
                    && wizardManager.DataExtractionManager.PopulateTypeTable(false) == true)
                {
                    bool sameunit = (wizardManager.DataExtractionManager.ExtractionSettings.DrawingDataExtractor as DxDrawingDataExtractor).IsDrawingHaveSameUnits();
                    if (sameunit == false)
                    {
                        // Need to ask user if they want to continue
                        DialogResult res = System.Windows.Forms.MessageBox.Show(
                            ParentForm,
                            LocalResources.GetString("DrawingUnitMismatchText"),
                            LocalResources.GetString("DrawingUnitMismatchTitle"),
                            MessageBoxButtons.YesNo,
                            MessageBoxIcon.Warning);

                        if (DialogResult.No == res)// cancel switch the wizard change.
                            return false;
                    }

                    wizardManager.DataExtractionManager.WizardData.ObjectPanelData.Dirty = true;
                    return true;
                }
                return false;

            }
            catch (System.Exception)
            {
                return false;
            }


        }
        #endregion

        #region Miscellaneous helper functions

        //add a drawing node.
        internal static void AddDwgNode(TreeNode ownernode, string filename, bool hascheckbox, bool check)
        {
            // Wraps the path in a file reference built by the wizard data, then delegates to the
            // reference overload.
            AddDwgNode(ownernode, WizardManager.Instance.DataExtractionManager.WizardData.NewFileReference(filename),
                hascheckbox, check);
        }

        /// <summary>
        /// The node key is the resolved path lower-cased, which all duplicate checks rely on. Under
        /// a folder entry the folder path plus a backslash is stripped from the display text, so a
        /// file under "D:\Plans" at "D:\Plans\Sub\A.dwg" shows as "Sub\A.dwg". The current drawing
        /// gets an extra suffix from the resources.
        /// </summary>
        internal static void AddDwgNode(TreeNode ownernode, IDxFileReference fileref, bool hascheckbox, bool check)
        {
            string rootDir = WizardManager.Instance.DataExtractionManager.WizardData.GetRootDirectory();
            string fileToAdd = fileref.Resolve(rootDir);
            if (fileToAdd.Length == 0)
                fileToAdd = (fileref).ToString();
            string fileDisplayName = fileToAdd;


            if (ownernode is FolderInfoTreeNode)
            {
                FolderInfoTreeNode parentnode = ownernode as FolderInfoTreeNode;
                string folderPath = parentnode.Folder.Folder.Resolve(WizardManager.Instance.DataExtractionManager.WizardData.GetRootDirectory());
                fileDisplayName = fileDisplayName.Replace(folderPath + "\\", "");
            }

            string normfilename = fileToAdd.ToLower();
            string currentDwgName = WizardManager.CurrentDwgFileName.ToLower();
            if (normfilename == currentDwgName)
                fileDisplayName += LocalResources.GetString("CurrentDrawingSuffix");

            TreeNode fileNode = ownernode.Nodes.Add(fileToAdd.ToLower(), fileDisplayName, kDwgBmpIndex, kDwgBmpIndex);

            // Loose drawings pass false and get the marker that hides their checkbox; drawings
            // inside folders pass true and keep a checkbox.
            if (hascheckbox == false)
                fileNode.ToolTipText = "NoCheckBox";
            else
                fileNode.ToolTipText = "";

            fileNode.Checked = check;
            fileNode.Tag = fileref;
        }



        /// <summary>
        /// Appends the folder after all existing folder entries.
        /// </summary>
        private void AddFolderNode(IDxFolder dxfolder)
        {
            AddFolderNode(folderTreeNode.Nodes.Count, dxfolder);
        }

        /// <summary>
        /// Inserts the folder at nodeIndex, lists its drawings, then deletes from the Drawings root
        /// any loose entry with the same key (ignoring case), so a drawing appears under one parent
        /// only. The reverse index loop keeps RemoveAt from skipping entries.
        /// </summary>
        private void AddFolderNode(int nodeIndex, IDxFolder dxfolder)
        {
            FolderInfoTreeNode folderNode = new FolderInfoTreeNode(dxfolder);
            folderNode.ToolTipText = "NoCheckBox";

            folderTreeNode.Nodes.Insert(nodeIndex, folderNode);
            folderNode.PopulateChildren();

            // delete any drawings node which are in Folders Node
            foreach (TreeNode fileNode in folderNode.Nodes)
            {
                for (int i = dwgTreeNode.Nodes.Count - 1; i >= 0; i--)
                {
                    if (string.Compare(dwgTreeNode.Nodes[i].Name, fileNode.Name, StringComparison.OrdinalIgnoreCase) == 0)
                        dwgTreeNode.Nodes.RemoveAt(i);
                }
            }

            if (folderNode.Nodes.Count > 0)
                folderNode.Expand();
        }

        /// <summary>
        /// For each static folder in the saved list, collects files now on disk whose full path is
        /// in neither SelectedFiles nor UnSelectedFiles, i.e. files that appeared since the list
        /// was saved. If any exist, the user chooses which to add; live folders are skipped since
        /// they list all files anyway.
        /// </summary>
        private void CheckStaticFolder()
        {
            IDxFolder[] FoldersData = _sourceData.QueryDrawingList.Folders;
            if (FoldersData != null && FoldersData.Length > 0)
            {
                // get the New files not in the sdxdata
                List<string> newFoundFileList = new List<string>();
                foreach (IDxFolder folder in FoldersData)
                {
                    DxFolder dxFolder = folder as DxFolder;
                    if (dxFolder != null && dxFolder.LiveFolder == false)
                    {
                        IEnumerator<System.IO.FileInfo> files = dxFolder.GetEnumerator(RootDir);
                        while (files.MoveNext())
                        {
                            System.IO.FileInfo info = files.Current;
                            bool foundFile = false;
                            foreach (IDxFileReference file in dxFolder.SelectedFiles)
                            {
                                if (file.ToString() == info.FullName)
                                {
                                    foundFile = true;
                                    break;
                                }
                            }
                            if (foundFile == true) continue;

                            //check the UnSelectedFiles too.
                            foreach (IDxFileReference file in dxFolder.UnSelectedFiles)
                            {
                                if (file.ToString() == info.FullName)
                                {
                                    foundFile = true;
                                    break;
                                }
                            }

                            if (foundFile == false)
                                newFoundFileList.Add(info.FullName);
                        }
                    }
                }

                // Display newly added drawing list
                if (newFoundFileList.Count != 0)
                {
                    NewDrawingFoundDialog newFoundDlg = new NewDrawingFoundDialog(newFoundFileList);

                    if (newFoundDlg.ShowDialog() == DialogResult.OK)
                    {
                        List<string> addedFile = newFoundDlg.SelectedFiles;
                        // add new file to the static folder file list.
                        UpdateStaticFolder(addedFile);
                    }
                }
            }
        }

        /// <summary>
        /// Adds each chosen path to the SelectedFiles of every static folder whose resolved path
        /// equals the file's directory exactly, so files from subfolders are not added and the
        /// string comparison is case-sensitive.
        /// </summary>
        private void UpdateStaticFolder(List<string> bFilelist)
        {
            IDxFolder[] FoldersData = _sourceData.QueryDrawingList.Folders;
            if (FoldersData == null || FoldersData.Length == 0 || bFilelist == null) return;


            // Add the drawing to the folder.
            foreach (IDxFolder folder in FoldersData)
            {
                DxFolder dxFolder = folder as DxFolder;
                if (dxFolder != null && dxFolder.LiveFolder == false)
                {
                    foreach (string filestr in bFilelist)
                    {
                        FileInfo file = new FileInfo(filestr);
                        string filepath = (dxFolder.Folder as DxFileReference).Resolve(RootDir);
                        if (file.DirectoryName == filepath)
                        {
                            IDxFileReference fileRef = new DxFileReference(file.DirectoryName, file.FullName);
                            dxFolder.SelectedFiles.Add(fileRef);

                        }

                    }
                }
            }
        }
        #endregion
        #region Automatic generated method for data exchange
        /// <summary>
        /// false: fills the controls and tree from SourcePanelData. true: rebuilds SourcePanelData
        /// from the tree and returns false when drawings mode has no folders and no loose drawings.
        /// Setting the radio buttons while loading triggers the mode handler, which swaps the tree
        /// roots to match.
        /// </summary>
        private bool DoDataExchange(bool bSave)
        {
            if (bSave == false)
            {
                drawingsRadioButton.Checked = (_sourceData.DataSource == SourcePanelData.DataSourceEnum.Drawings);
                // We don't have the "objectsRadioButton" checked here, so let's 
                // assume the the opposite radio button is checked.
                SelectObjectsRadioButton.Checked = !(drawingsRadioButton.Checked);
                // Setting the checkbox can add or remove the current drawing node, but the
                // Drawings root is cleared and refilled below, so the saved file list decides what
                // is shown.
                includeCurrentDrawingCheckBox.Checked = _sourceData.IncludingCurrentDrawing;

                // before update files from the list check the static folders for new files
                CheckStaticFolder();

                folderTreeNode.Nodes.Clear();
                foreach (IDxFolder folder in _sourceData.QueryDrawingList.Folders)
                {
                    AddFolderNode(folder);
                }
                if (!folderTreeNode.IsExpanded)
                    folderTreeNode.Expand();

                dwgTreeNode.Nodes.Clear();
                foreach (IDxFileReference file in _sourceData.QueryDrawingList.Files)
                {
                    AddDwgNode(dwgTreeNode, file, false, true);

                }
                if (!dwgTreeNode.IsExpanded)
                    dwgTreeNode.Expand();
            }
            else
            {
                // Save the attributes
                foreach (IDxFileReference file in _sourceData.QueryDrawingList.Files)
                {
                    // Empties the existing lists before they are refilled from the tree.
                    _sourceData.QueryDrawingList.RemoveFile(file);
                }

                foreach (IDxFolder folder in _sourceData.QueryDrawingList.Folders)
                {
                    _sourceData.QueryDrawingList.RemoveFolder(folder);
                }
                _sourceData.DataSource = (drawingsRadioButton.Checked ?
                    SourcePanelData.DataSourceEnum.Drawings : SourcePanelData.DataSourceEnum.Objects);
                if (_sourceData.DataSource == SourcePanelData.DataSourceEnum.Objects)
                {
                    // Object mode stores just the current drawing, the only child Initialize put
                    // in this root.
                    IDxFileReference file = (dwgTreeNodeCurrentDwgOnly.Nodes[0].Tag as IDxFileReference);
                    _sourceData.QueryDrawingList.AddFile(file);
                }
                else
                {
                    // Drawings mode discards any stored object handles, since they belong only to
                    // object mode.
                    _sourceData.SelectedObjects.Clear();
                    _sourceData.IncludingCurrentDrawing = includeCurrentDrawingCheckBox.Checked;
                    if (folderTreeNode.Nodes.Count < 1 && dwgTreeNode.Nodes.Count < 1)
                        return false;

                    // A new list replaces the old one; each folder's SelectedFiles and
                    // UnSelectedFiles are rewritten from the checkboxes so CheckStaticFolder can
                    // later tell new files from known ones.
                    _sourceData.QueryDrawingList = new DxFileList();
                    foreach (TreeNode folderNode in folderTreeNode.Nodes)
                    {
                        IDxFolder dxfolder = (folderNode.Tag as IDxFolder);
                        _sourceData.QueryDrawingList.AddFolder(dxfolder);

                        DxFolder folder = (dxfolder as DxFolder);
                        // update dxfolder selectedfile and unselectedfile list
                        folder.SelectedFiles.Clear();
                        folder.UnSelectedFiles.Clear();
                        foreach (TreeNode fileNode in folderNode.Nodes)
                        {
                            if (fileNode.Checked)
                            {
                                IDxFileReference file = (fileNode.Tag as IDxFileReference);
                                folder.SelectedFiles.Add(file);
                            }
                            else
                            {
                                IDxFileReference file = (fileNode.Tag as IDxFileReference);
                                folder.UnSelectedFiles.Add(file);
                            }
                        }
                    }

                    // Loose drawings have no checkbox, so every one of them is saved.
                    foreach (TreeNode node in dwgTreeNode.Nodes)
                    {
                        IDxFileReference file = (node.Tag as IDxFileReference);
                        _sourceData.QueryDrawingList.AddFile(file);
                    }

                }
            }

            return true;
        }
        private bool IsDirty()
        {
            return true;
        }
        #endregion

        #region Auto-generated code
        /// <summary>
        /// Disposes the designer-owned components (image list, context menus, tooltip) before the
        /// base class releases the control.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Designer-generated layout; it wires removeButton and the loose-drawing menu to the same
        /// remove handler, and the folder-drawing menu items to the same check, uncheck and invert
        /// handlers as the folder menu.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(DefineSourcePanel));
            this.settingsButton = new System.Windows.Forms.Button();
            this.DataSourceGroupBox = new System.Windows.Forms.GroupBox();
            this.selectObjectButton = new System.Windows.Forms.Button();
            this.Panel2imageList = new System.Windows.Forms.ImageList(this.components);
            this.dataSourcePanel = new System.Windows.Forms.Panel();
            this.includeCurrentDrawingCheckBox = new System.Windows.Forms.CheckBox();
            this.SelectObjectsRadioButton = new System.Windows.Forms.RadioButton();
            this.drawingsRadioButton = new System.Windows.Forms.RadioButton();
            this.SourceViewLabel = new System.Windows.Forms.Label();
            this.addDrawingsButton = new System.Windows.Forms.Button();
            this.addFolderButton = new System.Windows.Forms.Button();
            this.drawingFilesTreeView = new Autodesk.AutoCAD.DataExtractionWizard.CheckBoxTreeView();
            this.foldercontextMenuStrip = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.editFolderSettingToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.removeToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.checkAllToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.uncheckAllToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.invertSelectionToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolTip = new System.Windows.Forms.ToolTip(this.components);
            this.removeButton = new System.Windows.Forms.Button();
            this.folderdwgcontextMenuStrip = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.folderdwgCheckAlltoolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.folderdwgUncheckAlltoolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator2 = new System.Windows.Forms.ToolStripSeparator();
            this.folderdwgInvertSelectiontoolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.dwgcontextMenuStrip = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.dwgremoveToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.DataSourceGroupBox.SuspendLayout();
            this.dataSourcePanel.SuspendLayout();
            this.foldercontextMenuStrip.SuspendLayout();
            this.folderdwgcontextMenuStrip.SuspendLayout();
            this.dwgcontextMenuStrip.SuspendLayout();
            this.SuspendLayout();
            // 
            // settingsButton
            // 
            resources.ApplyResources(this.settingsButton, "settingsButton");
            this.settingsButton.Name = "settingsButton";
            this.settingsButton.Click += new System.EventHandler(this.settingsButton_Click);
            // 
            // DataSourceGroupBox
            // 
            resources.ApplyResources(this.DataSourceGroupBox, "DataSourceGroupBox");
            this.DataSourceGroupBox.Controls.Add(this.selectObjectButton);
            this.DataSourceGroupBox.Controls.Add(this.dataSourcePanel);
            this.DataSourceGroupBox.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.DataSourceGroupBox.Name = "DataSourceGroupBox";
            this.DataSourceGroupBox.TabStop = false;
            // 
            // selectObjectButton
            // 
            resources.ApplyResources(this.selectObjectButton, "selectObjectButton");
            this.selectObjectButton.Image = Autodesk.Windows.Forms.AdaptiveImage.Bitmap(new System.Uri("pack://application:,,,/AcDxWizard;component/Resources/Images/mr_treeselresult.tif"));
            this.selectObjectButton.Name = "selectObjectButton";
            this.toolTip.SetToolTip(this.selectObjectButton, resources.GetString("selectObjectButton.ToolTip"));
            this.selectObjectButton.UseVisualStyleBackColor = true;
            this.selectObjectButton.Click += new System.EventHandler(this.selectObjectsButton_Click);
            // 
            // dataSourcePanel
            // 
            this.dataSourcePanel.Controls.Add(this.includeCurrentDrawingCheckBox);
            this.dataSourcePanel.Controls.Add(this.SelectObjectsRadioButton);
            this.dataSourcePanel.Controls.Add(this.drawingsRadioButton);
            resources.ApplyResources(this.dataSourcePanel, "dataSourcePanel");
            this.dataSourcePanel.Name = "dataSourcePanel";
            // 
            // includeCurrentDrawingCheckBox
            // 
            resources.ApplyResources(this.includeCurrentDrawingCheckBox, "includeCurrentDrawingCheckBox");
            this.includeCurrentDrawingCheckBox.Checked = true;
            this.includeCurrentDrawingCheckBox.CheckState = System.Windows.Forms.CheckState.Checked;
            this.includeCurrentDrawingCheckBox.Name = "includeCurrentDrawingCheckBox";
            this.includeCurrentDrawingCheckBox.UseVisualStyleBackColor = true;
            this.includeCurrentDrawingCheckBox.CheckedChanged += new System.EventHandler(this.includeCurrentDrawingCheckBox_CheckedChanged);
            // 
            // SelectObjectsRadioButton
            // 
            resources.ApplyResources(this.SelectObjectsRadioButton, "SelectObjectsRadioButton");
            this.SelectObjectsRadioButton.Name = "SelectObjectsRadioButton";
            this.SelectObjectsRadioButton.CheckedChanged += new System.EventHandler(this.SelectRadioButton_CheckedChanged);
            // 
            // drawingsRadioButton
            // 
            resources.ApplyResources(this.drawingsRadioButton, "drawingsRadioButton");
            this.drawingsRadioButton.Checked = true;
            this.drawingsRadioButton.Name = "drawingsRadioButton";
            this.drawingsRadioButton.TabStop = true;
            // 
            // SourceViewLabel
            // 
            resources.ApplyResources(this.SourceViewLabel, "SourceViewLabel");
            this.SourceViewLabel.Name = "SourceViewLabel";
            // 
            // addDrawingsButton
            // 
            resources.ApplyResources(this.addDrawingsButton, "addDrawingsButton");
            this.addDrawingsButton.Name = "addDrawingsButton";
            this.addDrawingsButton.UseVisualStyleBackColor = true;
            this.addDrawingsButton.Click += new System.EventHandler(this.addDrawingsButton_Click);
            // 
            // addFolderButton
            // 
            resources.ApplyResources(this.addFolderButton, "addFolderButton");
            this.addFolderButton.Name = "addFolderButton";
            this.addFolderButton.UseVisualStyleBackColor = true;
            this.addFolderButton.Click += new System.EventHandler(this.addFolderButton_Click);
            // 
            // drawingFilesTreeView
            // 
            resources.ApplyResources(this.drawingFilesTreeView, "drawingFilesTreeView");
            this.drawingFilesTreeView.CheckBoxes = true;
            this.drawingFilesTreeView.DrawMode = System.Windows.Forms.TreeViewDrawMode.OwnerDrawAll;
            this.drawingFilesTreeView.ImageList = this.Panel2imageList;
            Autodesk.Windows.Forms.ImageListExtensions.EnableAutoScale(drawingFilesTreeView.ImageList, this);
            this.drawingFilesTreeView.ImageList.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit;
            this.drawingFilesTreeView.Name = "drawingFilesTreeView";
            this.drawingFilesTreeView.SelectedNodes = ((System.Collections.Generic.List<System.Windows.Forms.TreeNode>)(resources.GetObject("drawingFilesTreeView.SelectedNodes")));
            this.drawingFilesTreeView.AfterCheck += new System.Windows.Forms.TreeViewEventHandler(this.drawingFilesTreeView_AfterCheck);
            this.drawingFilesTreeView.DrawNode += new System.Windows.Forms.DrawTreeNodeEventHandler(this.drawingFilesTreeView_DrawNode);
            this.drawingFilesTreeView.NodeMouseClick += new System.Windows.Forms.TreeNodeMouseClickEventHandler(this.drawingFilesTreeView_NodeMouseClick);
            this.drawingFilesTreeView.KeyDown += new System.Windows.Forms.KeyEventHandler(this.drawingFilesTreeView_KeyDown);
            this.drawingFilesTreeView.MouseDown += new System.Windows.Forms.MouseEventHandler(this.drawingFilesTreeView_MouseDown);
            // 
            // foldercontextMenuStrip
            // 
            this.foldercontextMenuStrip.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.editFolderSettingToolStripMenuItem,
            this.removeToolStripMenuItem,
            this.toolStripSeparator1,
            this.checkAllToolStripMenuItem,
            this.uncheckAllToolStripMenuItem,
            this.invertSelectionToolStripMenuItem});
            this.foldercontextMenuStrip.Name = "contextMenuStrip";
            resources.ApplyResources(this.foldercontextMenuStrip, "foldercontextMenuStrip");
            this.foldercontextMenuStrip.Opening += new System.ComponentModel.CancelEventHandler(this.contextMenuStrip_Opening);
            // 
            // editFolderSettingToolStripMenuItem
            // 
            this.editFolderSettingToolStripMenuItem.Name = "editFolderSettingToolStripMenuItem";
            resources.ApplyResources(this.editFolderSettingToolStripMenuItem, "editFolderSettingToolStripMenuItem");
            this.editFolderSettingToolStripMenuItem.Click += new System.EventHandler(this.editFolderSettingToolStripMenuItem_Click);
            // 
            // removeToolStripMenuItem
            // 
            this.removeToolStripMenuItem.Name = "removeToolStripMenuItem";
            resources.ApplyResources(this.removeToolStripMenuItem, "removeToolStripMenuItem");
            this.removeToolStripMenuItem.Click += new System.EventHandler(this.removeToolStripMenuItem_Click);
            // 
            // toolStripSeparator1
            // 
            this.toolStripSeparator1.Name = "toolStripSeparator1";
            resources.ApplyResources(this.toolStripSeparator1, "toolStripSeparator1");
            // 
            // checkAllToolStripMenuItem
            // 
            this.checkAllToolStripMenuItem.Name = "checkAllToolStripMenuItem";
            resources.ApplyResources(this.checkAllToolStripMenuItem, "checkAllToolStripMenuItem");
            this.checkAllToolStripMenuItem.Click += new System.EventHandler(this.checkAllToolStripMenuItem_Click);
            // 
            // uncheckAllToolStripMenuItem
            // 
            this.uncheckAllToolStripMenuItem.Name = "uncheckAllToolStripMenuItem";
            resources.ApplyResources(this.uncheckAllToolStripMenuItem, "uncheckAllToolStripMenuItem");
            this.uncheckAllToolStripMenuItem.Click += new System.EventHandler(this.uncheckAllToolStripMenuItem_Click);
            // 
            // invertSelectionToolStripMenuItem
            // 
            this.invertSelectionToolStripMenuItem.Name = "invertSelectionToolStripMenuItem";
            resources.ApplyResources(this.invertSelectionToolStripMenuItem, "invertSelectionToolStripMenuItem");
            this.invertSelectionToolStripMenuItem.Click += new System.EventHandler(this.invertSelectionToolStripMenuItem_Click);
            // 
            // removeButton
            // 
            resources.ApplyResources(this.removeButton, "removeButton");
            this.removeButton.Name = "removeButton";
            this.removeButton.UseVisualStyleBackColor = true;
            this.removeButton.Click += new System.EventHandler(this.removeToolStripMenuItem_Click);
            // 
            // folderdwgcontextMenuStrip
            // 
            this.folderdwgcontextMenuStrip.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.folderdwgCheckAlltoolStripMenuItem,
            this.folderdwgUncheckAlltoolStripMenuItem,
            this.toolStripSeparator2,
            this.folderdwgInvertSelectiontoolStripMenuItem});
            this.folderdwgcontextMenuStrip.Name = "contextMenuStrip";
            resources.ApplyResources(this.folderdwgcontextMenuStrip, "folderdwgcontextMenuStrip");
            // 
            // folderdwgCheckAlltoolStripMenuItem
            // 
            this.folderdwgCheckAlltoolStripMenuItem.Name = "folderdwgCheckAlltoolStripMenuItem";
            resources.ApplyResources(this.folderdwgCheckAlltoolStripMenuItem, "folderdwgCheckAlltoolStripMenuItem");
            this.folderdwgCheckAlltoolStripMenuItem.Click += new System.EventHandler(this.checkAllToolStripMenuItem_Click);
            // 
            // folderdwgUncheckAlltoolStripMenuItem
            // 
            this.folderdwgUncheckAlltoolStripMenuItem.Name = "folderdwgUncheckAlltoolStripMenuItem";
            resources.ApplyResources(this.folderdwgUncheckAlltoolStripMenuItem, "folderdwgUncheckAlltoolStripMenuItem");
            this.folderdwgUncheckAlltoolStripMenuItem.Click += new System.EventHandler(this.uncheckAllToolStripMenuItem_Click);
            // 
            // toolStripSeparator2
            // 
            this.toolStripSeparator2.Name = "toolStripSeparator2";
            resources.ApplyResources(this.toolStripSeparator2, "toolStripSeparator2");
            // 
            // folderdwgInvertSelectiontoolStripMenuItem
            // 
            this.folderdwgInvertSelectiontoolStripMenuItem.Name = "folderdwgInvertSelectiontoolStripMenuItem";
            resources.ApplyResources(this.folderdwgInvertSelectiontoolStripMenuItem, "folderdwgInvertSelectiontoolStripMenuItem");
            this.folderdwgInvertSelectiontoolStripMenuItem.Click += new System.EventHandler(this.invertSelectionToolStripMenuItem_Click);
            // 
            // dwgcontextMenuStrip
            // 
            this.dwgcontextMenuStrip.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.dwgremoveToolStripMenuItem});
            this.dwgcontextMenuStrip.Name = "dwgcontextMenuStrip";
            resources.ApplyResources(this.dwgcontextMenuStrip, "dwgcontextMenuStrip");
            // 
            // dwgremoveToolStripMenuItem
            // 
            this.dwgremoveToolStripMenuItem.Name = "dwgremoveToolStripMenuItem";
            resources.ApplyResources(this.dwgremoveToolStripMenuItem, "dwgremoveToolStripMenuItem");
            this.dwgremoveToolStripMenuItem.Click += new System.EventHandler(this.removeToolStripMenuItem_Click);
            // 
            // DefineSourcePanel
            // 
            this.Controls.Add(this.removeButton);
            this.Controls.Add(this.drawingFilesTreeView);
            this.Controls.Add(this.settingsButton);
            this.Controls.Add(this.DataSourceGroupBox);
            this.Controls.Add(this.addFolderButton);
            this.Controls.Add(this.SourceViewLabel);
            this.Controls.Add(this.addDrawingsButton);
            this.Name = "DefineSourcePanel";
            resources.ApplyResources(this, "$this");
            Autodesk.Windows.Forms.ContainerExtensions.EnableDefaultAutoScale(this, System.Windows.Forms.AutoScaleMode.Dpi);
            this.DataSourceGroupBox.ResumeLayout(false);
            this.dataSourcePanel.ResumeLayout(false);
            this.foldercontextMenuStrip.ResumeLayout(false);
            this.folderdwgcontextMenuStrip.ResumeLayout(false);
            this.dwgcontextMenuStrip.ResumeLayout(false);
            this.ResumeLayout(false);

        }
        #endregion
    }
}
