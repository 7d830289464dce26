/*
 * Dialog for editing one scale entry of ScaleListForm. It is prefilled from ScaleListForm's static
 * name, paper and drawing lists at ScaleListForm.editIndex. On OK it validates the input and
 * leaves the result in outString, outNum and outDenom for the caller to read after the form
 * closes. Cancel and Escape reset those three fields to empty and zero before closing. The
 * editIndex value must point at a valid entry before the constructor runs.
 */
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Internal;
using Autodesk.AutoCAD.Runtime;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Resources;
using System.Windows.Forms;
using Autodesk.Windows.Forms;

namespace Autodesk.AutoCAD.ScaleList
{
    public class ScaleListEdit : Form
    {
        private Button okButton;
        private Label equalsLabel;
        private Button AddCancelButton;

        private string mbox1;
        private string mbox3;

        /// <summary>
        /// Results of the dialog. After a successful OK they hold the processed name and positive
        /// paper and drawing values. After cancel they hold "" and 0.0.
        /// </summary>
        public string outString;
        public double outNum;
        public double outDenom;
        private TextBox PaperUnitsTextBox;
        private TextBox DrawingUnitsTextBox;
        private GroupBox ScaleNameGroup;
        private GroupBox ScalePropertiesGroup;
        private Label DrawingLabel;
        private Label PaperLabel;
        private Label NameLabel;
        private TextBox ScaleNameTextBox;
        private Button Help;

        /// <summary>
        /// Required designer variable.
        /// </summary>
        private Container components = null;

        /// <summary>
        /// When bDisableScalePropertiesGroup is true, only the two unit boxes are locked, so the
        /// name can still be changed. If editIndex is outside any of the three lists, the indexing
        /// here throws.
        /// </summary>
        public ScaleListEdit(bool bDisableScalePropertiesGroup)
        {
            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();

            // Load string resources
            ResourceManager res = new ResourceManager(typeof(ScaleListStrings));
            mbox1 = res.GetString("$this." + nameof(mbox1));
            mbox3 = res.GetString("$this." + nameof(mbox3));

            outString = "";
            outNum = 0.0;
            outDenom = 0.0;

            ScaleNameTextBox.Text = ScaleListForm.mScaleStrList[ScaleListForm.editIndex];
            // The values are written with the invariant culture, so the decimal separator is '.'
            // whatever the user's locale is; ok_click parses this text back with
            // Converter.StringToDistance.
            PaperUnitsTextBox.Text = ScaleListForm.mScaleNumList[ScaleListForm.editIndex].ToString(CultureInfo.InvariantCulture);
            DrawingUnitsTextBox.Text = ScaleListForm.mScaleDenomList[ScaleListForm.editIndex].ToString(CultureInfo.InvariantCulture);

            PaperLabel.Text = ScaleListForm.statusLabels[2];
            DrawingLabel.Text = ScaleListForm.statusLabels[5];

            if (bDisableScalePropertiesGroup)
            {
                PaperUnitsTextBox.Enabled = false;
                DrawingUnitsTextBox.Enabled = false;
            }
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        protected override void ScaleControl(System.Drawing.SizeF factor, System.Windows.Forms.BoundsSpecified specified)
        {
            base.ScaleControl(factor, specified);
            ContainerExtensions.OnScaleControl(this, factor);
        }

        #region Windows Form Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            ResourceManager res = new ResourceManager(typeof(ScaleListEdit));
            this.PaperUnitsTextBox = new TextBox();
            this.DrawingUnitsTextBox = new TextBox();
            this.ScaleNameGroup = new GroupBox();
            this.ScaleNameTextBox = new TextBox();
            this.NameLabel = new Label();
            this.ScalePropertiesGroup = new GroupBox();
            this.equalsLabel = new Label();
            this.DrawingLabel = new Label();
            this.PaperLabel = new Label();
            this.Help = new Button();
            this.AddCancelButton = new Button();
            this.okButton = new Button();
            ScaleNameGroup.SuspendLayout();
            ScalePropertiesGroup.SuspendLayout();
            SuspendLayout();
            // 
            // PaperUnitsTextBox
            // 
            this.PaperUnitsTextBox.AccessibleDescription = ((string)(res.GetObject("PaperUnitsTextBox.AccessibleDescription")));
            this.PaperUnitsTextBox.AccessibleName = ((string)(res.GetObject("PaperUnitsTextBox.AccessibleName")));
            this.PaperUnitsTextBox.Anchor = ((AnchorStyles)(res.GetObject("PaperUnitsTextBox.Anchor")));
            this.PaperUnitsTextBox.AutoSize = ((bool)(res.GetObject("PaperUnitsTextBox.AutoSize")));
            this.PaperUnitsTextBox.BackgroundImage = ((Image)(res.GetObject("PaperUnitsTextBox.BackgroundImage")));
            this.PaperUnitsTextBox.Dock = ((DockStyle)(res.GetObject("PaperUnitsTextBox.Dock")));
            this.PaperUnitsTextBox.Enabled = ((bool)(res.GetObject("PaperUnitsTextBox.Enabled")));
            this.PaperUnitsTextBox.Font = ((Font)(res.GetObject("PaperUnitsTextBox.Font")));
            this.PaperUnitsTextBox.ImeMode = ((ImeMode)(res.GetObject("PaperUnitsTextBox.ImeMode")));
            this.PaperUnitsTextBox.Location = ((Point)(res.GetObject("PaperUnitsTextBox.Location")));
            this.PaperUnitsTextBox.MaxLength = ((int)(res.GetObject("PaperUnitsTextBox.MaxLength")));
            this.PaperUnitsTextBox.Multiline = ((bool)(res.GetObject("PaperUnitsTextBox.Multiline")));
            this.PaperUnitsTextBox.Name = "PaperUnitsTextBox";
            this.PaperUnitsTextBox.PasswordChar = ((char)(res.GetObject("PaperUnitsTextBox.PasswordChar")));
            this.PaperUnitsTextBox.RightToLeft = ((RightToLeft)(res.GetObject("PaperUnitsTextBox.RightToLeft")));
            this.PaperUnitsTextBox.ScrollBars = ((ScrollBars)(res.GetObject("PaperUnitsTextBox.ScrollBars")));
            this.PaperUnitsTextBox.Size = ((Size)(res.GetObject("PaperUnitsTextBox.Size")));
            this.PaperUnitsTextBox.TabIndex = ((int)(res.GetObject("PaperUnitsTextBox.TabIndex")));
            this.PaperUnitsTextBox.Text = (string)res.GetObject("PaperUnitsTextBox.Text");
            this.PaperUnitsTextBox.TextAlign = ((HorizontalAlignment)(res.GetObject("PaperUnitsTextBox.TextAlign")));
            this.PaperUnitsTextBox.Visible = ((bool)(res.GetObject("PaperUnitsTextBox.Visible")));
            this.PaperUnitsTextBox.WordWrap = ((bool)(res.GetObject("PaperUnitsTextBox.WordWrap")));
            this.PaperUnitsTextBox.KeyDown += OnKeyDown;
            // 
            // DrawingUnitsTextBox
            // 
            this.DrawingUnitsTextBox.AccessibleDescription = ((string)(res.GetObject("DrawingUnitsTextBox.AccessibleDescription")));
            this.DrawingUnitsTextBox.AccessibleName = ((string)(res.GetObject("DrawingUnitsTextBox.AccessibleName")));
            this.DrawingUnitsTextBox.Anchor = ((AnchorStyles)(res.GetObject("DrawingUnitsTextBox.Anchor")));
            this.DrawingUnitsTextBox.AutoSize = ((bool)(res.GetObject("DrawingUnitsTextBox.AutoSize")));
            this.DrawingUnitsTextBox.BackgroundImage = ((Image)(res.GetObject("DrawingUnitsTextBox.BackgroundImage")));
            this.DrawingUnitsTextBox.Dock = ((DockStyle)(res.GetObject("DrawingUnitsTextBox.Dock")));
            this.DrawingUnitsTextBox.Enabled = ((bool)(res.GetObject("DrawingUnitsTextBox.Enabled")));
            this.DrawingUnitsTextBox.Font = ((Font)(res.GetObject("DrawingUnitsTextBox.Font")));
            this.DrawingUnitsTextBox.ImeMode = ((ImeMode)(res.GetObject("DrawingUnitsTextBox.ImeMode")));
            this.DrawingUnitsTextBox.Location = ((Point)(res.GetObject("DrawingUnitsTextBox.Location")));
            this.DrawingUnitsTextBox.MaxLength = ((int)(res.GetObject("DrawingUnitsTextBox.MaxLength")));
            this.DrawingUnitsTextBox.Multiline = ((bool)(res.GetObject("DrawingUnitsTextBox.Multiline")));
            this.DrawingUnitsTextBox.Name = "DrawingUnitsTextBox";
            this.DrawingUnitsTextBox.PasswordChar = ((char)(res.GetObject("DrawingUnitsTextBox.PasswordChar")));
            this.DrawingUnitsTextBox.RightToLeft = ((RightToLeft)(res.GetObject("DrawingUnitsTextBox.RightToLeft")));
            this.DrawingUnitsTextBox.ScrollBars = ((ScrollBars)(res.GetObject("DrawingUnitsTextBox.ScrollBars")));
            this.DrawingUnitsTextBox.Size = ((Size)(res.GetObject("DrawingUnitsTextBox.Size")));
            this.DrawingUnitsTextBox.TabIndex = ((int)(res.GetObject("DrawingUnitsTextBox.TabIndex")));
            this.DrawingUnitsTextBox.Text = (string)res.GetObject("DrawingUnitsTextBox.Text");
            this.DrawingUnitsTextBox.TextAlign = ((HorizontalAlignment)(res.GetObject("DrawingUnitsTextBox.TextAlign")));
            this.DrawingUnitsTextBox.Visible = ((bool)(res.GetObject("DrawingUnitsTextBox.Visible")));
            this.DrawingUnitsTextBox.WordWrap = ((bool)(res.GetObject("DrawingUnitsTextBox.WordWrap")));
            this.DrawingUnitsTextBox.KeyDown += OnKeyDown;
            // 
            // ScaleNameGroup
            // 
            this.ScaleNameGroup.AccessibleDescription = ((string)(res.GetObject("ScaleNameGroup.AccessibleDescription")));
            this.ScaleNameGroup.AccessibleName = ((string)(res.GetObject("ScaleNameGroup.AccessibleName")));
            this.ScaleNameGroup.Anchor = ((AnchorStyles)(res.GetObject("ScaleNameGroup.Anchor")));
            this.ScaleNameGroup.BackgroundImage = ((Image)(res.GetObject("ScaleNameGroup.BackgroundImage")));
            this.ScaleNameGroup.Controls.AddRange(new Control[] {
                                    this.ScaleNameTextBox,
                                    this.NameLabel});
            this.ScaleNameGroup.Dock = ((DockStyle)(res.GetObject("ScaleNameGroup.Dock")));
            this.ScaleNameGroup.Enabled = ((bool)(res.GetObject("ScaleNameGroup.Enabled")));
            this.ScaleNameGroup.FlatStyle = FlatStyle.System;
            this.ScaleNameGroup.Font = ((Font)(res.GetObject("ScaleNameGroup.Font")));
            this.ScaleNameGroup.ImeMode = ((ImeMode)(res.GetObject("ScaleNameGroup.ImeMode")));
            this.ScaleNameGroup.Location = ((Point)(res.GetObject("ScaleNameGroup.Location")));
            this.ScaleNameGroup.Name = "ScaleNameGroup";
            this.ScaleNameGroup.RightToLeft = ((RightToLeft)(res.GetObject("ScaleNameGroup.RightToLeft")));
            this.ScaleNameGroup.Size = ((Size)(res.GetObject("ScaleNameGroup.Size")));
            this.ScaleNameGroup.TabIndex = ((int)(res.GetObject("ScaleNameGroup.TabIndex")));
            this.ScaleNameGroup.TabStop = false;
            this.ScaleNameGroup.Text = (string)res.GetObject("ScaleNameGroup.Text");
            this.ScaleNameGroup.Visible = ((bool)(res.GetObject("ScaleNameGroup.Visible")));
            // 
            // ScaleNameTextBox
            // 
            this.ScaleNameTextBox.AccessibleDescription = ((string)(res.GetObject("ScaleNameTextBox.AccessibleDescription")));
            this.ScaleNameTextBox.AccessibleName = ((string)(res.GetObject("ScaleNameTextBox.AccessibleName")));
            this.ScaleNameTextBox.Anchor = ((AnchorStyles)(res.GetObject("ScaleNameTextBox.Anchor")));
            this.ScaleNameTextBox.AutoSize = ((bool)(res.GetObject("ScaleNameTextBox.AutoSize")));
            this.ScaleNameTextBox.BackgroundImage = ((Image)(res.GetObject("ScaleNameTextBox.BackgroundImage")));
            this.ScaleNameTextBox.Dock = ((DockStyle)(res.GetObject("ScaleNameTextBox.Dock")));
            this.ScaleNameTextBox.Enabled = ((bool)(res.GetObject("ScaleNameTextBox.Enabled")));
            this.ScaleNameTextBox.Font = ((Font)(res.GetObject("ScaleNameTextBox.Font")));
            this.ScaleNameTextBox.ImeMode = ((ImeMode)(res.GetObject("ScaleNameTextBox.ImeMode")));
            this.ScaleNameTextBox.Location = ((Point)(res.GetObject("ScaleNameTextBox.Location")));
            this.ScaleNameTextBox.MaxLength = ((int)(res.GetObject("ScaleNameTextBox.MaxLength")));
            this.ScaleNameTextBox.Multiline = ((bool)(res.GetObject("ScaleNameTextBox.Multiline")));
            this.ScaleNameTextBox.Name = "ScaleNameTextBox";
            this.ScaleNameTextBox.PasswordChar = ((char)(res.GetObject("ScaleNameTextBox.PasswordChar")));
            this.ScaleNameTextBox.RightToLeft = ((RightToLeft)(res.GetObject("ScaleNameTextBox.RightToLeft")));
            this.ScaleNameTextBox.ScrollBars = ((ScrollBars)(res.GetObject("ScaleNameTextBox.ScrollBars")));
            this.ScaleNameTextBox.Size = ((Size)(res.GetObject("ScaleNameTextBox.Size")));
            this.ScaleNameTextBox.TabIndex = ((int)(res.GetObject("ScaleNameTextBox.TabIndex")));
            this.ScaleNameTextBox.Text = (string)res.GetObject("ScaleNameTextBox.Text");
            this.ScaleNameTextBox.TextAlign = ((HorizontalAlignment)(res.GetObject("ScaleNameTextBox.TextAlign")));
            this.ScaleNameTextBox.Visible = ((bool)(res.GetObject("ScaleNameTextBox.Visible")));
            this.ScaleNameTextBox.WordWrap = ((bool)(res.GetObject("ScaleNameTextBox.WordWrap")));
            this.ScaleNameTextBox.KeyDown += OnKeyDown;
            // 
            // NameLabel
            // 
            this.NameLabel.AccessibleDescription = ((string)(res.GetObject("NameLabel.AccessibleDescription")));
            this.NameLabel.AccessibleName = ((string)(res.GetObject("NameLabel.AccessibleName")));
            this.NameLabel.Anchor = ((AnchorStyles)(res.GetObject("NameLabel.Anchor")));
            this.NameLabel.AutoSize = ((bool)(res.GetObject("NameLabel.AutoSize")));
            this.NameLabel.Dock = ((DockStyle)(res.GetObject("NameLabel.Dock")));
            this.NameLabel.Enabled = ((bool)(res.GetObject("NameLabel.Enabled")));
            this.NameLabel.FlatStyle = FlatStyle.System;
            this.NameLabel.Font = ((Font)(res.GetObject("NameLabel.Font")));
            this.NameLabel.Image = ((Image)(res.GetObject("NameLabel.Image")));
            this.NameLabel.ImageAlign = ((ContentAlignment)(res.GetObject("NameLabel.ImageAlign")));
            this.NameLabel.ImageIndex = ((int)(res.GetObject("NameLabel.ImageIndex")));
            this.NameLabel.ImeMode = ((ImeMode)(res.GetObject("NameLabel.ImeMode")));
            this.NameLabel.Location = ((Point)(res.GetObject("NameLabel.Location")));
            this.NameLabel.Name = "NameLabel";
            this.NameLabel.RightToLeft = ((RightToLeft)(res.GetObject("NameLabel.RightToLeft")));
            this.NameLabel.Size = ((Size)(res.GetObject("NameLabel.Size")));
            this.NameLabel.TabIndex = ((int)(res.GetObject("NameLabel.TabIndex")));
            this.NameLabel.Text = (string)res.GetObject("NameLabel.Text");
            this.NameLabel.TextAlign = ((ContentAlignment)(res.GetObject("NameLabel.TextAlign")));
            this.NameLabel.Visible = ((bool)(res.GetObject("NameLabel.Visible")));
            // 
            // ScalePropertiesGroup
            // 
            this.ScalePropertiesGroup.AccessibleDescription = ((string)(res.GetObject("ScalePropertiesGroup.AccessibleDescription")));
            this.ScalePropertiesGroup.AccessibleName = ((string)(res.GetObject("ScalePropertiesGroup.AccessibleName")));
            this.ScalePropertiesGroup.Anchor = ((AnchorStyles)(res.GetObject("ScalePropertiesGroup.Anchor")));
            this.ScalePropertiesGroup.BackgroundImage = ((Image)(res.GetObject("ScalePropertiesGroup.BackgroundImage")));
            this.ScalePropertiesGroup.Controls.AddRange(new Control[] {
                                    this.equalsLabel,
                                    this.DrawingLabel,
                                    this.PaperLabel,
                                    this.DrawingUnitsTextBox,
                                    this.PaperUnitsTextBox});
            this.ScalePropertiesGroup.Dock = ((DockStyle)(res.GetObject("ScalePropertiesGroup.Dock")));
            this.ScalePropertiesGroup.Enabled = ((bool)(res.GetObject("ScalePropertiesGroup.Enabled")));
            this.ScalePropertiesGroup.FlatStyle = FlatStyle.System;
            this.ScalePropertiesGroup.Font = ((Font)(res.GetObject("ScalePropertiesGroup.Font")));
            this.ScalePropertiesGroup.ImeMode = ((ImeMode)(res.GetObject("ScalePropertiesGroup.ImeMode")));
            this.ScalePropertiesGroup.Location = ((Point)(res.GetObject("ScalePropertiesGroup.Location")));
            this.ScalePropertiesGroup.Name = "ScalePropertiesGroup";
            this.ScalePropertiesGroup.RightToLeft = ((RightToLeft)(res.GetObject("ScalePropertiesGroup.RightToLeft")));
            this.ScalePropertiesGroup.Size = ((Size)(res.GetObject("ScalePropertiesGroup.Size")));
            this.ScalePropertiesGroup.TabIndex = ((int)(res.GetObject("ScalePropertiesGroup.TabIndex")));
            this.ScalePropertiesGroup.TabStop = false;
            this.ScalePropertiesGroup.Text = (string)res.GetObject("ScalePropertiesGroup.Text");
            this.ScalePropertiesGroup.Visible = ((bool)(res.GetObject("ScalePropertiesGroup.Visible")));
            // 
            // equalsLabel
            // 
            this.equalsLabel.AccessibleDescription = ((string)(res.GetObject("equalsLabel.AccessibleDescription")));
            this.equalsLabel.AccessibleName = ((string)(res.GetObject("equalsLabel.AccessibleName")));
            this.equalsLabel.Anchor = ((AnchorStyles)(res.GetObject("equalsLabel.Anchor")));
            this.equalsLabel.AutoSize = ((bool)(res.GetObject("equalsLabel.AutoSize")));
            this.equalsLabel.Dock = ((DockStyle)(res.GetObject("equalsLabel.Dock")));
            this.equalsLabel.Enabled = ((bool)(res.GetObject("equalsLabel.Enabled")));
            this.equalsLabel.FlatStyle = FlatStyle.System;
            this.equalsLabel.Font = ((Font)(res.GetObject("equalsLabel.Font")));
            this.equalsLabel.Image = ((Image)(res.GetObject("equalsLabel.Image")));
            this.equalsLabel.ImageAlign = ((ContentAlignment)(res.GetObject("equalsLabel.ImageAlign")));
            this.equalsLabel.ImageIndex = ((int)(res.GetObject("equalsLabel.ImageIndex")));
            this.equalsLabel.ImeMode = ((ImeMode)(res.GetObject("equalsLabel.ImeMode")));
            this.equalsLabel.Location = ((Point)(res.GetObject("equalsLabel.Location")));
            this.equalsLabel.Name = "equalsLabel";
            this.equalsLabel.RightToLeft = ((RightToLeft)(res.GetObject("equalsLabel.RightToLeft")));
            this.equalsLabel.Size = ((Size)(res.GetObject("equalsLabel.Size")));
            this.equalsLabel.TabIndex = ((int)(res.GetObject("equalsLabel.TabIndex")));
            this.equalsLabel.Text = (string)res.GetObject("equalsLabel.Text");
            this.equalsLabel.TextAlign = ((ContentAlignment)(res.GetObject("equalsLabel.TextAlign")));
            this.equalsLabel.Visible = ((bool)(res.GetObject("equalsLabel.Visible")));
            // 
            // DrawingLabel
            // 
            this.DrawingLabel.AccessibleDescription = ((string)(res.GetObject("DrawingLabel.AccessibleDescription")));
            this.DrawingLabel.AccessibleName = ((string)(res.GetObject("DrawingLabel.AccessibleName")));
            this.DrawingLabel.Anchor = ((AnchorStyles)(res.GetObject("DrawingLabel.Anchor")));
            this.DrawingLabel.AutoSize = ((bool)(res.GetObject("DrawingLabel.AutoSize")));
            this.DrawingLabel.Dock = ((DockStyle)(res.GetObject("DrawingLabel.Dock")));
            this.DrawingLabel.Enabled = ((bool)(res.GetObject("DrawingLabel.Enabled")));
            this.DrawingLabel.FlatStyle = FlatStyle.System;
            this.DrawingLabel.Font = ((Font)(res.GetObject("DrawingLabel.Font")));
            this.DrawingLabel.Image = ((Image)(res.GetObject("DrawingLabel.Image")));
            this.DrawingLabel.ImageAlign = ((ContentAlignment)(res.GetObject("DrawingLabel.ImageAlign")));
            this.DrawingLabel.ImageIndex = ((int)(res.GetObject("DrawingLabel.ImageIndex")));
            this.DrawingLabel.ImeMode = ((ImeMode)(res.GetObject("DrawingLabel.ImeMode")));
            this.DrawingLabel.Location = ((Point)(res.GetObject("DrawingLabel.Location")));
            this.DrawingLabel.Name = "DrawingLabel";
            this.DrawingLabel.RightToLeft = ((RightToLeft)(res.GetObject("DrawingLabel.RightToLeft")));
            this.DrawingLabel.Size = ((Size)(res.GetObject("DrawingLabel.Size")));
            this.DrawingLabel.TabIndex = ((int)(res.GetObject("DrawingLabel.TabIndex")));
            this.DrawingLabel.Text = (string)res.GetObject("DrawingLabel.Text");
            this.DrawingLabel.TextAlign = ((ContentAlignment)(res.GetObject("DrawingLabel.TextAlign")));
            this.DrawingLabel.Visible = ((bool)(res.GetObject("DrawingLabel.Visible")));
            // 
            // PaperLabel
            // 
            this.PaperLabel.AccessibleDescription = ((string)(res.GetObject("PaperLabel.AccessibleDescription")));
            this.PaperLabel.AccessibleName = ((string)(res.GetObject("PaperLabel.AccessibleName")));
            this.PaperLabel.Anchor = ((AnchorStyles)(res.GetObject("PaperLabel.Anchor")));
            this.PaperLabel.AutoSize = ((bool)(res.GetObject("PaperLabel.AutoSize")));
            this.PaperLabel.Dock = ((DockStyle)(res.GetObject("PaperLabel.Dock")));
            this.PaperLabel.Enabled = ((bool)(res.GetObject("PaperLabel.Enabled")));
            this.PaperLabel.FlatStyle = FlatStyle.System;
            this.PaperLabel.Font = ((Font)(res.GetObject("PaperLabel.Font")));
            this.PaperLabel.Image = ((Image)(res.GetObject("PaperLabel.Image")));
            this.PaperLabel.ImageAlign = ((ContentAlignment)(res.GetObject("PaperLabel.ImageAlign")));
            this.PaperLabel.ImageIndex = ((int)(res.GetObject("PaperLabel.ImageIndex")));
            this.PaperLabel.ImeMode = ((ImeMode)(res.GetObject("PaperLabel.ImeMode")));
            this.PaperLabel.Location = ((Point)(res.GetObject("PaperLabel.Location")));
            this.PaperLabel.Name = "PaperLabel";
            this.PaperLabel.RightToLeft = ((RightToLeft)(res.GetObject("PaperLabel.RightToLeft")));
            this.PaperLabel.Size = ((Size)(res.GetObject("PaperLabel.Size")));
            this.PaperLabel.TabIndex = ((int)(res.GetObject("PaperLabel.TabIndex")));
            this.PaperLabel.Text = (string)res.GetObject("PaperLabel.Text");
            this.PaperLabel.TextAlign = ((ContentAlignment)(res.GetObject("PaperLabel.TextAlign")));
            this.PaperLabel.Visible = ((bool)(res.GetObject("PaperLabel.Visible")));
            // 
            // Help
            // 
            this.Help.AccessibleDescription = ((string)(res.GetObject("Help.AccessibleDescription")));
            this.Help.AccessibleName = ((string)(res.GetObject("Help.AccessibleName")));
            this.Help.Anchor = ((AnchorStyles)(res.GetObject("Help.Anchor")));
            this.Help.BackgroundImage = ((Image)(res.GetObject("Help.BackgroundImage")));
            this.Help.Dock = ((DockStyle)(res.GetObject("Help.Dock")));
            this.Help.Enabled = ((bool)(res.GetObject("Help.Enabled")));
            this.Help.FlatStyle = ((FlatStyle)(res.GetObject("Help.FlatStyle")));
            this.Help.Font = ((Font)(res.GetObject("Help.Font")));
            this.Help.Image = ((Image)(res.GetObject("Help.Image")));
            this.Help.ImageAlign = ((ContentAlignment)(res.GetObject("Help.ImageAlign")));
            this.Help.ImageIndex = ((int)(res.GetObject("Help.ImageIndex")));
            this.Help.ImeMode = ((ImeMode)(res.GetObject("Help.ImeMode")));
            this.Help.Location = ((Point)(res.GetObject("Help.Location")));
            this.Help.Name = "Help";
            this.Help.RightToLeft = ((RightToLeft)(res.GetObject("Help.RightToLeft")));
            this.Help.Size = ((Size)(res.GetObject("Help.Size")));
            this.Help.TabIndex = ((int)(res.GetObject("Help.TabIndex")));
            this.Help.Text = (string)res.GetObject("Help.Text");
            this.Help.TextAlign = ((ContentAlignment)(res.GetObject("Help.TextAlign")));
            this.Help.Visible = ((bool)(res.GetObject("Help.Visible")));
            this.Help.Click += OnHelp;
            this.Help.KeyDown += OnKeyDown;
            // 
            // AddCancelButton
            // 
            this.AddCancelButton.AccessibleDescription = ((string)(res.GetObject("AddCancelButton.AccessibleDescription")));
            this.AddCancelButton.AccessibleName = ((string)(res.GetObject("AddCancelButton.AccessibleName")));
            this.AddCancelButton.Anchor = ((AnchorStyles)(res.GetObject("AddCancelButton.Anchor")));
            this.AddCancelButton.BackgroundImage = ((Image)(res.GetObject("AddCancelButton.BackgroundImage")));
            this.AddCancelButton.Dock = ((DockStyle)(res.GetObject("AddCancelButton.Dock")));
            this.AddCancelButton.Enabled = ((bool)(res.GetObject("AddCancelButton.Enabled")));
            this.AddCancelButton.FlatStyle = ((FlatStyle)(res.GetObject("AddCancelButton.FlatStyle")));
            this.AddCancelButton.Font = ((Font)(res.GetObject("AddCancelButton.Font")));
            this.AddCancelButton.Image = ((Image)(res.GetObject("AddCancelButton.Image")));
            this.AddCancelButton.ImageAlign = ((ContentAlignment)(res.GetObject("AddCancelButton.ImageAlign")));
            this.AddCancelButton.ImageIndex = ((int)(res.GetObject("AddCancelButton.ImageIndex")));
            this.AddCancelButton.ImeMode = ((ImeMode)(res.GetObject("AddCancelButton.ImeMode")));
            this.AddCancelButton.Location = ((Point)(res.GetObject("AddCancelButton.Location")));
            this.AddCancelButton.Name = "AddCancelButton";
            this.AddCancelButton.RightToLeft = ((RightToLeft)(res.GetObject("AddCancelButton.RightToLeft")));
            this.AddCancelButton.Size = ((Size)(res.GetObject("AddCancelButton.Size")));
            this.AddCancelButton.TabIndex = ((int)(res.GetObject("AddCancelButton.TabIndex")));
            this.AddCancelButton.Text = (string)res.GetObject("AddCancelButton.Text");
            this.AddCancelButton.TextAlign = ((ContentAlignment)(res.GetObject("AddCancelButton.TextAlign")));
            this.AddCancelButton.Visible = ((bool)(res.GetObject("AddCancelButton.Visible")));
            this.AddCancelButton.Click += cancelClick;
            this.AddCancelButton.KeyDown += OnKeyDown;
            // 
            // okButton
            // 
            this.okButton.AccessibleDescription = ((string)(res.GetObject("okButton.AccessibleDescription")));
            this.okButton.AccessibleName = ((string)(res.GetObject("okButton.AccessibleName")));
            this.okButton.Anchor = ((AnchorStyles)(res.GetObject("okButton.Anchor")));
            this.okButton.BackgroundImage = ((Image)(res.GetObject("okButton.BackgroundImage")));
            this.okButton.Dock = ((DockStyle)(res.GetObject("okButton.Dock")));
            this.okButton.Enabled = ((bool)(res.GetObject("okButton.Enabled")));
            this.okButton.FlatStyle = ((FlatStyle)(res.GetObject("okButton.FlatStyle")));
            this.okButton.Font = ((Font)(res.GetObject("okButton.Font")));
            this.okButton.Image = ((Image)(res.GetObject("okButton.Image")));
            this.okButton.ImageAlign = ((ContentAlignment)(res.GetObject("okButton.ImageAlign")));
            this.okButton.ImageIndex = ((int)(res.GetObject("okButton.ImageIndex")));
            this.okButton.ImeMode = ((ImeMode)(res.GetObject("okButton.ImeMode")));
            this.okButton.Location = ((Point)(res.GetObject("okButton.Location")));
            this.okButton.Name = "okButton";
            this.okButton.RightToLeft = ((RightToLeft)(res.GetObject("okButton.RightToLeft")));
            this.okButton.Size = ((Size)(res.GetObject("okButton.Size")));
            this.okButton.TabIndex = ((int)(res.GetObject("okButton.TabIndex")));
            this.okButton.Text = (string)res.GetObject("okButton.Text");
            this.okButton.TextAlign = ((ContentAlignment)(res.GetObject("okButton.TextAlign")));
            this.okButton.Visible = ((bool)(res.GetObject("okButton.Visible")));
            this.okButton.Click += ok_click;
            this.okButton.KeyDown += OnKeyDown;
            // 
            // ScaleListEdit
            // 
            this.AcceptButton = okButton;
            this.AccessibleDescription = ((string)(res.GetObject("$this.AccessibleDescription")));
            this.AccessibleName = ((string)(res.GetObject("$this.AccessibleName")));
            this.Anchor = ((AnchorStyles)(res.GetObject("$this.Anchor")));
            this.AutoScroll = ((bool)(res.GetObject("$this.AutoScroll")));
            this.AutoScrollMargin = ((Size)(res.GetObject("$this.AutoScrollMargin")));
            this.AutoScrollMinSize = ((Size)(res.GetObject("$this.AutoScrollMinSize")));
            this.BackgroundImage = ((Image)(res.GetObject("$this.BackgroundImage")));
            this.ClientSize = ((Size)(res.GetObject("$this.ClientSize")));
            this.Controls.AddRange(new Control[] {
                                    this.okButton,
                                    this.AddCancelButton,
                                    this.Help,
                                    this.ScaleNameGroup,
                                    this.ScalePropertiesGroup});
            this.Dock = ((DockStyle)(res.GetObject("$this.Dock")));
            this.Enabled = ((bool)(res.GetObject("$this.Enabled")));
            this.Font = ((Font)(res.GetObject("$this.Font")));
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.Icon = ((Icon)(res.GetObject("$this.Icon")));
            this.ImeMode = ((ImeMode)(res.GetObject("$this.ImeMode")));
            this.Location = ((Point)(res.GetObject("$this.Location")));
            this.MaximizeBox = false;
            this.MaximumSize = ((Size)(res.GetObject("$this.MaximumSize")));
            this.MinimizeBox = false;
            this.MinimumSize = ((Size)(res.GetObject("$this.MinimumSize")));
            this.Name = "ScaleListEdit";
            this.RightToLeft = ((RightToLeft)(res.GetObject("$this.RightToLeft")));
            this.ShowInTaskbar = false;
            this.SizeGripStyle = SizeGripStyle.Hide;
            this.StartPosition = ((FormStartPosition)(res.GetObject("$this.StartPosition")));
            this.Text = (string)res.GetObject("$this.Text");
            this.EnableDefaultAutoScale(AutoScaleMode.Dpi, true);
            this.Visible = ((bool)(res.GetObject("$this.Visible")));
            KeyDown += OnKeyDown;
            ScaleNameGroup.ResumeLayout(false);
            ScalePropertiesGroup.ResumeLayout(false);
            ResumeLayout(false);
        }
        #endregion

        private void ok_click(object sender, EventArgs e)
        {
            // The trimmed name is assigned to a temporary DBText and read back, so the stored name
            // is whatever TextString returns for it. The empty check below runs on that returned
            // value, not on the raw input.
            outString = ScaleNameTextBox.Text.Trim();
            DBText dbTemp = new DBText();
            dbTemp.TextString = outString;
            outString = dbTemp.TextString;
            if (outString.Length < 1)
            {
                // Name field empty.
                MessageBox.Show(mbox1, HostApplicationServices.Current.Product);
                ScaleNameTextBox.Focus();
                return;
            }

            // AT THIS POINT, WE PERFORM A CONVERT TO ACCEPT FRACTIONS
            // TRY EACH DISTANCE FORMAT IN TURN UNTIL ONE GIVES A POSITIVE VALUE
            outNum = outDenom = -1;     // Use an invalid number to init conversions.
            // Each format is tried in enum order from Scientific through Fractional. A format that
            // throws or gives a value of zero or less is skipped, and the first positive result
            // wins. If every format fails for a text such as "abc", outNum keeps the -1 set above.
            DistanceUnitFormat format = DistanceUnitFormat.Scientific;
            for (; format <= DistanceUnitFormat.Fractional; format++)
            {
                try
                {
                    outNum = Converter.StringToDistance(PaperUnitsTextBox.Text, format);
                }
                catch (System.Exception) { }

                if (outNum > 0)
                    break;
            }
            // The first loop left format advanced, so it is reset here to give the drawing field
            // the same full sequence.
            format = DistanceUnitFormat.Scientific;
            for (; format <= DistanceUnitFormat.Fractional; format++)
            {
                try
                {
                    outDenom = Converter.StringToDistance(DrawingUnitsTextBox.Text, format);
                }
                catch (System.Exception) { }

                if (outDenom > 0)
                    break;
            }

            // The fuzzyZero checks also reject positive values that fuzzyZero counts as zero, not
            // just values of zero or less. The dialog stays open with focus on the paper field.
            if (outNum <= 0 || outDenom <= 0 || ScaleListForm.fuzzyZero(outNum) || ScaleListForm.fuzzyZero(outDenom))
            {
                // Invalid things in one of the fields.
                MessageBox.Show(mbox3, HostApplicationServices.Current.Product);
                PaperUnitsTextBox.Focus();
                return;
            }

            // The scale is checked against ScaleListForm.IsExistingScale; on a match the message
            // includes the name and the dialog stays open for correction.
            if (ScaleListForm.IsExistingScale(outString, outNum, outDenom))
            {
                // Duplicate scale definition.
                MessageBox.Show(ResourceUtil.FormatByLocale(typeof(ScaleListStrings), "scaleAlreadyExists", outString),
                                HostApplicationServices.Current.Product);
                ScaleNameTextBox.Focus();
                return;
            }

            // The form closes only on this path, so a closed form with a non-empty outString
            // carries validated values.
            Close();
        }

        private void cancelClick(object sender, EventArgs e)
        {
            outString = "";
            outNum = 0.0;
            outDenom = 0.0;
            Close();
        }

        /// <summary>
        /// The form and every text box and button route KeyDown here, so Escape and F1 work
        /// whichever control has focus.
        /// </summary>
        private void OnKeyDown(object sender, KeyEventArgs e)
        {
            switch (e.KeyCode)
            {
                case Keys.Escape:
                    // Escape goes through the same reset as the Cancel button, so the outputs are
                    // cleared before closing.
                    cancelClick(sender, e);
                    break;

                case Keys.F1:
                    OnHelp(sender, e);
                    break;
            }
        }

        private void OnHelp(object sender, EventArgs e)
        {
            Autodesk.AutoCAD.ApplicationServices.Application.InvokeHelp(null, "EditScaleDialog");
        }
    }
}
