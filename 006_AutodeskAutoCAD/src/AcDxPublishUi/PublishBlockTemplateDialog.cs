/*
 * A modal form lets the user list source drawings, scan them for block references, tick which
 * blocks and which of their properties to extract, and save those choices into the supplied
 * extraction settings and a template file. The constructor fills the drawing list and reads the
 * exclude-blocks flag from the settings. A scan rebuilds the extractor's drawing list and runs
 * discovery; then RefreshObjectList fills the block list, and RefreshPropertyList fills the
 * property list from the checked blocks. The m_InListRefresh flag is held while either list is
 * rebuilt or bulk-checked, so the ItemChecked handlers ignore those events. UpdateControlsState
 * and UpdateBlkListViewCtrls recompute buttons and placeholder messages after each change, and
 * Save copies the checked names into the settings, writes the file and closes with OK.
 */
using System;
using System.Collections.Specialized;
using System.Drawing;
using System.Collections.Generic;
using System.Globalization;
using System.Windows.Forms;
using System.IO;
using Autodesk.AutoCAD.Windows;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.Internal.Forms;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.DataExtraction;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.Windows.Forms;
using AcAp = Autodesk.AutoCAD.ApplicationServices.Application;

namespace Autodesk.AutoCAD.AcDxPublishUi
{
    public class PublishBlockTemplateDialog : System.Windows.Forms.Form
    {
        private System.ComponentModel.IContainer components;
        private Panel topPanel;
        private GroupBox BlkSrcGroup;
        private Label NoDwgsMsg;
        private Button ScanBlksButton;
        private Button RemoveButton;
        private Button AddButton;
        private ListView BlkSrcDwgsListView;
        private Panel bottomPanel;
        private GroupBox BlkDataGroup;
        private GroupBox BlksGroup;
        private Label NoBlksMsg;
        private CheckBox ExcludeBlksCheckBox;
        private ExListView BlksListView;
        private Label BlksListViewLabel;
        private GroupBox BlkPropsGroup;
        private Label NoBlkPropsMsg;
        private CheckBox ExcludeGeneralBlkPropsCheckBox;
        private ExListView BlkPropsListView;
        private Label BlkPropsListViewLabel;
        private Label CurrentTmplLabel;
        private Button BlkTmplHelpButton;
        private Button BlkTmplCancelButton;
        private Button BlkTmplSaveButton;
        private Button BlkTmplOptsButton;
        private ContextMenuStrip ContextMenu1;
        private ToolStripMenuItem menuAdd;
        private ToolStripMenuItem menuRemove;
        private ToolTip ToolTip1;
        private ImageList ImageList1;
        private ContextMenuStrip ContextMenu2;
        private ToolStripMenuItem menuCheckAll;
        private ToolStripMenuItem menuUncheckAll;
        private TableLayoutPanel tableLayoutPanel2;
        private TableLayoutPanel tableLayoutPanel1;

#region region help id variables

        const string HIDC_CURRENT_TMPL_LABEL            = "HIDC_CURRENT_TMPL_LABEL";
        const string HIDC_BLK_SRC_GROUP                 = "HIDC_BLK_SRC_GROUP";
        const string HIDC_BLK_SRC_DWGLISTVIEW           = "HIDC_BLK_SRC_DWGLISTVIEW";
        const string HIDC_ADD_SRC_DWG_BTN               = "HIDC_ADD_SRC_DWG_BTN";
        const string HIDC_REMOVE_SRC_DWG_BTN            = "HIDC_REMOVE_SRC_DWG_BTN";
        const string HIDC_SCAN_FOR_BLKS_BTN             = "HIDC_SCAN_FOR_BLKS_BTN";
        const string HIDC_BLK_DATA_GROUP                = "HIDC_BLK_DATA_GROUP";
        const string HIDC_BLKS_GROUP                    = "HIDC_BLKS_GROUP";
        const string HIDC_BLKS_LV_LABEL                 = "HIDC_BLKS_LV_LABEL";
        const string HIDC_BLKS_LV                       = "HIDC_BLKS_LV";
        const string HIDC_HIDE_BLKS_CHK_BOX             = "HIDC_HIDE_BLKS_CHK_BOX";
        const string HIDC_BLKS_PROPS_GROUP              = "HIDC_BLKS_PROPS_GROUP";
        const string HIDC_BLKS_PROPS_LV_LABEL           = "HIDC_BLKS_PROPS_LV_LABEL";
        const string HIDC_BLKS_PROPS_LV                 = "HIDC_BLKS_PROPS_LV";
        const string HIDC_HIDE_BLK_PROPS_CHK_BOX        = "HIDC_HIDE_BLK_PROPS_CHK_BOX";
        const string HIDC_BLK_TMPL_OPTS_BTN             = "HIDC_BLK_TMPL_OPTS_BTN";
        const string HIDC_BLK_TMPL_SAVE_BTN             = "HIDC_BLK_TMPL_SAVE_BTN";
        const string HIDC_BLK_TMPL_CANCEL_BTN           = "HIDC_BLK_TMPL_CANCEL_BTN";
        const string HIDC_BLK_TMPL_HELP_BTN             = "HIDC_BLK_TMPL_HELP_BTN";

        #endregion

        private System.Windows.Forms.OpenFileDialog sdlgOpenFile;
        /// <summary>
        /// Settings object handed in by the caller and changed in place. Scans already write
        /// display option bits, extract flags and the drawing list into it before Save is pressed.
        /// </summary>
        private DxExtractionSettings DxSettings;
        /// <summary>
        /// Set near the end of the constructor; ScanBlksButton_Click skips discovery and list
        /// filling until it is true.
        /// </summary>
        private bool bIsInitialized = false;
        /// <summary>
        /// Edit mode for an existing template; IsAnyBlockSelected uses it to allow saving even when
        /// no blocks are listed.
        /// </summary>
        private bool bEditBlkFile;
        /// <summary>
        /// While true, RefreshPropertyList returns at once without touching the property list.
        /// </summary>
        private bool bDisablePropUpdate;
        /// <summary>
        /// True when editing an existing template or after a successful save. Scans then restore
        /// checks from the saved names instead of checking everything, and Save keeps the current
        /// extract flags.
        /// </summary>
        private bool bDxSettingsSaved;
        /// <summary>
        /// Set once the options dialog returns OK; like bDxSettingsSaved, it stops Save from
        /// resetting the extract flags and is passed to later option dialogs.
        /// </summary>
        private bool bInitOption;
        /// <summary>
        /// True only between the discovery step of a scan and the end of that scan; both refresh
        /// methods read it to choose the initial check state of new rows.
        /// </summary>
        private bool bScanning;
        private const string msRegistryKeyName = "PubBlkTmplDlg";
        /// <summary>
        /// Template path; an empty string means the template has no file yet, so Save asks for one.
        /// </summary>
        private string sBlkFile = "";
        private Autodesk.AutoCAD.Internal.Forms.HelpProvider mHelpProvider;
        /// <summary>
        /// Names of the non-attribute, non-dynamic block properties that IsValidProperty lets into
        /// the property list.
        /// </summary>
        private List<string> validGeneralProp = new List<string>();

        /// <summary>
        /// The drawing paths may be any files; only those with a .dwg extension are listed. blkFile
        /// may be empty for a new template, and bEdit marks the settings as already saved.
        /// </summary>
        public PublishBlockTemplateDialog(DxExtractionSettings settings, StringCollection dwgList, string blkFile, bool bEdit)
        {
            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();

            validGeneralProp.Add("Color");
            validGeneralProp.Add("Layer");
            validGeneralProp.Add("Linetype");
            validGeneralProp.Add("LineWeight");
            validGeneralProp.Add("PlotStyleName");
            validGeneralProp.Add("Position.X");
            validGeneralProp.Add("Position.Y");
            validGeneralProp.Add("Position.Z");
            validGeneralProp.Add("Rotation");
            validGeneralProp.Add("ScaleFactors.X");
            validGeneralProp.Add("ScaleFactors.Y");
            validGeneralProp.Add("ScaleFactors.Z");

            this.sdlgOpenFile = new System.Windows.Forms.OpenFileDialog();
            //
            // DxSettings
            //
            this.DxSettings = settings;
            this.bDxSettingsSaved = bEdit;
            this.sBlkFile = blkFile;
            this.bEditBlkFile = bEdit;

            // The label's resource text is a format string whose placeholder receives the
            // template's file name, or the unnamed text when blkFile is empty.
            this.CurrentTmplLabel.Text = string.Format( this.CurrentTmplLabel.Text, this.GetBlkFileName(blkFile));

            //
            // BlkSrcDwgsListView
            //
            this.BlkSrcDwgsListView.Columns.Add(string.Empty);
            // Each list gets one unnamed column, which OnLayout widens to the list's client width.
            this.BlksListView.Columns.Add(string.Empty);
            this.BlkPropsListView.Columns.Add(string.Empty);
            ImageList1.EnableAutoScale(this);
            if (dwgList.Count > 0)
            {
                Document doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
                foreach (string strDwg in dwgList)
                {
                    // Icon 1 marks a drawing that is neither on disk nor the active document's
                    // name, compared case-insensitively; scans read only icon-0 rows, so such
                    // entries are shown but never scanned.
                    int imageIndex = 1;
                    if (File.Exists(strDwg))
                        imageIndex = 0;
                    else if (doc.Name.ToLower() == strDwg.ToLower())
                        imageIndex = 0;
                    // The extension test runs after the icon choice and ignores case, so
                    // "Plan.DWG" is listed while "notes.txt" is dropped without a message.
                    FileInfo info = new FileInfo(strDwg);
                    if (info.Extension.ToLower() == ".dwg")
                        this.BlkSrcDwgsListView.Items.Add(strDwg, imageIndex);
                }
            }

            // Each control is mapped to a context-help id; the grey placeholder labels share the
            // id of the list they cover.
            mHelpProvider = new Autodesk.AutoCAD.Internal.Forms.HelpProvider();
            mHelpProvider.HelpTopic = "PUBLISHBLOCKTEMPLATEdialog";
            mHelpProvider.Add(CurrentTmplLabel, HIDC_CURRENT_TMPL_LABEL);
            mHelpProvider.Add(BlkSrcGroup, HIDC_BLK_SRC_GROUP);
            mHelpProvider.Add(BlkSrcDwgsListView, HIDC_BLK_SRC_DWGLISTVIEW);
            mHelpProvider.Add(NoDwgsMsg, HIDC_BLK_SRC_DWGLISTVIEW);
            mHelpProvider.Add(AddButton, HIDC_ADD_SRC_DWG_BTN);
            mHelpProvider.Add(RemoveButton, HIDC_REMOVE_SRC_DWG_BTN);
            mHelpProvider.Add(ScanBlksButton, HIDC_SCAN_FOR_BLKS_BTN);
            mHelpProvider.Add(BlkDataGroup, HIDC_BLK_DATA_GROUP);
            mHelpProvider.Add(BlksGroup, HIDC_BLKS_GROUP);
            mHelpProvider.Add(BlksListViewLabel, HIDC_BLKS_LV_LABEL);
            mHelpProvider.Add(BlksListView, HIDC_BLKS_LV);
            mHelpProvider.Add(NoBlksMsg, HIDC_BLKS_LV);
            mHelpProvider.Add(ExcludeBlksCheckBox, HIDC_HIDE_BLKS_CHK_BOX);
            mHelpProvider.Add(BlkPropsGroup, HIDC_BLKS_PROPS_GROUP);
            mHelpProvider.Add(BlkPropsListViewLabel, HIDC_BLKS_PROPS_LV_LABEL);
            mHelpProvider.Add(BlkPropsListView, HIDC_BLKS_PROPS_LV);
            mHelpProvider.Add(NoBlkPropsMsg, HIDC_BLKS_PROPS_LV);
            mHelpProvider.Add(ExcludeGeneralBlkPropsCheckBox, HIDC_HIDE_BLK_PROPS_CHK_BOX);
            mHelpProvider.Add(BlkTmplOptsButton, HIDC_BLK_TMPL_OPTS_BTN);
            mHelpProvider.Add(BlkTmplSaveButton, HIDC_BLK_TMPL_SAVE_BTN);
            mHelpProvider.Add(BlkTmplCancelButton, HIDC_BLK_TMPL_CANCEL_BTN);
            mHelpProvider.Add(BlkTmplHelpButton, HIDC_BLK_TMPL_HELP_BTN);
            
            this.bIsInitialized = true;

            // The SubEntityHierarchy display bit holds the exclude-blocks choice; CheckBoxChanged
            // writes it back from the checkbox.
            bool bExcludeBlks = (DxSettings.WizardSettings.DisplayOptions & DisplayOptions.SubEntityHierarchy) == DisplayOptions.SubEntityHierarchy;
            // Setting Checked in code does not raise Click, so neither refresh runs here, and the
            // block lists stay empty until a scan.
            this.ExcludeBlksCheckBox.Checked = bExcludeBlks;
            this.ExcludeGeneralBlkPropsCheckBox.Checked = false;

            // Sets Remove, Scan and Save enablement and the placeholder messages for the initial,
            // unscanned state.
            UpdateControlsState();
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose( bool disposing )
        {
            if( disposing )
            {
                if ( components != null )
                    components.Dispose();
            }
            base.Dispose( disposing );
        }

        /// <summary>
        /// This is called when the dialog size changes.
        /// </summary>
        protected override void OnLayout(System.Windows.Forms.LayoutEventArgs levent)
        {
            base.OnLayout(levent);

            // Only layouts of the form itself resize columns; layouts of child controls are
            // ignored.
            if (levent.AffectedComponent == this)
            {
                // Once the dialog is shown/sized, we can adjust the column
                // widths of the ListView controls.
                foreach (ListView lv in new ListView[] { BlkPropsListView, BlksListView, BlkSrcDwgsListView })
                {
                    if (lv != null && lv.Columns.Count > 0)
                    {
                        // The scrollbar width is reserved so that a vertical scrollbar does not
                        // force a horizontal one; a 300-pixel client area with a 17-pixel
                        // scrollbar gives a 283-pixel column.
                        lv.Columns[0].Width = lv.ClientSize.Width - SystemInformation.VerticalScrollBarWidth;
                    }
                }
            }
        }

        protected override void ScaleControl(System.Drawing.SizeF factor, BoundsSpecified specified)
        {
            base.ScaleControl(factor, specified);

            this.OnScaleControl(factor);
        }

        /// <summary>
        /// After Save, this returns the path chosen in the save dialog if the template had no path
        /// when the dialog opened.
        /// </summary>
        public string GetBlkFilePath()
        {
            return sBlkFile;
        }

        #region Windows Form Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(PublishBlockTemplateDialog));
            this.ContextMenu1 = new System.Windows.Forms.ContextMenuStrip();
            this.menuAdd = new System.Windows.Forms.ToolStripMenuItem();
            this.menuRemove = new System.Windows.Forms.ToolStripMenuItem();
            this.ImageList1 = new System.Windows.Forms.ImageList(this.components);
            this.ContextMenu2 = new System.Windows.Forms.ContextMenuStrip();
            this.menuCheckAll = new System.Windows.Forms.ToolStripMenuItem();
            this.menuUncheckAll = new System.Windows.Forms.ToolStripMenuItem();
            this.ToolTip1 = new System.Windows.Forms.ToolTip(this.components);
            this.topPanel = new System.Windows.Forms.Panel();
            this.BlkSrcGroup = new System.Windows.Forms.GroupBox();
            this.NoDwgsMsg = new System.Windows.Forms.Label();
            this.ScanBlksButton = new System.Windows.Forms.Button();
            this.RemoveButton = new System.Windows.Forms.Button();
            this.AddButton = new System.Windows.Forms.Button();
            this.BlkSrcDwgsListView = new System.Windows.Forms.ListView();
            this.CurrentTmplLabel = new System.Windows.Forms.Label();
            this.bottomPanel = new System.Windows.Forms.Panel();
            this.BlkTmplHelpButton = new System.Windows.Forms.Button();
            this.BlkTmplCancelButton = new System.Windows.Forms.Button();
            this.BlkTmplSaveButton = new System.Windows.Forms.Button();
            this.BlkTmplOptsButton = new System.Windows.Forms.Button();
            this.BlkDataGroup = new System.Windows.Forms.GroupBox();
            this.tableLayoutPanel2 = new System.Windows.Forms.TableLayoutPanel();
            this.BlkPropsGroup = new System.Windows.Forms.GroupBox();
            this.NoBlkPropsMsg = new System.Windows.Forms.Label();
            this.ExcludeGeneralBlkPropsCheckBox = new System.Windows.Forms.CheckBox();
            this.BlkPropsListView = new Autodesk.AutoCAD.AcDxPublishUi.ExListView();
            this.BlkPropsListViewLabel = new System.Windows.Forms.Label();
            this.BlksGroup = new System.Windows.Forms.GroupBox();
            this.NoBlksMsg = new System.Windows.Forms.Label();
            this.ExcludeBlksCheckBox = new System.Windows.Forms.CheckBox();
            this.BlksListView = new Autodesk.AutoCAD.AcDxPublishUi.ExListView();
            this.BlksListViewLabel = new System.Windows.Forms.Label();
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.topPanel.SuspendLayout();
            this.BlkSrcGroup.SuspendLayout();
            this.bottomPanel.SuspendLayout();
            this.BlkDataGroup.SuspendLayout();
            this.tableLayoutPanel2.SuspendLayout();
            this.BlkPropsGroup.SuspendLayout();
            this.BlksGroup.SuspendLayout();
            this.tableLayoutPanel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // ContextMenu1
            // 
            this.ContextMenu1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.menuAdd,
            this.menuRemove});
            // 
            // menuAdd
            // 
            resources.ApplyResources(this.menuAdd, "menuAdd");
            this.menuAdd.Click += new System.EventHandler(this.menuAdd_Click);
            // 
            // menuRemove
            // 
            resources.ApplyResources(this.menuRemove, "menuRemove");
            this.menuRemove.Click += new System.EventHandler(this.menuRemove_Click);
            // 
            // ImageList1
            // 
            this.ImageList1.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("ImageList1.ImageStream")));
            this.ImageList1.TransparentColor = System.Drawing.Color.Transparent;
            this.ImageList1.Images.SetKeyName(0, "");
            this.ImageList1.Images.SetKeyName(1, "");
            // 
            // ContextMenu2
            // 
            this.ContextMenu2.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.menuCheckAll,
            this.menuUncheckAll});
            // 
            // menuCheckAll
            // 
            resources.ApplyResources(this.menuCheckAll, "menuCheckAll");
            this.menuCheckAll.Click += new System.EventHandler(this.menuCheckAll_Click);
            // 
            // menuUncheckAll
            // 
            resources.ApplyResources(this.menuUncheckAll, "menuUncheckAll");
            this.menuUncheckAll.Click += new System.EventHandler(this.menuUncheckAll_Click);
            // 
            // topPanel
            // 
            resources.ApplyResources(this.topPanel, "topPanel");
            this.topPanel.BackColor = System.Drawing.SystemColors.Control;
            this.topPanel.Controls.Add(this.BlkSrcGroup);
            this.topPanel.Controls.Add(this.CurrentTmplLabel);
            this.topPanel.Name = "topPanel";
            // 
            // BlkSrcGroup
            // 
            resources.ApplyResources(this.BlkSrcGroup, "BlkSrcGroup");
            this.BlkSrcGroup.Controls.Add(this.NoDwgsMsg);
            this.BlkSrcGroup.Controls.Add(this.ScanBlksButton);
            this.BlkSrcGroup.Controls.Add(this.RemoveButton);
            this.BlkSrcGroup.Controls.Add(this.AddButton);
            this.BlkSrcGroup.Controls.Add(this.BlkSrcDwgsListView);
            this.BlkSrcGroup.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.BlkSrcGroup.Name = "BlkSrcGroup";
            this.BlkSrcGroup.TabStop = false;
            // 
            // NoDwgsMsg
            // 
            resources.ApplyResources(this.NoDwgsMsg, "NoDwgsMsg");
            this.NoDwgsMsg.BackColor = System.Drawing.SystemColors.Window;
            this.NoDwgsMsg.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.NoDwgsMsg.ForeColor = System.Drawing.SystemColors.GrayText;
            this.NoDwgsMsg.Name = "NoDwgsMsg";
            // 
            // ScanBlksButton
            // 
            resources.ApplyResources(this.ScanBlksButton, "ScanBlksButton");
            this.ScanBlksButton.Name = "ScanBlksButton";
            this.ScanBlksButton.Click += new System.EventHandler(this.ScanBlksButton_Click);
            // 
            // RemoveButton
            // 
            resources.ApplyResources(this.RemoveButton, "RemoveButton");
            this.RemoveButton.Name = "RemoveButton";
            this.RemoveButton.Click += new System.EventHandler(this.RemoveButton_Click);
            // 
            // AddButton
            // 
            resources.ApplyResources(this.AddButton, "AddButton");
            this.AddButton.Name = "AddButton";
            this.AddButton.Click += new System.EventHandler(this.AddButton_Click);
            // 
            // BlkSrcDwgsListView
            // 
            resources.ApplyResources(this.BlkSrcDwgsListView, "BlkSrcDwgsListView");
            this.BlkSrcDwgsListView.ContextMenuStrip = this.ContextMenu1;
            this.BlkSrcDwgsListView.FullRowSelect = true;
            this.BlkSrcDwgsListView.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None;
            this.BlkSrcDwgsListView.HideSelection = false;
            this.BlkSrcDwgsListView.Name = "BlkSrcDwgsListView";
            this.BlkSrcDwgsListView.SmallImageList = this.ImageList1;
            this.BlkSrcDwgsListView.UseCompatibleStateImageBehavior = false;
            this.BlkSrcDwgsListView.View = System.Windows.Forms.View.Details;
            this.BlkSrcDwgsListView.SelectedIndexChanged += new System.EventHandler(this.BlkSrcDwgsListView_SelectedIndexChanged);
            this.BlkSrcDwgsListView.KeyDown += new System.Windows.Forms.KeyEventHandler(this.BlkSrcDwgsListView_KeyDown);
            // 
            // CurrentTmplLabel
            // 
            resources.ApplyResources(this.CurrentTmplLabel, "CurrentTmplLabel");
            this.CurrentTmplLabel.Name = "CurrentTmplLabel";
            this.CurrentTmplLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            // 
            // bottomPanel
            // 
            resources.ApplyResources(this.bottomPanel, "bottomPanel");
            this.bottomPanel.BackColor = System.Drawing.SystemColors.Control;
            this.bottomPanel.Controls.Add(this.BlkTmplHelpButton);
            this.bottomPanel.Controls.Add(this.BlkTmplCancelButton);
            this.bottomPanel.Controls.Add(this.BlkTmplSaveButton);
            this.bottomPanel.Controls.Add(this.BlkTmplOptsButton);
            this.bottomPanel.Controls.Add(this.BlkDataGroup);
            this.bottomPanel.Name = "bottomPanel";
            // 
            // BlkTmplHelpButton
            // 
            resources.ApplyResources(this.BlkTmplHelpButton, "BlkTmplHelpButton");
            this.BlkTmplHelpButton.Name = "BlkTmplHelpButton";
            this.BlkTmplHelpButton.Click += new System.EventHandler(this.BlkTmplHelpButton_Click);
            // 
            // BlkTmplCancelButton
            // 
            resources.ApplyResources(this.BlkTmplCancelButton, "BlkTmplCancelButton");
            this.BlkTmplCancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.BlkTmplCancelButton.Name = "BlkTmplCancelButton";
            this.BlkTmplCancelButton.Click += new System.EventHandler(this.BlkTmplCancelButton_Click);
            // 
            // BlkTmplSaveButton
            // 
            resources.ApplyResources(this.BlkTmplSaveButton, "BlkTmplSaveButton");
            this.BlkTmplSaveButton.Name = "BlkTmplSaveButton";
            this.BlkTmplSaveButton.Click += new System.EventHandler(this.BlkTmplSaveButton_Click);
            // 
            // BlkTmplOptsButton
            // 
            resources.ApplyResources(this.BlkTmplOptsButton, "BlkTmplOptsButton");
            this.BlkTmplOptsButton.Name = "BlkTmplOptsButton";
            this.BlkTmplOptsButton.Click += new System.EventHandler(this.BlkTmplOptsButton_Click);
            // 
            // BlkDataGroup
            // 
            resources.ApplyResources(this.BlkDataGroup, "BlkDataGroup");
            this.BlkDataGroup.BackColor = System.Drawing.SystemColors.Control;
            this.BlkDataGroup.Controls.Add(this.tableLayoutPanel2);
            this.BlkDataGroup.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.BlkDataGroup.Name = "BlkDataGroup";
            this.BlkDataGroup.TabStop = false;
            // 
            // tableLayoutPanel2
            // 
            resources.ApplyResources(this.tableLayoutPanel2, "tableLayoutPanel2");
            this.tableLayoutPanel2.Controls.Add(this.BlkPropsGroup, 0, 0);
            this.tableLayoutPanel2.Controls.Add(this.BlksGroup, 0, 0);
            this.tableLayoutPanel2.Name = "tableLayoutPanel2";
            // 
            // BlkPropsGroup
            // 
            resources.ApplyResources(this.BlkPropsGroup, "BlkPropsGroup");
            this.BlkPropsGroup.Controls.Add(this.NoBlkPropsMsg);
            this.BlkPropsGroup.Controls.Add(this.ExcludeGeneralBlkPropsCheckBox);
            this.BlkPropsGroup.Controls.Add(this.BlkPropsListView);
            this.BlkPropsGroup.Controls.Add(this.BlkPropsListViewLabel);
            this.BlkPropsGroup.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.BlkPropsGroup.Name = "BlkPropsGroup";
            this.BlkPropsGroup.TabStop = false;
            // 
            // NoBlkPropsMsg
            // 
            resources.ApplyResources(this.NoBlkPropsMsg, "NoBlkPropsMsg");
            this.NoBlkPropsMsg.BackColor = System.Drawing.SystemColors.Window;
            this.NoBlkPropsMsg.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.NoBlkPropsMsg.ForeColor = System.Drawing.SystemColors.GrayText;
            this.NoBlkPropsMsg.Name = "NoBlkPropsMsg";
            // 
            // ExcludeGeneralBlkPropsCheckBox
            // 
            resources.ApplyResources(this.ExcludeGeneralBlkPropsCheckBox, "ExcludeGeneralBlkPropsCheckBox");
            this.ExcludeGeneralBlkPropsCheckBox.Name = "ExcludeGeneralBlkPropsCheckBox";
            this.ExcludeGeneralBlkPropsCheckBox.Click += new System.EventHandler(this.ExcludeGeneralBlkPropsCheckBox_Click);
            // 
            // BlkPropsListView
            // 
            resources.ApplyResources(this.BlkPropsListView, "BlkPropsListView");
            this.BlkPropsListView.CheckBoxes = true;
            this.BlkPropsListView.ContextMenuStrip = this.ContextMenu2;
            this.BlkPropsListView.DoubleClickActivation = false;
            this.BlkPropsListView.FullRowSelect = true;
            this.BlkPropsListView.HeaderContextMenu = null;
            this.BlkPropsListView.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None;
            this.BlkPropsListView.HideSelection = false;
            this.BlkPropsListView.LastRightClickedColumn = -1;
            this.BlkPropsListView.Name = "BlkPropsListView";
            this.BlkPropsListView.SortColumn = -1;
            this.BlkPropsListView.Sorting = System.Windows.Forms.SortOrder.Ascending;
            this.BlkPropsListView.SortOnColumnClick = true;
            this.BlkPropsListView.UseCompatibleStateImageBehavior = false;
            this.BlkPropsListView.View = System.Windows.Forms.View.Details;
            this.BlkPropsListView.ItemChecked += new System.Windows.Forms.ItemCheckedEventHandler(this.BlkPropsListView_ItemChecked);
            // 
            // BlkPropsListViewLabel
            // 
            resources.ApplyResources(this.BlkPropsListViewLabel, "BlkPropsListViewLabel");
            this.BlkPropsListViewLabel.Name = "BlkPropsListViewLabel";
            // 
            // BlksGroup
            // 
            resources.ApplyResources(this.BlksGroup, "BlksGroup");
            this.BlksGroup.Controls.Add(this.NoBlksMsg);
            this.BlksGroup.Controls.Add(this.ExcludeBlksCheckBox);
            this.BlksGroup.Controls.Add(this.BlksListView);
            this.BlksGroup.Controls.Add(this.BlksListViewLabel);
            this.BlksGroup.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.BlksGroup.Name = "BlksGroup";
            this.BlksGroup.TabStop = false;
            // 
            // NoBlksMsg
            // 
            resources.ApplyResources(this.NoBlksMsg, "NoBlksMsg");
            this.NoBlksMsg.BackColor = System.Drawing.SystemColors.Window;
            this.NoBlksMsg.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.NoBlksMsg.ForeColor = System.Drawing.SystemColors.GrayText;
            this.NoBlksMsg.Name = "NoBlksMsg";
            // 
            // ExcludeBlksCheckBox
            // 
            resources.ApplyResources(this.ExcludeBlksCheckBox, "ExcludeBlksCheckBox");
            this.ExcludeBlksCheckBox.Name = "ExcludeBlksCheckBox";
            this.ExcludeBlksCheckBox.Click += new System.EventHandler(this.ExcludeBlksCheckBox_Click);
            // 
            // BlksListView
            // 
            resources.ApplyResources(this.BlksListView, "BlksListView");
            this.BlksListView.CheckBoxes = true;
            this.BlksListView.ContextMenuStrip = this.ContextMenu2;
            this.BlksListView.DoubleClickActivation = false;
            this.BlksListView.FullRowSelect = true;
            this.BlksListView.HeaderContextMenu = null;
            this.BlksListView.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None;
            this.BlksListView.HideSelection = false;
            this.BlksListView.LastRightClickedColumn = -1;
            this.BlksListView.Name = "BlksListView";
            this.BlksListView.SortColumn = -1;
            this.BlksListView.Sorting = System.Windows.Forms.SortOrder.Ascending;
            this.BlksListView.SortOnColumnClick = true;
            this.BlksListView.UseCompatibleStateImageBehavior = false;
            this.BlksListView.View = System.Windows.Forms.View.Details;
            this.BlksListView.ItemChecked += new System.Windows.Forms.ItemCheckedEventHandler(this.BlksListView_ItemChecked);
            // 
            // BlksListViewLabel
            // 
            resources.ApplyResources(this.BlksListViewLabel, "BlksListViewLabel");
            this.BlksListViewLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.BlksListViewLabel.Name = "BlksListViewLabel";
            // 
            // tableLayoutPanel1
            // 
            resources.ApplyResources(this.tableLayoutPanel1, "tableLayoutPanel1");
            this.tableLayoutPanel1.Controls.Add(this.bottomPanel, 0, 1);
            this.tableLayoutPanel1.Controls.Add(this.topPanel, 0, 0);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            // 
            // PublishBlockTemplateDialog
            // 
            this.AcceptButton = this.BlkTmplSaveButton;
            this.CancelButton = this.BlkTmplCancelButton;
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.tableLayoutPanel1);
            this.HelpButton = true;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "PublishBlockTemplateDialog";
            this.ShowInTaskbar = false;
            this.EnableDefaultAutoScale(AutoScaleMode.Dpi, true);
            this.topPanel.ResumeLayout(false);
            this.BlkSrcGroup.ResumeLayout(false);
            this.bottomPanel.ResumeLayout(false);
            this.BlkDataGroup.ResumeLayout(false);
            this.tableLayoutPanel2.ResumeLayout(false);
            this.BlkPropsGroup.ResumeLayout(false);
            this.BlksGroup.ResumeLayout(false);
            this.tableLayoutPanel1.ResumeLayout(false);
            this.ResumeLayout(false);

        }
        #endregion

        /// <summary>
        /// The selection decides whether Remove and its menu item are enabled.
        /// </summary>
        private void BlkSrcDwgsListView_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            UpdateControlsState();
        }

        /// <summary>
        /// The Delete key acts like the Remove button, including the rescan that follows it.
        /// </summary>
        private void BlkSrcDwgsListView_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Delete)
            {
                RemoveButton_Click(sender, e);
            }
        }

        private void menuAdd_Click(object sender, System.EventArgs e)
        {
            AddButton_Click(sender, e);
        }

        private void menuRemove_Click(object sender, System.EventArgs e)
        {
            RemoveButton_Click(sender, e);
        }

        /// <summary>
        /// Both checkbox lists keep the item name in their only column.
        /// </summary>
        private const int BLOCKNAME_COLUMN_INDEX = 0;         // Column where item name is
        private const int ATTNAME_COLUMN_INDEX = 0;           // Column where item name is

        /// <summary>
        /// Paths are compared in lower case using the invariant culture, so a drawing already
        /// listed is skipped silently. Missing files get one warning each, and all non-.dwg picks
        /// share a single warning after the loop.
        /// </summary>
        private void AddButton_Click(object sender, System.EventArgs e)
        {
            sdlgOpenFile.Title = LocalResources.GetString("SelectDwgs");
            sdlgOpenFile.Multiselect = true;
            sdlgOpenFile.DefaultExt = "dwg";
            sdlgOpenFile.Filter = LocalResources.GetString("dwgFilter");
            sdlgOpenFile.FilterIndex = 1;
            if (sdlgOpenFile.ShowDialog() == DialogResult.OK)
            {
                System.Globalization.CultureInfo ci = System.Globalization.CultureInfo.InvariantCulture;
                // Newly added paths are appended to this set too, so the same file picked twice in
                // one selection with different case is listed once.
                StringCollection strDwgs = new StringCollection();
                foreach (ListViewItem item in this.BlkSrcDwgsListView.Items)
                {
                    strDwgs.Add(item.Text.ToLower(ci));
                }
                bool found = false;
                foreach (string strDwg in sdlgOpenFile.FileNames)
                {
                    if (!strDwgs.Contains(strDwg.ToLower(ci)))
                    {
                        FileInfo info = new FileInfo(strDwg);
                        if (info.Extension.ToLower(ci) != ".dwg")
                            found = true;
                        else if (File.Exists(strDwg))
                        {
                            // Icon 0 because the file's existence was just checked.
                            BlkSrcDwgsListView.Items.Add(strDwg, 0);
                            strDwgs.Add(strDwg.ToLower(ci));
                        }
                        else
                            MessageBox.Show(string.Format(LocalResources.GetString("FileNotFound"), strDwg), LocalResources.GetString("AppName"),
                                MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    }
                }
                if (found)
                    MessageBox.Show(LocalResources.GetString("NonDwgMessage"), LocalResources.GetString("AppName"),
                        MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
            // Runs even when the file dialog is cancelled, so the enablement always matches the
            // list.
            UpdateControlsState();
        }
        /// <summary>
        /// After the selected drawings are removed, a rescan rebuilds the block and property lists
        /// from the drawings that remain.
        /// </summary>
        private void RemoveButton_Click(object sender, System.EventArgs e)
        {
            foreach (ListViewItem item in this.BlkSrcDwgsListView.SelectedItems)
            {
                item.Remove();
            }
            this.ScanBlksButton_Click(sender, e);
            this.UpdateControlsState();
        }

        /// <summary>
        /// Counts the discovered type descriptors whose type is BlockReference; an empty list
        /// yields 0, which the scan treats as "no blocks found".
        /// </summary>
        int GetBlockCounts(List<IDxTypeDescriptor> DiscoveredTypesAndProperties)
        {
            int count = 0;
            foreach (IDxTypeDescriptor desTypeDesc in DiscoveredTypesAndProperties)
            {
                if (desTypeDesc.Type == typeof(BlockReference))
                {
                    count++;
                }
            }
            return count;
        }

        /// <summary>
        /// Copies only the exclude-blocks checkbox into the SubEntityHierarchy bit, setting it when
        /// checked and clearing it otherwise; it is called from scans, both checkbox handlers and
        /// Save.
        /// </summary>
        private void CheckBoxChanged()
        {
            if (this.ExcludeBlksCheckBox.Checked)
            {
                this.DxSettings.WizardSettings.DisplayOptions |= DisplayOptions.SubEntityHierarchy;
            }
            else
            {
                this.DxSettings.WizardSettings.DisplayOptions  &= ~DisplayOptions.SubEntityHierarchy;
            }
        }

        /// <summary>
        /// A scan builds a fresh drawing list from the icon-0 rows, runs discovery, adds open but
        /// unsaved documents from memory, then rebuilds both lists with bScanning set. When
        /// editing, it finally reapplies the saved selections.
        /// </summary>
        private void ScanBlksButton_Click(object sender, System.EventArgs e)
        {
            try
            {
                Cursor.Current = Cursors.WaitCursor;
                if (bIsInitialized)
                {
                    // A new file list is built on every scan, so drawings removed from the view
                    // stop being scanned.
                    DxSettings.DrawingDataExtractor.Settings.DrawingList = new DxFileList();
                    IDxFileList dxFileList =
                        DxSettings.DrawingDataExtractor.Settings.DrawingList;
            
                    foreach (ListViewItem item in this.BlkSrcDwgsListView.Items)
                    {
                        // Only rows marked as existing, and still present on disk, are added, each
                        // referenced relative to the root directory derived from the template
                        // path.
                        if (item.ImageIndex == 0)
                        {
                            FileInfo info = new FileInfo(item.Text);
                            if (info.Exists)
                                dxFileList.AddFile(
                                    new
                                        DxFileReference(
                                            BlockTemplateDialogMgr.GetRootDirectory(
                                                this.sBlkFile), info.
                                            FullName));
                        }
                    }
                    // Both bits are only ever added here; FilePath records each drawing's path in
                    // the extracted data.
                    this.DxSettings.WizardSettings.DisplayOptions |= DisplayOptions.CurrentDisplay;
                    DxSettings.DrawingDataExtractor.Settings.ExtractFlags
                        |= ExtractFlags.FilePath;           /* Capture drawing path */
                    this.CheckBoxChanged();
                    IDxDrawingDataExtractor dataExtractor = DxSettings.DrawingDataExtractor;
                    // Any earlier object selection is replaced by an empty handle list before
                    // discovery.
                    dataExtractor.Settings.SelectedObjects = new List<Handle>(); 
                    try
                    {
                        // When discovery reports failure the scan ends here: the lists keep their
                        // earlier rows, and only the finally block runs.
                        if (!dataExtractor.DiscoverTypesAndProperties(
                                BlockTemplateDialogMgr.GetRootDirectory(
                                    this.sBlkFile))) 
                        {
                            return;
                        }
                    }
                    catch (Autodesk.AutoCAD.Runtime.Exception ex)
                    {
                        throw ex;
                    }

                    // DwgListView could include a drawing which is the current one opened
                    // in AutoCAD editor but not saved. In this case dwg file doesn't exist.
                    foreach (ListViewItem item in this.BlkSrcDwgsListView.Items)
                    {
                        FileInfo info = new FileInfo(item.Text);
                        if (!info.Exists)
                        {
                            DocumentCollection docs = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager;
                            foreach (Document doc in docs)
                                if (string.Compare(doc.Name, item.Text, StringComparison.OrdinalIgnoreCase) == 0)
                                {
                                    (dataExtractor as DxDrawingDataExtractor).DiscoverTypesAndProperties(
                                        doc.Database);
                                    break;
                                }
                        }
                    }
                
                    // With no block references found, both placeholders show the same message and
                    // both lists are emptied; the return skips the saved-selection restore below.
                    if (GetBlockCounts(dataExtractor.DiscoveredTypesAndProperties) < 1)
                    {
                        string msg = LocalResources.GetString("NoBlkAttribsMsg");
                        this.NoBlksMsg.Visible = true;
                        this.NoBlksMsg.Text = msg;
                        this.NoBlkPropsMsg.Visible = true;
                        this.NoBlkPropsMsg.Text = msg;
                        this.BlksListView.Items.Clear();
                        this.BlkPropsListView.Items.Clear();
                        return; 
                    }

                    SetCurrentReport();
                    // Set after discovery so both refreshes seed check states from the saved names
                    // or check every row.
                    this.bScanning = true;
                    RefreshObjectList();
                    // Selecting the first visible block makes UpdateBlkListViewCtrls stop showing
                    // the prompt to pick a block.
                    if (this.BlksListView.Items.Count > 0)
                        this.BlksListView.TopItem.Selected = true;

                    RefreshPropertyList();
                }
                this.UpdateControlsState();

                // Rows are matched by Name, which holds the global name. Block check changes here
                // can raise BlksListView_ItemChecked, and because bScanning is still true, the
                // property list it rebuilds also takes its checks from the saved names.
                if (this.bDxSettingsSaved)
                {
                    foreach (ListViewItem blocklistItem in this.BlksListView.Items)
                    {
                        blocklistItem.Checked = DxSettings.WizardSettings.SelectedTypeNames.Contains(blocklistItem.Name);
                    }
                    foreach (ListViewItem attListItem in this.BlkPropsListView.Items)
                    {
                        attListItem.Checked = DxSettings.WizardSettings.SelectedPropertyNames.Contains(attListItem.Name);
                    }
                }

                return;
            }
            catch (System.Exception)
            {
                return;
            }
            finally
            {
                // Cleared on every exit path, including the early returns, so later refreshes keep
                // the user's own checks.
                this.bScanning = false;
            }
        }
        /// <summary>
        /// Rebuilds the block list under the new exclude rule, then the property list for the
        /// blocks still checked, and stores the choice in the display options.
        /// </summary>
        private void ExcludeBlksCheckBox_Click(object sender, System.EventArgs e)
        {
            RefreshObjectList();
            RefreshPropertyList();
            // Because we just auto-checked them.
            bDisablePropUpdate = true;
            this.UpdateControlsState();
            bDisablePropUpdate = false;
            CheckBoxChanged();
            BlksListView.Focus();
        }
        /// <summary>
        /// Only the property list depends on this box; the block list is left as it is.
        /// </summary>
        private void ExcludeGeneralBlkPropsCheckBox_Click(object sender, System.EventArgs e)
        {
            RefreshPropertyList();
            CheckBoxChanged();
            BlkPropsListView.Focus();
        }
        /// <summary>
        /// Set while code changes many check states at once, so the ItemChecked handlers skip
        /// per-item work.
        /// </summary>
        private bool m_InListRefresh = false;
        private void BlksListView_ItemChecked(object sender, System.Windows.Forms.ItemCheckedEventArgs e)
        {
            // No Processing if this is because we are updating.
            if (m_InListRefresh)
                return;

            // This is a bug in ListView 
            if (this.BlksListView.Items[e.Item.Index] == null)
                return;

            // The property list is rebuilt from the newly checked block set. Properties still
            // present keep their checks because old checks are matched by descriptor reference,
            // while properties that come from a newly checked block start unchecked.
            RefreshPropertyList();

            // This event can occur because the propertyList update above unchecks those
            // items, such as if you check all blocks and "Exclude block properties" .
            // Since we know we have updated all controls, we do it here.
            UpdateBlkListViewCtrls();
        }
        /// <summary>
        /// A property check changes nothing but the Save button and the messages.
        /// </summary>
        private void BlkPropsListView_ItemChecked(object sender, System.Windows.Forms.ItemCheckedEventArgs e)
        {
            if (m_InListRefresh)
                return;

            // This is a bug in ListView 
            if (this.BlkPropsListView.Items[e.Item.Index] == null)
                return;

            // Enable/disable the Add and Update buttons as appropriate.
            UpdateBlkListViewCtrls();
        }

        /// <summary>
        /// Sets or clears both Enabled and UserSelected on a column and leaves other bits alone;
        /// for example, Enabled|UserSelected|SystemSelected is never changed, while
        /// Enabled|UserSelected with bSelect false becomes no flags. A null column is ignored.
        /// </summary>
        private void SetColumnSelected(IDxColumn c, bool bSelect)
        {
            if (c == null)
                return;

            // Do not unset system selected columns
            if ((c.Flags & PropertyFlags.SystemSelected) ==
                PropertyFlags.SystemSelected)
                return;

            PropertyFlags flags =
                PropertyFlags.Enabled | PropertyFlags.UserSelected;
            if (bSelect)
            {
                c.Flags |= flags;
            }
            else
            {
                c.Flags &= ~flags;
            }
        }

        private void BlkTmplOptsButton_Click(object sender, System.EventArgs e)
        {
            PublishBlockTemplateOptionsDialog dlg =
                new PublishBlockTemplateOptionsDialog(DxSettings, bDxSettingsSaved || bInitOption);

            DialogResult n = AcAp.ShowModalDialog(ParentForm, dlg);
            if (n == DialogResult.OK)
            {
                // From now on Save keeps the extract flags chosen in the options dialog instead of
                // applying the defaults.
                bInitOption = true;

                UpdateBlkListViewCtrls();
            }
        }

        /// <summary>
        /// The selections are copied into the settings before any file is chosen, so cancelling the
        /// save dialog leaves those changes in the settings while the form stays open.
        /// </summary>
        private void BlkTmplSaveButton_Click(object sender, System.EventArgs e)
        {
            // The object-type property name is always added to the selection, even when no blocks
            // are listed.
            if (!this.DxSettings.WizardSettings.SelectedPropertyNames.Contains("AcDxObjectTypeGlobalName"))
            {
                this.DxSettings.WizardSettings.SelectedPropertyNames.Add("AcDxObjectTypeGlobalName");
            }
            // A visible block placeholder means the block list is empty, so the stored selections
            // are left as loaded rather than cleared.
            if (!this.NoBlksMsg.Visible)
            {
                this.CheckBoxChanged();
                WizardSettings settings = DxSettings.WizardSettings;
                // Checked rows are added and unchecked rows removed; names not shown in the lists,
                // such as blocks hidden by the exclude box, stay as they were.
                foreach (ListViewItem blockItem in this.BlksListView.Items)
                {
                    if (blockItem.Checked && !settings.SelectedTypeNames.Contains(blockItem.Name))
                        settings.SelectedTypeNames.Add(blockItem.Name);
                    if (!blockItem.Checked && settings.SelectedTypeNames.Contains(blockItem.Name))
                        settings.SelectedTypeNames.Remove(blockItem.Name);
                }
                foreach (ListViewItem attItem in this.BlkPropsListView.Items)
                {
                    if (attItem.Checked && !settings.SelectedPropertyNames.Contains(attItem.Name))
                        settings.SelectedPropertyNames.Add(attItem.Name);
                    if (!attItem.Checked && settings.SelectedPropertyNames.Contains(attItem.Name))
                        settings.SelectedPropertyNames.Remove(attItem.Name);
                }
                // Hands the final name lists to the extractor together with the descriptors found
                // by the last discovery.
                DxSettings.DrawingDataExtractor.Settings.SetSelectedTypesAndProperties(
                    DxSettings.DrawingDataExtractor.DiscoveredTypesAndProperties,
                    DxSettings.WizardSettings.SelectedTypeNames,
                    DxSettings.WizardSettings.SelectedPropertyNames);
            }

            // A template without a path gets a save dialog for a .dxex file; cancelling it returns
            // without closing the form.
            if (this.sBlkFile.Length == 0)
            {
                Autodesk.AutoCAD.Windows.SaveFileDialog.SaveFileDialogFlags flags = 0;
                Autodesk.AutoCAD.Windows.SaveFileDialog dlg = new Autodesk.AutoCAD.Windows.SaveFileDialog(
                    LocalResources.GetString("SaveBlkTmplFile"),
                    LocalResources.GetString("InitialBlkFileName"),
                    "dxex",
                    "AcDxPublishUiSaveAs",
                    flags);
                if (dlg.ShowDialog() == DialogResult.OK)
                {
                    sBlkFile = dlg.Filename;
                }
                else
                {
                    return;
                }
            }
            // A new template whose options were never confirmed gets these default flags,
            // replacing the bits set during scanning.
            if (!this.bInitOption && !this.bDxSettingsSaved)
            {
                this.DxSettings.DrawingDataExtractor.Settings.ExtractFlags = ExtractFlags.FileReference | ExtractFlags.Line
                    | ExtractFlags.Header;
            }

            // File references are adjusted to the new template path before saving, because the
            // scan stored them relative to the old root.
            this.DxSettings.AdjustFileReferencesPerNewDxeFileName(sBlkFile);

            this.DxSettings.Save(sBlkFile);
            this.bDxSettingsSaved = true;

            // Setting DialogResult closes the modal form with OK.
            this.DialogResult = DialogResult.OK;
        }

        private void BlkTmplCancelButton_Click(object sender, System.EventArgs e)
        {
            //Nothing to do, BlkTmplCancelButton DialogResult is DialogResult.Cancel
        }

        private void BlkTmplHelpButton_Click(object sender, System.EventArgs e)
        {
            mHelpProvider.InvokeHelp();
        }

        // Update all controls based on current state.
        private void UpdateControlsState()
        {
            // Remove needs at least one selected drawing; Scan needs at least one listed drawing;
            // the no-drawings message shows only for an empty list.
            if (this.BlkSrcDwgsListView.Items.Count == 0 ||
                this.BlkSrcDwgsListView.SelectedItems.Count == 0)
            {
                this.menuRemove.Enabled = false;
                this.RemoveButton.Enabled = false;
            }
            else
            {
                this.menuRemove.Enabled = true;
                this.RemoveButton.Enabled = true;
            }
            if (this.BlkSrcDwgsListView.Items.Count == 0)
            {
                this.ScanBlksButton.Enabled = false;
            }
            else
            {
                this.ScanBlksButton.Enabled = true;
            }
            this.NoDwgsMsg.Visible = this.BlkSrcDwgsListView.Items.Count == 0;

            UpdateBlkListViewCtrls();
        }
        private void UpdateBlkListViewCtrls()
        {
            // With no drawings the block placeholder is blank; otherwise it asks for a scan. It is
            // visible whenever the block list is empty.
            if (this.BlkSrcDwgsListView.Items.Count == 0)
                this.NoBlksMsg.Text = "";
            else
                this.NoBlksMsg.Text = LocalResources.GetString("ScanBlocksMsg");
            this.NoBlksMsg.Visible = this.BlksListView.Items.Count == 0;

            // Decide the message.
            if (this.BlkSrcDwgsListView.Items.Count == 0)
            {
                this.NoBlkPropsMsg.Text = "";
            }
            else if (this.BlksListView.Items.Count > 0 &&
                this.BlksListView.SelectedItems.Count == 0)
            {
                this.NoBlkPropsMsg.Text = LocalResources.GetString("SelectBlockForPropsMsg");
            }
            else if (this.BlksListView.Items.Count > 0 &&
                this.BlksListView.SelectedItems.Count >= 0 && this.BlkPropsListView.Items.Count == 0)
            {
                this.NoBlkPropsMsg.Text = LocalResources.GetString("NoBlkAttribsMsg");
            }
            else
            {
                this.NoBlkPropsMsg.Text = LocalResources.GetString("ScanBlocksMsg");
            }
            // The property placeholder also shows whenever the block placeholder does, so an empty
            // block list hides the property list too.
            this.NoBlkPropsMsg.Visible = this.BlkPropsListView.Items.Count == 0 ||
                this.NoBlksMsg.Visible;

            // Save follows the block check state only; property checks do not affect it.
            this.BlkTmplSaveButton.Enabled = this.IsAnyBlockSelected();
        }

        /// <summary>
        /// Returns whichever of the three lists has focus, or null when none has it.
        /// </summary>
        private ListView GetCurrentListView()
        {
            if (this.BlkSrcDwgsListView.Focused)
                return this.BlkSrcDwgsListView;
            else if (this.BlksListView.Focused)
                return this.BlksListView;
            else if (this.BlkPropsListView.Focused)
                return this.BlkPropsListView;
            return null;
        }
        private void menuCheckAll_Click(object sender, System.EventArgs e)
        {
            // Focusing the list that opened the menu lets GetCurrentListView find it.
            this.ContextMenu2.SourceControl.Focus();
            ListView lv = GetCurrentListView();
            if (null == lv)
                return;
            // Events are suppressed while every row is checked, then a single refresh runs
            // afterward instead of one per row.
            m_InListRefresh = true;
            foreach (ListViewItem item in lv.Items)
            {
                item.Checked = true;
            }
            m_InListRefresh = false;
            if (lv == this.BlksListView)
            {
                // Checking all blocks adds every block's properties, and those new rows start
                // unchecked.
                RefreshPropertyList();
                UpdateBlkListViewCtrls();
            }
            else if (lv == this.BlkPropsListView)
            {
                UpdateBlkListViewCtrls();
            }
        }

        private void menuUncheckAll_Click(object sender, System.EventArgs e)
        {
            // Focusing the list that opened the menu lets GetCurrentListView find it.
            this.ContextMenu2.SourceControl.Focus();
            ListView lv = GetCurrentListView();
            if (null == lv)
                return;
            // Events are suppressed while every row is unchecked, then a single refresh runs
            // afterward instead of one per row.
            m_InListRefresh = true;
            foreach (ListViewItem item in lv.Items)
            {
                item.Checked = false;
            }
            m_InListRefresh = false;
            if (lv == this.BlksListView)
            {
                // Unchecking all blocks empties the property list, because properties come only
                // from checked blocks.
                RefreshPropertyList();
                UpdateBlkListViewCtrls();
            }
            else if (lv == this.BlkPropsListView)
            {
                UpdateBlkListViewCtrls();
            }
        }

        /// <summary>
        /// Clears and refills the block list with the block-reference types in use, applying the
        /// exclude rule and preserving earlier checks where the same descriptor reappears.
        /// </summary>
        void RefreshObjectList()
        {
            this.m_InListRefresh = true;
            try
            {
                List<IDxTypeDescriptor> typesAndProps=
                    this.DxSettings.DrawingDataExtractor.DiscoveredTypesAndProperties;
                // With nothing discovered the list is left as it was.
                if (typesAndProps == null)
                    return;

                // Get list of checked items so we will not lose previous selection
                // after refreshing list, because list is cleared first.
                List<IDxTypeDescriptor> checkedTypes = new List<IDxTypeDescriptor>();
                // Checks are stored as descriptor references because the list is cleared before
                // refilling.
                foreach (ListViewItem item in this.BlksListView.Items)
                {
                    if (item.Checked)
                        checkedTypes.Add(item.Tag as IDxTypeDescriptor);
                }

                this.BlksListView.BeginUpdate();
                this.BlksListView.Items.Clear();

                bool exclude = this.ExcludeBlksCheckBox.Checked;
                foreach (IDxTypeDescriptor desType in typesAndProps)
                {
                    if (desType.Type == typeof(BlockReference)
                        && desType.IsInUse == true)
                    {
                        // isValid stays true only for a block with no attribute or dynamic-block
                        // properties. With the exclude box checked, a block holding just general
                        // properties such as Layer is skipped, while a block with one attribute is
                        // kept.
                        bool isValid = true;
                        foreach (IDxPropertyDescriptor prop in desType.Properties)
                        {
                            if (prop.PropertyDescriptor is DynamicBlockPropertyDescriptor ||
                                prop.PropertyDescriptor is BlockAttributePropertyDescriptor)
                            {
                                isValid = false;
                                break;
                            }
                        }

                        if (exclude && isValid)
                            continue;

                        ListViewItem item = new ListViewItem(desType.DisplayName);
                        // During a scan of a saved template the saved type names decide the check;
                        // during a new scan every block is checked; otherwise a row keeps the
                        // check its descriptor had before.
                        if (bScanning && this.bDxSettingsSaved)
                            item.Checked = this.DxSettings.WizardSettings.SelectedTypeNames.Contains(desType.GlobalName);
                        else if (bScanning)
                            item.Checked = true;
                        else
                            item.Checked = checkedTypes.Contains(desType);

                        // Name carries the global name, which the property refresh looks up with
                        // ContainsKey and Save copies into the settings.
                        item.Name = desType.GlobalName;
                        item.Tag = desType;
                        this.BlksListView.Items.Add(item);
                    }
                }

                // The first refresh sorts ascending by the name column; later refreshes keep
                // whatever sort the user chose.
                if (this.BlksListView.Sorting == SortOrder.None)
                    this.BlksListView.Sorting = SortOrder.Ascending;
                if (this.BlksListView.SortColumn == -1)
                {
                    this.BlksListView.SortColumn = 0;
                    this.BlksListView.Sort();
                }
            }
            finally
            {
                this.BlksListView.EndUpdate();
                this.m_InListRefresh = false;
            }
        }

        /// <summary>
        /// Rebuilds the property list as the union of the admitted properties of all checked,
        /// non-excluded blocks, one row per global name, restoring earlier checks by descriptor
        /// reference.
        /// </summary>
        void RefreshPropertyList()
        {
            if (this.bDisablePropUpdate)
                return;
            this.m_InListRefresh = true;
            try
            {
                List<IDxPropertyDescriptor> checkedProps =
                    new List<IDxPropertyDescriptor>();
                foreach (ListViewItem item in this.BlkPropsListView.Items)
                {
                    if (item.Checked)
                        checkedProps.Add(item.Tag as IDxPropertyDescriptor);
                }

                this.BlkPropsListView.BeginUpdate();
                this.BlkPropsListView.Items.Clear();

                ListView.CheckedListViewItemCollection checkedBlkTypes =
                    this.BlksListView.CheckedItems;
                bool exclude = this.ExcludeBlksCheckBox.Checked;
                bool exGeneral = this.ExcludeGeneralBlkPropsCheckBox.Checked;
                List<IDxTypeDescriptor> typesAndProps =
                    this.DxSettings.DrawingDataExtractor.DiscoveredTypesAndProperties;
                if (typesAndProps == null)
                    return;

                foreach (IDxTypeDescriptor desType in typesAndProps)
                {
                    if (desType.Type == typeof(BlockReference))
                    {
                        bool isValid = true;
                        foreach (IDxPropertyDescriptor prop in desType.Properties)
                        {
                            if (prop.PropertyDescriptor is BlockAttributePropertyDescriptor ||
                                prop.PropertyDescriptor is DynamicBlockPropertyDescriptor)
                            {
                                isValid = false;
                                break;
                            }
                        }

                        if (exclude && isValid)
                            continue;

                        // The checked-items collection is keyed by item Name, which is the block's
                        // global name.
                        if (checkedBlkTypes.ContainsKey(desType.GlobalName))
                        {
                            foreach (IDxPropertyDescriptor prop in desType.Properties)
                            {
                                if (IsValidProperty(prop))
                                {
                                    // With general properties excluded, only attributes,
                                    // dynamic-block properties and the object type name are
                                    // listed.
                                    if (exGeneral && !(prop.PropertyDescriptor is BlockAttributePropertyDescriptor ||
                                        prop.PropertyDescriptor is DynamicBlockPropertyDescriptor) &&
                                        prop.GlobalName != "AcDxObjectTypeName")
                                        continue;

                                    ListViewItem item = new ListViewItem(prop.DisplayName);
                                    item.Name = prop.GlobalName;
                                    // During a scan of a saved template the saved property names
                                    // decide the check; during a new scan every property is
                                    // checked; otherwise a row keeps the check its descriptor had
                                    // before.
                                    if (bScanning && this.bDxSettingsSaved)
                                        item.Checked = this.DxSettings.WizardSettings.SelectedPropertyNames.Contains(prop.GlobalName);
                                    else if (bScanning)
                                        item.Checked = true;
                                    else
                                        item.Checked = checkedProps.Contains(prop);

                                    // The first block that supplies a global name wins. If two
                                    // checked blocks both have Layer, one row is listed, tagged
                                    // with the first block's descriptor and carrying its check
                                    // state.
                                    if (!this.BlkPropsListView.Items.ContainsKey(prop.GlobalName))
                                    {
                                        item.Tag = prop;
                                        this.BlkPropsListView.Items.Add(item);
                                    }
                                }
                            }
                        }
                    }
                }

                // The first refresh sorts ascending by the name column; later refreshes keep
                // whatever sort the user chose.
                if (this.BlkPropsListView.Sorting == SortOrder.None)
                    this.BlkPropsListView.Sorting = SortOrder.Ascending;
                if (this.BlkPropsListView.SortColumn == -1)
                {
                    this.BlkPropsListView.SortColumn = 0;
                    this.BlkPropsListView.Sort();
                }
            }
            finally
            {
                this.BlkPropsListView.EndUpdate();
                this.m_InListRefresh = false;
            }
        }

        /// <summary>
        /// Admits attribute and dynamic-block properties, the general names in validGeneralProp and
        /// the object type name; for example, "Rotation" passes, while a general property missing
        /// from that list is never shown.
        /// </summary>
        bool IsValidProperty(IDxPropertyDescriptor prop)
        {
            if (prop.PropertyDescriptor is BlockAttributePropertyDescriptor)
                return true;
            if (prop.PropertyDescriptor is DynamicBlockPropertyDescriptor)
                return true;

            if (validGeneralProp.Contains(prop.GlobalName))
                return true;
            if (prop.GlobalName == "AcDxObjectTypeName")
                return true;

            return false;
        }

        private bool IsAnyBlockSelected()
        {
            // Since && binds tighter than ||, this is true when blocks are listed and at least one
            // is checked, or when no blocks are listed while editing an existing template.
            return !this.NoBlksMsg.Visible && this.BlksListView.CheckedItems.Count > 0 ||
                    this.NoBlksMsg.Visible && this.bEditBlkFile;
        }

        private bool IsAnyPropertySelected()
        {
            // True only when the property list is shown and has at least one checked row.
            return !this.NoBlkPropsMsg.Visible && this.BlkPropsListView.CheckedItems.Count > 0;
        }

        private void SetCurrentReport()
        {
        }


        private string GetBlkFileName(string blkFilePath)
        {
            // Returns only the file name without its directory, for example "a.dxex" for a path
            // ending in "\a.dxex", or the localized unnamed text when the path is empty.
            string fileName = LocalResources.GetString("UnnamedBlkFileName");
            if (blkFilePath.Length > 0)
                fileName = new FileInfo(blkFilePath).Name;
            return fileName;
        }
    }
}
