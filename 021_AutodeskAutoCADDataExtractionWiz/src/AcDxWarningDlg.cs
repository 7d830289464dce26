/*
 * Two modal dialogs for the data extraction wizard. AcDxWarningDlg shows a warning icon, a
 * message, a check box and OK/Cancel buttons. Callers set its texts through properties and read
 * the check box after it closes. AdditionalSettingsDialog edits four ExtractFlags bits of the
 * wizard's SourcePanelData: OnLoad copies the bits into its controls, and the OK handler writes
 * them back, keeping every other bit. Both forms follow base layout scaling with
 * this.OnScaleControl.
 */
using System.ComponentModel;
using Autodesk.Windows.Forms;

namespace Autodesk.AutoCAD.DataExtractionWizard
{
    /// <summary>
    /// A modal warning box whose result comes from the buttons' DialogResult values, with OK as
    /// AcceptButton and Cancel as CancelButton.
    /// </summary>
    public class AcDxWarningDlg : System.Windows.Forms.Form
    {
        private System.Windows.Forms.Button CancelBtn;
        private System.Windows.Forms.Button OKBtn;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.CheckBox checkBox1;
        private System.Windows.Forms.PictureBox pictureBox1;
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.Container components = null;

        /// <summary>
        /// There is no backing field: the value is the check box state itself, so read it after
        /// ShowDialog returns to get what the user left checked.
        /// </summary>
        public bool DontShowAgain
        {
	        get { return checkBox1.Checked; }
            set { checkBox1.Checked = value; }
        }
        /// <summary>
        /// Writes straight into the label, so a message set before showing replaces the text loaded
        /// from resources.
        /// </summary>
        public string Message
        {
            get { return label1.Text; }
            set { label1.Text = value; }
        }

        /// <summary>
        /// Only the caption changes; the button still closes the form with DialogResult.OK.
        /// </summary>
        public string OkButtonText
        {
            get { return OKBtn.Text; }
            set { OKBtn.Text = value; }
        }
        public string CancelButtonText
        {
            get { return CancelBtn.Text; }
            set { CancelBtn.Text = value; }
        }

        public AcDxWarningDlg()
        {
            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();
            // These lines must run after InitializeComponent, or the designer's red background and
            // resource image would be applied last.
            pictureBox1.BackColor = System.Drawing.SystemColors.Control; 
            // Sizes the picture box to the bitmap of the system warning icon before that bitmap is
            // assigned.
            pictureBox1.Size = System.Drawing.SystemIcons.Warning.ToBitmap().Size;
            pictureBox1.Image = System.Drawing.SystemIcons.Warning.ToBitmap();
        }

        protected override void OnLoad(System.EventArgs e)
        {
            base.OnLoad(e);
            return;
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // Managed components are released only on an explicit Dispose, not from the finalizer
            // path.
            if (disposing)
            {
            if (components != null) 
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        protected override void ScaleControl(System.Drawing.SizeF factor, 
            System.Windows.Forms.BoundsSpecified specified)
        {
            // Base scaling runs first, and then the same factor is passed to OnScaleControl.
            base.ScaleControl(factor, specified);
            //Adjusts this form's DPI response
            this.OnScaleControl(factor);
        }

        #region Windows Form Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(AcDxWarningDlg));
            CancelBtn = new System.Windows.Forms.Button();
            OKBtn = new System.Windows.Forms.Button();
            label1 = new System.Windows.Forms.Label();
            checkBox1 = new System.Windows.Forms.CheckBox();
            pictureBox1 = new System.Windows.Forms.PictureBox();
            SuspendLayout();
            // 
            // CancelBtn
            // 
            CancelBtn.AccessibleDescription = resources.GetString("CancelBtn.AccessibleDescription");
            CancelBtn.AccessibleName = resources.GetString("CancelBtn.AccessibleName");
            CancelBtn.Anchor = (System.Windows.Forms.AnchorStyles)resources.GetObject("CancelBtn.Anchor");
            CancelBtn.BackgroundImage = (System.Drawing.Image)resources.GetObject("CancelBtn.BackgroundImage");
            CancelBtn.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            CancelBtn.Dock = (System.Windows.Forms.DockStyle)resources.GetObject("CancelBtn.Dock");
            CancelBtn.Enabled = (bool)resources.GetObject("CancelBtn.Enabled");
            CancelBtn.FlatStyle = (System.Windows.Forms.FlatStyle)resources.GetObject("CancelBtn.FlatStyle");
            CancelBtn.Font = (System.Drawing.Font)resources.GetObject("CancelBtn.Font");
            CancelBtn.Image = (System.Drawing.Image)resources.GetObject("CancelBtn.Image");
            CancelBtn.ImageAlign = (System.Drawing.ContentAlignment)resources.GetObject("CancelBtn.ImageAlign");
            CancelBtn.ImageIndex = (int)resources.GetObject("CancelBtn.ImageIndex");
            CancelBtn.ImeMode = (System.Windows.Forms.ImeMode)resources.GetObject("CancelBtn.ImeMode");
            CancelBtn.Location = (System.Drawing.Point)resources.GetObject("CancelBtn.Location");
            CancelBtn.Name = "CancelBtn";
            CancelBtn.RightToLeft = (System.Windows.Forms.RightToLeft)resources.GetObject("CancelBtn.RightToLeft");
            CancelBtn.Size = (System.Drawing.Size)resources.GetObject("CancelBtn.Size");
            CancelBtn.TabIndex = (int)resources.GetObject("CancelBtn.TabIndex");
            CancelBtn.Text = resources.GetString("CancelBtn.Text");
            CancelBtn.TextAlign = (System.Drawing.ContentAlignment)resources.GetObject("CancelBtn.TextAlign");
            CancelBtn.Visible = (bool)resources.GetObject("CancelBtn.Visible");
            // 
            // OKBtn
            // 
            OKBtn.AccessibleDescription = resources.GetString("OKBtn.AccessibleDescription");
            OKBtn.AccessibleName = resources.GetString("OKBtn.AccessibleName");
            OKBtn.Anchor = (System.Windows.Forms.AnchorStyles)resources.GetObject("OKBtn.Anchor");
            OKBtn.BackgroundImage = (System.Drawing.Image)resources.GetObject("OKBtn.BackgroundImage");
            OKBtn.DialogResult = System.Windows.Forms.DialogResult.OK;
            OKBtn.Dock = (System.Windows.Forms.DockStyle)resources.GetObject("OKBtn.Dock");
            OKBtn.Enabled = (bool)resources.GetObject("OKBtn.Enabled");
            OKBtn.FlatStyle = (System.Windows.Forms.FlatStyle)resources.GetObject("OKBtn.FlatStyle");
            OKBtn.Font = (System.Drawing.Font)resources.GetObject("OKBtn.Font");
            OKBtn.Image = (System.Drawing.Image)resources.GetObject("OKBtn.Image");
            OKBtn.ImageAlign = (System.Drawing.ContentAlignment)resources.GetObject("OKBtn.ImageAlign");
            OKBtn.ImageIndex = (int)resources.GetObject("OKBtn.ImageIndex");
            OKBtn.ImeMode = (System.Windows.Forms.ImeMode)resources.GetObject("OKBtn.ImeMode");
            OKBtn.Location = (System.Drawing.Point)resources.GetObject("OKBtn.Location");
            OKBtn.Name = "OKBtn";
            OKBtn.RightToLeft = (System.Windows.Forms.RightToLeft)resources.GetObject("OKBtn.RightToLeft");
            OKBtn.Size = (System.Drawing.Size)resources.GetObject("OKBtn.Size");
            OKBtn.TabIndex = (int)resources.GetObject("OKBtn.TabIndex");
            OKBtn.Text = resources.GetString("OKBtn.Text");
            OKBtn.TextAlign = (System.Drawing.ContentAlignment)resources.GetObject("OKBtn.TextAlign");
            OKBtn.Visible = (bool)resources.GetObject("OKBtn.Visible");
            // 
            // label1
            // 
            label1.AccessibleDescription = resources.GetString("label1.AccessibleDescription");
            label1.AccessibleName = resources.GetString("label1.AccessibleName");
            label1.Anchor = (System.Windows.Forms.AnchorStyles)resources.GetObject("label1.Anchor");
            label1.AutoSize = (bool)resources.GetObject("label1.AutoSize");
            label1.Dock = (System.Windows.Forms.DockStyle)resources.GetObject("label1.Dock");
            label1.Enabled = (bool)resources.GetObject("label1.Enabled");
            label1.Font = (System.Drawing.Font)resources.GetObject("label1.Font");
            label1.Image = (System.Drawing.Image)resources.GetObject("label1.Image");
            label1.ImageAlign = (System.Drawing.ContentAlignment)resources.GetObject("label1.ImageAlign");
            label1.ImageIndex = (int)resources.GetObject("label1.ImageIndex");
            label1.ImeMode = (System.Windows.Forms.ImeMode)resources.GetObject("label1.ImeMode");
            label1.Location = (System.Drawing.Point)resources.GetObject("label1.Location");
            label1.Name = "label1";
            label1.RightToLeft = (System.Windows.Forms.RightToLeft)resources.GetObject("label1.RightToLeft");
            label1.Size = (System.Drawing.Size)resources.GetObject("label1.Size");
            label1.TabIndex = (int)resources.GetObject("label1.TabIndex");
            label1.Text = resources.GetString("label1.Text");
            label1.TextAlign = (System.Drawing.ContentAlignment)resources.GetObject("label1.TextAlign");
            label1.Visible = (bool)resources.GetObject("label1.Visible");
            // 
            // checkBox1
            // 
            checkBox1.AccessibleDescription = resources.GetString("checkBox1.AccessibleDescription");
            checkBox1.AccessibleName = resources.GetString("checkBox1.AccessibleName");
            checkBox1.Anchor = (System.Windows.Forms.AnchorStyles)resources.GetObject("checkBox1.Anchor");
            checkBox1.Appearance = (System.Windows.Forms.Appearance)resources.GetObject("checkBox1.Appearance");
            checkBox1.BackgroundImage = (System.Drawing.Image)resources.GetObject("checkBox1.BackgroundImage");
            checkBox1.CheckAlign = (System.Drawing.ContentAlignment)resources.GetObject("checkBox1.CheckAlign");
            checkBox1.Dock = (System.Windows.Forms.DockStyle)resources.GetObject("checkBox1.Dock");
            checkBox1.Enabled = (bool)resources.GetObject("checkBox1.Enabled");
            checkBox1.FlatStyle = (System.Windows.Forms.FlatStyle)resources.GetObject("checkBox1.FlatStyle");
            checkBox1.Font = (System.Drawing.Font)resources.GetObject("checkBox1.Font");
            checkBox1.Image = (System.Drawing.Image)resources.GetObject("checkBox1.Image");
            checkBox1.ImageAlign = (System.Drawing.ContentAlignment)resources.GetObject("checkBox1.ImageAlign");
            checkBox1.ImageIndex = (int)resources.GetObject("checkBox1.ImageIndex");
            checkBox1.ImeMode = (System.Windows.Forms.ImeMode)resources.GetObject("checkBox1.ImeMode");
            checkBox1.Location = (System.Drawing.Point)resources.GetObject("checkBox1.Location");
            checkBox1.Name = "checkBox1";
            checkBox1.RightToLeft = (System.Windows.Forms.RightToLeft)resources.GetObject("checkBox1.RightToLeft");
            checkBox1.Size = (System.Drawing.Size)resources.GetObject("checkBox1.Size");
            checkBox1.TabIndex = (int)resources.GetObject("checkBox1.TabIndex");
            checkBox1.Text = resources.GetString("checkBox1.Text");
            checkBox1.TextAlign = (System.Drawing.ContentAlignment)resources.GetObject("checkBox1.TextAlign");
            checkBox1.Visible = (bool)resources.GetObject("checkBox1.Visible");
            // 
            // pictureBox1
            // 
            pictureBox1.AccessibleDescription = resources.GetString("pictureBox1.AccessibleDescription");
            pictureBox1.AccessibleName = resources.GetString("pictureBox1.AccessibleName");
            pictureBox1.Anchor = (System.Windows.Forms.AnchorStyles)resources.GetObject("pictureBox1.Anchor");
            pictureBox1.BackColor = System.Drawing.Color.Red;
            pictureBox1.BackgroundImage = (System.Drawing.Image)resources.GetObject("pictureBox1.BackgroundImage");
            pictureBox1.Dock = (System.Windows.Forms.DockStyle)resources.GetObject("pictureBox1.Dock");
            pictureBox1.Enabled = (bool)resources.GetObject("pictureBox1.Enabled");
            pictureBox1.Font = (System.Drawing.Font)resources.GetObject("pictureBox1.Font");
            pictureBox1.Image = (System.Drawing.Image)resources.GetObject("pictureBox1.Image");
            pictureBox1.ImeMode = (System.Windows.Forms.ImeMode)resources.GetObject("pictureBox1.ImeMode");
            pictureBox1.Location = (System.Drawing.Point)resources.GetObject("pictureBox1.Location");
            pictureBox1.Name = "pictureBox1";
            pictureBox1.RightToLeft = (System.Windows.Forms.RightToLeft)resources.GetObject("pictureBox1.RightToLeft");
            pictureBox1.Size = (System.Drawing.Size)resources.GetObject("pictureBox1.Size");
            pictureBox1.SizeMode = (System.Windows.Forms.PictureBoxSizeMode)resources.GetObject("pictureBox1.SizeMode");
            pictureBox1.TabIndex = (int)resources.GetObject("pictureBox1.TabIndex");
            pictureBox1.TabStop = false;
            pictureBox1.Text = resources.GetString("pictureBox1.Text");
            pictureBox1.Visible = (bool)resources.GetObject("pictureBox1.Visible");
            // 
            // AcDxWarningDlg
            // 
            AcceptButton = OKBtn;
            AccessibleDescription = resources.GetString("$this.AccessibleDescription");
            AccessibleName = resources.GetString("$this.AccessibleName");
            AutoScroll = (bool)resources.GetObject("$this.AutoScroll");
            AutoScrollMargin = (System.Drawing.Size)resources.GetObject("$this.AutoScrollMargin");
            AutoScrollMinSize = (System.Drawing.Size)resources.GetObject("$this.AutoScrollMinSize");
            BackgroundImage = (System.Drawing.Image)resources.GetObject("$this.BackgroundImage");
            CancelButton = CancelBtn;
            ClientSize = (System.Drawing.Size)resources.GetObject("$this.ClientSize");
            Controls.Add(pictureBox1);
            Controls.Add(checkBox1);
            Controls.Add(label1);
            Controls.Add(OKBtn);
            Controls.Add(CancelBtn);
            Enabled = (bool)resources.GetObject("$this.Enabled");
            Font = (System.Drawing.Font)resources.GetObject("$this.Font");
            FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            Icon = (System.Drawing.Icon)resources.GetObject("$this.Icon");
            ImeMode = (System.Windows.Forms.ImeMode)resources.GetObject("$this.ImeMode");
            Location = (System.Drawing.Point)resources.GetObject("$this.Location");
            MaximizeBox = false;
            MaximumSize = (System.Drawing.Size)resources.GetObject("$this.MaximumSize");
            MinimizeBox = false;
            MinimumSize = (System.Drawing.Size)resources.GetObject("$this.MinimumSize");
            Name = "AcDxWarningDlg";
            RightToLeft = (System.Windows.Forms.RightToLeft)resources.GetObject("$this.RightToLeft");
            ShowInTaskbar = false;
            SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide;
            StartPosition = (System.Windows.Forms.FormStartPosition)resources.GetObject("$this.StartPosition");
            Text = resources.GetString("$this.Text");
            this.EnableDefaultAutoScale(System.Windows.Forms.AutoScaleMode.Dpi, true);
            ResumeLayout(false);
        }
        #endregion
    }

    /// <summary>
    /// A modal dialog for block, nested-block and xref extraction options. The constructor wires
    /// help, OnLoad reads the flags and the OK click saves them.
    /// </summary>
    public class AdditionalSettingsDialog : System.Windows.Forms.Form
    {
        private System.Windows.Forms.GroupBox BlockSettingsGroupBox;
        private System.Windows.Forms.GroupBox CountSettingsGroupBox;
        private System.Windows.Forms.RadioButton ModelSpaceBlocksRadioBtn;
        private System.Windows.Forms.CheckBox NestedBlocksCheckBox;
        private System.Windows.Forms.RadioButton EntireDrawingRadioBtn;
        private System.Windows.Forms.CheckBox XrefBlocksCheckBox;
        private System.Windows.Forms.CheckBox XrefBlockCountsCheckBox;
        private System.Windows.Forms.Button CancelBtn;
        private System.Windows.Forms.Button HelpBtn;
        private System.Windows.Forms.Button OKBtn;

        /// <summary>
        /// Null when the constructor got no wizard data or no SourcePanelData; in that case OnLoad
        /// keeps the designer defaults and OK saves nothing.
        /// </summary>
        SourcePanelData m_spData = null;

        /// <summary>
        /// Each ID is bound to its control in the constructor, and each string value equals the
        /// constant's own name.
        /// </summary>
        private const string DEXT_HIDC_BLOCK_SETTINGS_GROUPBOX = @"DEXT_HIDC_BLOCK_SETTINGS_GROUPBOX";
        private const string DEXT_HIDC_COUNT_SETTINGS_GROUPBOX = @"DEXT_HIDC_COUNT_SETTINGS_GROUPBOX";
        private const string DEXT_HIDC_MODEL_SPACE_BLOCK_RADIO_BTN = @"DEXT_HIDC_MODEL_SPACE_BLOCK_RADIO_BTN";
        private const string DEXT_HIDC_NESTED_BLOCKS_CHECKBOX = @"DEXT_HIDC_NESTED_BLOCKS_CHECKBOX";
        private const string DEXT_HIDC_ENTIRE_DRAWING_RADIOBTN = @"DEXT_HIDC_ENTIRE_DRAWING_RADIOBTN";
        private const string DEXT_HIDC_XREF_BLOCKS_CHECKBOX = @"DEXT_HIDC_XREF_BLOCKS_CHECKBOX";
        private const string DEXT_HIDC_XREF_BLOCK_COUNTS_CHECKBOX = @"DEXT_HIDC_XREF_BLOCK_COUNTS_CHECKBOX";
        private const string DEXT_HIDC_CANCEL_BTN = @"DEXT_HIDC_CANCEL_BTN";
        private const string DEXT_HIDC_HELP_BTN = @"DEXT_HIDC_HELP_BTN";
        private const string DEXT_HIDC_OK_BTN = @"DEXT_HIDC_OK_BTN";
        private Autodesk.AutoCAD.Internal.Forms.HelpProvider helpProvider;
        /// <summary>
        /// Help registration comes before the null check, so context help works even when there is
        /// no data to edit.
        /// </summary>
        public AdditionalSettingsDialog(WizardData wizardData)
        {
            InitializeComponent();

            helpProvider = new Autodesk.AutoCAD.Internal.Forms.HelpProvider();
            helpProvider.HelpTopic = "AttributeExtractionAdditionalSettingsDialog";

            helpProvider.Add(BlockSettingsGroupBox, DEXT_HIDC_BLOCK_SETTINGS_GROUPBOX);
            helpProvider.Add(CountSettingsGroupBox, DEXT_HIDC_COUNT_SETTINGS_GROUPBOX);
            helpProvider.Add(ModelSpaceBlocksRadioBtn, DEXT_HIDC_MODEL_SPACE_BLOCK_RADIO_BTN);
            helpProvider.Add(NestedBlocksCheckBox, DEXT_HIDC_NESTED_BLOCKS_CHECKBOX);
            helpProvider.Add(EntireDrawingRadioBtn, DEXT_HIDC_ENTIRE_DRAWING_RADIOBTN);
            helpProvider.Add(XrefBlocksCheckBox, DEXT_HIDC_XREF_BLOCKS_CHECKBOX);
            helpProvider.Add(XrefBlockCountsCheckBox, DEXT_HIDC_XREF_BLOCK_COUNTS_CHECKBOX);
            helpProvider.Add(CancelBtn, DEXT_HIDC_CANCEL_BTN);
            helpProvider.Add(HelpBtn, DEXT_HIDC_HELP_BTN);
            helpProvider.Add(OKBtn, DEXT_HIDC_OK_BTN);
            // An early return here leaves m_spData null, and the dialog then acts as a no-op that
            // still closes with OK.
            if (wizardData == null || wizardData.SourcePanelData == null) return;
            m_spData = wizardData.SourcePanelData;

        }

        protected override void OnLoad(System.EventArgs e)
        {
            base.OnLoad(e);

            if (m_spData != null)
            {
                // Each control is set by masking one bit and comparing it to that bit. For
                // example, flags = kModelSpaceOnly | kCountXrefBlocks checks the model space radio
                // and the xref counts box and clears the other two controls.
                Autodesk.AutoCAD.DataExtraction.ExtractFlags flags = m_spData.ExtractFlags;

                ModelSpaceBlocksRadioBtn.Checked = ((flags & Autodesk.AutoCAD.DataExtraction.ExtractFlags.kModelSpaceOnly) == Autodesk.AutoCAD.DataExtraction.ExtractFlags.kModelSpaceOnly);
                // This is the negation of the test above, so exactly one of the two radio buttons
                // starts checked.
                EntireDrawingRadioBtn.Checked = !((flags & Autodesk.AutoCAD.DataExtraction.ExtractFlags.kModelSpaceOnly) ==  Autodesk.AutoCAD.DataExtraction.ExtractFlags.kModelSpaceOnly);
                NestedBlocksCheckBox.Checked = ((flags & Autodesk.AutoCAD.DataExtraction.ExtractFlags.kAllBlockNestLevels) == Autodesk.AutoCAD.DataExtraction.ExtractFlags.kAllBlockNestLevels);
                XrefBlockCountsCheckBox.Checked = ((flags & Autodesk.AutoCAD.DataExtraction.ExtractFlags.kCountXrefBlocks) == Autodesk.AutoCAD.DataExtraction.ExtractFlags.kCountXrefBlocks);
                XrefBlocksCheckBox.Checked = ((flags & Autodesk.AutoCAD.DataExtraction.ExtractFlags.kExtractFromXrefBlocks) == Autodesk.AutoCAD.DataExtraction.ExtractFlags.kExtractFromXrefBlocks);
            }
            return;
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
            if (components != null) 
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.Container components = null;

        /// <summary>
        /// The same scaling pass-through as in the warning dialog.
        /// </summary>
        protected override void ScaleControl(System.Drawing.SizeF factor, System.Windows.Forms.BoundsSpecified specified)
        {
            base.ScaleControl(factor, specified);
            //Adjusts this form's DPI response
            this.OnScaleControl(factor);
        }

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(AdditionalSettingsDialog));
            this.BlockSettingsGroupBox = new System.Windows.Forms.GroupBox();
            this.XrefBlockCountsCheckBox = new System.Windows.Forms.CheckBox();
            this.XrefBlocksCheckBox = new System.Windows.Forms.CheckBox();
            this.NestedBlocksCheckBox = new System.Windows.Forms.CheckBox();
            this.CountSettingsGroupBox = new System.Windows.Forms.GroupBox();
            this.EntireDrawingRadioBtn = new System.Windows.Forms.RadioButton();
            this.ModelSpaceBlocksRadioBtn = new System.Windows.Forms.RadioButton();
            this.CancelBtn = new System.Windows.Forms.Button();
            this.HelpBtn = new System.Windows.Forms.Button();
            this.OKBtn = new System.Windows.Forms.Button();
            this.BlockSettingsGroupBox.SuspendLayout();
            this.CountSettingsGroupBox.SuspendLayout();
            this.SuspendLayout();
            // 
            // BlockSettingsGroupBox
            // 
            resources.ApplyResources(this.BlockSettingsGroupBox, "BlockSettingsGroupBox");
            this.BlockSettingsGroupBox.Controls.Add(this.XrefBlockCountsCheckBox);
            this.BlockSettingsGroupBox.Controls.Add(this.XrefBlocksCheckBox);
            this.BlockSettingsGroupBox.Controls.Add(this.NestedBlocksCheckBox);
            this.BlockSettingsGroupBox.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.BlockSettingsGroupBox.Name = "BlockSettingsGroupBox";
            this.BlockSettingsGroupBox.TabStop = false;
            // 
            // XrefBlockCountsCheckBox
            // 
            resources.ApplyResources(this.XrefBlockCountsCheckBox, "XrefBlockCountsCheckBox");
            this.XrefBlockCountsCheckBox.Name = "XrefBlockCountsCheckBox";
            // 
            // XrefBlocksCheckBox
            // 
            resources.ApplyResources(this.XrefBlocksCheckBox, "XrefBlocksCheckBox");
            this.XrefBlocksCheckBox.Name = "XrefBlocksCheckBox";
            // 
            // NestedBlocksCheckBox
            // 
            resources.ApplyResources(this.NestedBlocksCheckBox, "NestedBlocksCheckBox");
            this.NestedBlocksCheckBox.Name = "NestedBlocksCheckBox";
            // 
            // CountSettingsGroupBox
            // 
            resources.ApplyResources(this.CountSettingsGroupBox, "CountSettingsGroupBox");
            this.CountSettingsGroupBox.Controls.Add(this.EntireDrawingRadioBtn);
            this.CountSettingsGroupBox.Controls.Add(this.ModelSpaceBlocksRadioBtn);
            this.CountSettingsGroupBox.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.CountSettingsGroupBox.Name = "CountSettingsGroupBox";
            this.CountSettingsGroupBox.TabStop = false;
            // 
            // EntireDrawingRadioBtn
            // 
            resources.ApplyResources(this.EntireDrawingRadioBtn, "EntireDrawingRadioBtn");
            this.EntireDrawingRadioBtn.Name = "EntireDrawingRadioBtn";
            this.EntireDrawingRadioBtn.TabStop = true;
            // 
            // ModelSpaceBlocksRadioBtn
            // 
            resources.ApplyResources(this.ModelSpaceBlocksRadioBtn, "ModelSpaceBlocksRadioBtn");
            this.ModelSpaceBlocksRadioBtn.Name = "ModelSpaceBlocksRadioBtn";
            this.ModelSpaceBlocksRadioBtn.TabStop = true;
            // 
            // CancelBtn
            // 
            resources.ApplyResources(this.CancelBtn, "CancelBtn");
            this.CancelBtn.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.CancelBtn.Name = "CancelBtn";
            this.CancelBtn.Click += new System.EventHandler(this.CancelBtn_Click);
            // 
            // HelpBtn
            // 
            resources.ApplyResources(this.HelpBtn, "HelpBtn");
            this.HelpBtn.Name = "HelpBtn";
            this.HelpBtn.Click += new System.EventHandler(this.HelpBtn_Click);
            // 
            // OKBtn
            // 
            resources.ApplyResources(this.OKBtn, "OKBtn");
            this.OKBtn.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.OKBtn.Name = "OKBtn";
            this.OKBtn.Click += new System.EventHandler(this.OKBtn_Click);
            // 
            // AdditionalSettingsDialog
            // 
            resources.ApplyResources(this, "$this");
            this.AcceptButton = this.OKBtn;
            this.CancelButton = this.CancelBtn;
            this.Controls.Add(this.OKBtn);
            this.Controls.Add(this.HelpBtn);
            this.Controls.Add(this.CancelBtn);
            this.Controls.Add(this.CountSettingsGroupBox);
            this.Controls.Add(this.BlockSettingsGroupBox);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.HelpButton = true;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "AdditionalSettingsDialog";
            this.ShowInTaskbar = false;
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide;
            this.EnableDefaultAutoScale(System.Windows.Forms.AutoScaleMode.Dpi, true);
            this.BlockSettingsGroupBox.ResumeLayout(false);
            this.CountSettingsGroupBox.ResumeLayout(false);
            this.ResumeLayout(false);

        }
        #endregion

        /// <summary>
        /// DialogResult is set explicitly even though the button already carries OK; assigning it
        /// closes the modal form.
        /// </summary>
        private void OKBtn_Click(object sender, System.EventArgs e)
        {
            if (m_spData != null)
            {
                // Starting from the current flags keeps any bits this dialog does not show. Each
                // of the four bits is then set with |= or cleared with &= ~.
                Autodesk.AutoCAD.DataExtraction.ExtractFlags flags = m_spData.ExtractFlags;

                // EntireDrawingRadioBtn is never read, because the two radios are exclusive: if
                // model space is not checked, kModelSpaceOnly is cleared. For example, choosing
                // Entire drawing with nothing else checked turns kModelSpaceOnly |
                // kCountXrefBlocks into 0 for these four bits.
                if (ModelSpaceBlocksRadioBtn.Checked)
                    flags |= Autodesk.AutoCAD.DataExtraction.ExtractFlags.kModelSpaceOnly;
                else
                    flags &= ~Autodesk.AutoCAD.DataExtraction.ExtractFlags.kModelSpaceOnly;

                if (NestedBlocksCheckBox.Checked)
                    flags |= Autodesk.AutoCAD.DataExtraction.ExtractFlags.kAllBlockNestLevels;
                else
                    flags &= ~Autodesk.AutoCAD.DataExtraction.ExtractFlags.kAllBlockNestLevels;

                if (XrefBlockCountsCheckBox.Checked)
                    flags |= Autodesk.AutoCAD.DataExtraction.ExtractFlags.kCountXrefBlocks;
                else
                    flags &= ~Autodesk.AutoCAD.DataExtraction.ExtractFlags.kCountXrefBlocks;

                if (XrefBlocksCheckBox.Checked)
                    flags |= Autodesk.AutoCAD.DataExtraction.ExtractFlags.kExtractFromXrefBlocks;
                else
                    flags &= ~Autodesk.AutoCAD.DataExtraction.ExtractFlags.kExtractFromXrefBlocks;

                // Nothing is stored until this single assignment, so Cancel or closing the window
                // leaves the flags unchanged.
                m_spData.ExtractFlags = flags;
            }
            this.DialogResult = System.Windows.Forms.DialogResult.OK;
            return;
        }

        private void CancelBtn_Click(object sender, System.EventArgs e)
        {
            // Closes the form without touching m_spData.
            this.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            return;
        }

        private void HelpBtn_Click(object sender, System.EventArgs e)
        {
            // Opens help through the provider set up in the constructor, which carries the
            // dialog's topic name.
            helpProvider.InvokeHelp();
        }
    }
}
