/*
 * Shows a modal dialog with two checkboxes that read and write the block-extraction flags of a
 * DxExtractionSettings object. The constructor registers help ids and fills the list from either
 * the stored flags or a default set. OK writes the checked states back into those flags and closes
 * with OK. Cancel closes without writing anything. The settings object is held by reference, so
 * changes made on OK land in the caller's object. With null settings the list stays empty and OK
 * only closes the dialog.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Autodesk.AutoCAD.Internal;
using Autodesk.AutoCAD.DataExtraction;
using Autodesk.Windows.Forms;

namespace Autodesk.AutoCAD.AcDxPublishUi;

public class PublishBlockTemplateOptionsDialog : Form
{
    private GroupBox groupBox1;
    private ListView BlkSettingsListView;
    private Button BlkTmplOptsOkButton;
    private Button BlkTmplOptsCancelButton;
    private Button BlkTmplOptsHelpButton;

    private const string HIDC_BLK_TMPL_OPTS_GROUP = "HIDC_BLK_TMPL_OPTS_GROUP";
    private const string HIDC_BLK_TMPL_OPTS_LV = "HIDC_BLK_TMPL_OPTS_LV";
    private const string HIDC_BLK_TMPL_OPTS_OK_BTN = "HIDC_BLK_TMPL_OPTS_OK_BTN";
    private const string HIDC_BLK_TMPL_OPTS_CANCEL_BTN = "HIDC_BLK_TMPL_OPTS_CANCEL_BTN";
    private const string HIDC_BLK_TMPL_OPTS_HELP_BTN = "HIDC_BLK_TMPL_OPTS_HELP_BTN";

    private Container components = null;
    private Autodesk.AutoCAD.Internal.Forms.HelpProvider mHelpProvider;
    private DxExtractionSettings m_DxSettings;

    /// <summary>
    /// With bInit true the checkboxes load from the stored flags; with it false both options start
    /// checked and the stored flags are ignored.
    /// </summary>
    public PublishBlockTemplateOptionsDialog(DxExtractionSettings dxsettings, bool bInit)
    {
        InitializeComponent();

        m_DxSettings = dxsettings;

        mHelpProvider = new Autodesk.AutoCAD.Internal.Forms.HelpProvider();
        mHelpProvider.HelpTopic = "BLOCKTEMPLATEOPTIONSdialog";

        mHelpProvider.Add(groupBox1, HIDC_BLK_TMPL_OPTS_GROUP);
        mHelpProvider.Add(BlkSettingsListView, HIDC_BLK_TMPL_OPTS_LV);
        mHelpProvider.Add(BlkTmplOptsOkButton, HIDC_BLK_TMPL_OPTS_OK_BTN);
        mHelpProvider.Add(BlkTmplOptsCancelButton, HIDC_BLK_TMPL_OPTS_CANCEL_BTN);
        mHelpProvider.Add(BlkTmplOptsHelpButton, HIDC_BLK_TMPL_OPTS_HELP_BTN);

        // Help ids are registered before this check, so help still works when no settings object
        // is given.
        if (dxsettings is null)
            return;

        ExtractFlags eFlags = ExtractFlags.None | ExtractFlags.ExtractNestedBlocks |
                                ExtractFlags.ExtractBlocksInXRefs;
        if (bInit)
            eFlags = m_DxSettings.DrawingDataExtractor.Settings.ExtractFlags;

        // One headerless column spans the client width minus a vertical scrollbar's width.
        BlkSettingsListView.Columns.Add("", BlkSettingsListView.ClientRectangle.Width
                                            - SystemInformation.VerticalScrollBarWidth,
                                            HorizontalAlignment.Left);

        ListViewItem lvItem = new ListViewItem();
        lvItem.Text = LocalResources.GetString("IncludeNestedBlocks");
        // Checked only when the bit is set; OK later finds each item by this same localized text,
        // not by its position.
        lvItem.Checked = (eFlags & ExtractFlags.ExtractNestedBlocks) == ExtractFlags.ExtractNestedBlocks;
        BlkSettingsListView.Items.Add(lvItem);

        lvItem = new ListViewItem();
        lvItem.Text = LocalResources.GetString("IncludeBlocksInXRefs");
        lvItem.Checked = (eFlags & ExtractFlags.ExtractBlocksInXRefs) == ExtractFlags.ExtractBlocksInXRefs;
        BlkSettingsListView.Items.Add(lvItem);
    }

    protected override void Dispose(bool disposing)
    {
        if (disposing)
        {
            if (components is not null)
                components.Dispose();
        }

        base.Dispose(disposing);
    }

    protected override void ScaleControl(SizeF factor, BoundsSpecified specified)
    {
        base.ScaleControl(factor, specified);
        this.OnScaleControl(factor);
    }

    private void InitializeComponent()
    {
        var resources = new System.Resources.ResourceManager(typeof(PublishBlockTemplateOptionsDialog));
        this.groupBox1 = new GroupBox();
        this.BlkSettingsListView = new ListView();
        this.BlkTmplOptsOkButton = new Button();
        this.BlkTmplOptsCancelButton = new Button();
        this.BlkTmplOptsHelpButton = new Button();
        this.groupBox1.SuspendLayout();
        this.SuspendLayout();

        this.groupBox1.AccessibleDescription = (string)resources.GetObject("groupBox1.AccessibleDescription");
        this.groupBox1.AccessibleName = (string)resources.GetObject("groupBox1.AccessibleName");
        this.groupBox1.Anchor = (AnchorStyles)resources.GetObject("groupBox1.Anchor");
        this.groupBox1.BackgroundImage = (Image)resources.GetObject("groupBox1.BackgroundImage");
        this.groupBox1.Controls.AddRange(new Control[] { BlkSettingsListView });
        this.groupBox1.Dock = (DockStyle)resources.GetObject("groupBox1.Dock");
        this.groupBox1.Enabled = (bool)resources.GetObject("groupBox1.Enabled");
        this.groupBox1.FlatStyle = FlatStyle.System;
        this.groupBox1.Font = (Font)resources.GetObject("groupBox1.Font");
        this.groupBox1.ImeMode = (ImeMode)resources.GetObject("groupBox1.ImeMode");
        this.groupBox1.Location = (Point)resources.GetObject("groupBox1.Location");
        this.groupBox1.Name = "groupBox1";
        this.groupBox1.RightToLeft = (RightToLeft)resources.GetObject("groupBox1.RightToLeft");
        this.groupBox1.Size = (Size)resources.GetObject("groupBox1.Size");
        this.groupBox1.TabIndex = (int)resources.GetObject("groupBox1.TabIndex");
        this.groupBox1.TabStop = false;
        this.groupBox1.Text = resources.GetString("groupBox1.Text");
        this.groupBox1.Visible = (bool)resources.GetObject("groupBox1.Visible");

        this.BlkSettingsListView.AccessibleDescription = (string)resources.GetObject("BlkSettingsListView.AccessibleDescription");
        this.BlkSettingsListView.AccessibleName = (string)resources.GetObject("BlkSettingsListView.AccessibleName");
        this.BlkSettingsListView.Alignment = (ListViewAlignment)resources.GetObject("BlkSettingsListView.Alignment");
        this.BlkSettingsListView.Anchor = (AnchorStyles)resources.GetObject("BlkSettingsListView.Anchor");
        this.BlkSettingsListView.BackgroundImage = (Image)resources.GetObject("BlkSettingsListView.BackgroundImage");
        this.BlkSettingsListView.CheckBoxes = true;
        this.BlkSettingsListView.Dock = (DockStyle)resources.GetObject("BlkSettingsListView.Dock");
        this.BlkSettingsListView.Enabled = (bool)resources.GetObject("BlkSettingsListView.Enabled");
        this.BlkSettingsListView.Font = (Font)resources.GetObject("BlkSettingsListView.Font");
        this.BlkSettingsListView.FullRowSelect = true;
        this.BlkSettingsListView.HeaderStyle = ColumnHeaderStyle.None;
        this.BlkSettingsListView.HideSelection = false;
        this.BlkSettingsListView.ImeMode = (ImeMode)resources.GetObject("BlkSettingsListView.ImeMode");
        this.BlkSettingsListView.LabelWrap = (bool)resources.GetObject("BlkSettingsListView.LabelWrap");
        this.BlkSettingsListView.Location = (Point)resources.GetObject("BlkSettingsListView.Location");
        this.BlkSettingsListView.Name = "BlkSettingsListView";
        this.BlkSettingsListView.RightToLeft = (RightToLeft)resources.GetObject("BlkSettingsListView.RightToLeft");
        this.BlkSettingsListView.Size = (Size)resources.GetObject("BlkSettingsListView.Size");
        this.BlkSettingsListView.TabIndex = (int)resources.GetObject("BlkSettingsListView.TabIndex");
        this.BlkSettingsListView.Text = resources.GetString("BlkSettingsListView.Text");
        this.BlkSettingsListView.View = View.Details;
        this.BlkSettingsListView.Visible = (bool)resources.GetObject("BlkSettingsListView.Visible");

        this.BlkTmplOptsOkButton.AccessibleDescription = (string)resources.GetObject("BlkTmplOptsOkButton.AccessibleDescription");
        this.BlkTmplOptsOkButton.AccessibleName = (string)resources.GetObject("BlkTmplOptsOkButton.AccessibleName");
        this.BlkTmplOptsOkButton.Anchor = (AnchorStyles)resources.GetObject("BlkTmplOptsOkButton.Anchor");
        this.BlkTmplOptsOkButton.BackgroundImage = (Image)resources.GetObject("BlkTmplOptsOkButton.BackgroundImage");
        this.BlkTmplOptsOkButton.Dock = (DockStyle)resources.GetObject("BlkTmplOptsOkButton.Dock");
        this.BlkTmplOptsOkButton.Enabled = (bool)resources.GetObject("BlkTmplOptsOkButton.Enabled");
        this.BlkTmplOptsOkButton.FlatStyle = (FlatStyle)resources.GetObject("BlkTmplOptsOkButton.FlatStyle");
        this.BlkTmplOptsOkButton.Font = (Font)resources.GetObject("BlkTmplOptsOkButton.Font");
        this.BlkTmplOptsOkButton.Image = (Image)resources.GetObject("BlkTmplOptsOkButton.Image");
        this.BlkTmplOptsOkButton.ImageAlign = (ContentAlignment)resources.GetObject("BlkTmplOptsOkButton.ImageAlign");
        this.BlkTmplOptsOkButton.ImageIndex = (int)resources.GetObject("BlkTmplOptsOkButton.ImageIndex");
        this.BlkTmplOptsOkButton.ImeMode = (ImeMode)resources.GetObject("BlkTmplOptsOkButton.ImeMode");
        this.BlkTmplOptsOkButton.Location = (Point)resources.GetObject("BlkTmplOptsOkButton.Location");
        this.BlkTmplOptsOkButton.Name = "BlkTmplOptsOkButton";
        this.BlkTmplOptsOkButton.RightToLeft = (RightToLeft)resources.GetObject("BlkTmplOptsOkButton.RightToLeft");
        this.BlkTmplOptsOkButton.Size = (Size)resources.GetObject("BlkTmplOptsOkButton.Size");
        this.BlkTmplOptsOkButton.TabIndex = (int)resources.GetObject("BlkTmplOptsOkButton.TabIndex");
        this.BlkTmplOptsOkButton.Text = resources.GetString("BlkTmplOptsOkButton.Text");
        this.BlkTmplOptsOkButton.TextAlign = (ContentAlignment)resources.GetObject("BlkTmplOptsOkButton.TextAlign");
        this.BlkTmplOptsOkButton.Visible = (bool)resources.GetObject("BlkTmplOptsOkButton.Visible");
        this.BlkTmplOptsOkButton.Click += BlkTmplOptsOkButton_Click;

        this.BlkTmplOptsCancelButton.AccessibleDescription = (string)resources.GetObject("BlkTmplOptsCancelButton.AccessibleDescription");
        this.BlkTmplOptsCancelButton.AccessibleName = (string)resources.GetObject("BlkTmplOptsCancelButton.AccessibleName");
        this.BlkTmplOptsCancelButton.Anchor = (AnchorStyles)resources.GetObject("BlkTmplOptsCancelButton.Anchor");
        this.BlkTmplOptsCancelButton.BackgroundImage = (Image)resources.GetObject("BlkTmplOptsCancelButton.BackgroundImage");
        this.BlkTmplOptsCancelButton.DialogResult = DialogResult.Cancel;
        this.BlkTmplOptsCancelButton.Dock = (DockStyle)resources.GetObject("BlkTmplOptsCancelButton.Dock");
        this.BlkTmplOptsCancelButton.Enabled = (bool)resources.GetObject("BlkTmplOptsCancelButton.Enabled");
        this.BlkTmplOptsCancelButton.FlatStyle = (FlatStyle)resources.GetObject("BlkTmplOptsCancelButton.FlatStyle");
        this.BlkTmplOptsCancelButton.Font = (Font)resources.GetObject("BlkTmplOptsCancelButton.Font");
        this.BlkTmplOptsCancelButton.Image = (Image)resources.GetObject("BlkTmplOptsCancelButton.Image");
        this.BlkTmplOptsCancelButton.ImageAlign = (ContentAlignment)resources.GetObject("BlkTmplOptsCancelButton.ImageAlign");
        this.BlkTmplOptsCancelButton.ImageIndex = (int)resources.GetObject("BlkTmplOptsCancelButton.ImageIndex");
        this.BlkTmplOptsCancelButton.ImeMode = (ImeMode)resources.GetObject("BlkTmplOptsCancelButton.ImeMode");
        this.BlkTmplOptsCancelButton.Location = (Point)resources.GetObject("BlkTmplOptsCancelButton.Location");
        this.BlkTmplOptsCancelButton.Name = "BlkTmplOptsCancelButton";
        this.BlkTmplOptsCancelButton.RightToLeft = (RightToLeft)resources.GetObject("BlkTmplOptsCancelButton.RightToLeft");
        this.BlkTmplOptsCancelButton.Size = (Size)resources.GetObject("BlkTmplOptsCancelButton.Size");
        this.BlkTmplOptsCancelButton.TabIndex = (int)resources.GetObject("BlkTmplOptsCancelButton.TabIndex");
        this.BlkTmplOptsCancelButton.Text = resources.GetString("BlkTmplOptsCancelButton.Text");
        this.BlkTmplOptsCancelButton.TextAlign = (ContentAlignment)resources.GetObject("BlkTmplOptsCancelButton.TextAlign");
        this.BlkTmplOptsCancelButton.Visible = (bool)resources.GetObject("BlkTmplOptsCancelButton.Visible");

        this.BlkTmplOptsHelpButton.AccessibleDescription = (string)resources.GetObject("BlkTmplOptsHelpButton.AccessibleDescription");
        this.BlkTmplOptsHelpButton.AccessibleName = (string)resources.GetObject("BlkTmplOptsHelpButton.AccessibleName");
        this.BlkTmplOptsHelpButton.Anchor = (AnchorStyles)resources.GetObject("BlkTmplOptsHelpButton.Anchor");
        this.BlkTmplOptsHelpButton.BackgroundImage = (Image)resources.GetObject("BlkTmplOptsHelpButton.BackgroundImage");
        this.BlkTmplOptsHelpButton.Dock = (DockStyle)resources.GetObject("BlkTmplOptsHelpButton.Dock");
        this.BlkTmplOptsHelpButton.Enabled = (bool)resources.GetObject("BlkTmplOptsHelpButton.Enabled");
        this.BlkTmplOptsHelpButton.FlatStyle = (FlatStyle)resources.GetObject("BlkTmplOptsHelpButton.FlatStyle");
        this.BlkTmplOptsHelpButton.Font = (Font)resources.GetObject("BlkTmplOptsHelpButton.Font");
        this.BlkTmplOptsHelpButton.Image = (Image)resources.GetObject("BlkTmplOptsHelpButton.Image");
        this.BlkTmplOptsHelpButton.ImageAlign = (ContentAlignment)resources.GetObject("BlkTmplOptsHelpButton.ImageAlign");
        this.BlkTmplOptsHelpButton.ImageIndex = (int)resources.GetObject("BlkTmplOptsHelpButton.ImageIndex");
        this.BlkTmplOptsHelpButton.ImeMode = (ImeMode)resources.GetObject("BlkTmplOptsHelpButton.ImeMode");
        this.BlkTmplOptsHelpButton.Location = (Point)resources.GetObject("BlkTmplOptsHelpButton.Location");
        this.BlkTmplOptsHelpButton.Name = "BlkTmplOptsHelpButton";
        this.BlkTmplOptsHelpButton.RightToLeft = (RightToLeft)resources.GetObject("BlkTmplOptsHelpButton.RightToLeft");
        this.BlkTmplOptsHelpButton.Size = (Size)resources.GetObject("BlkTmplOptsHelpButton.Size");
        this.BlkTmplOptsHelpButton.TabIndex = (int)resources.GetObject("BlkTmplOptsHelpButton.TabIndex");
        this.BlkTmplOptsHelpButton.Text = resources.GetString("BlkTmplOptsHelpButton.Text");
        this.BlkTmplOptsHelpButton.TextAlign = (ContentAlignment)resources.GetObject("BlkTmplOptsHelpButton.TextAlign");
        this.BlkTmplOptsHelpButton.Visible = (bool)resources.GetObject("BlkTmplOptsHelpButton.Visible");
        this.BlkTmplOptsHelpButton.Click += BlkTmplOptsHelpButton_Click;

        this.AcceptButton = this.BlkTmplOptsOkButton;
        this.AccessibleDescription = (string)resources.GetObject("$this.AccessibleDescription");
        this.AccessibleName = (string)resources.GetObject("$this.AccessibleName");
        this.Anchor = (AnchorStyles)resources.GetObject("$this.Anchor");
        this.AutoScroll = (bool)resources.GetObject("$this.AutoScroll");
        this.AutoScrollMargin = (Size)resources.GetObject("$this.AutoScrollMargin");
        this.AutoScrollMinSize = (Size)resources.GetObject("$this.AutoScrollMinSize");
        this.BackgroundImage = (Image)resources.GetObject("$this.BackgroundImage");
        this.CancelButton = this.BlkTmplOptsCancelButton;
        this.ClientSize = (Size)resources.GetObject("$this.ClientSize");
        this.Controls.AddRange(new Control[] { BlkTmplOptsHelpButton, BlkTmplOptsCancelButton, BlkTmplOptsOkButton, groupBox1 });
        this.Dock = (DockStyle)resources.GetObject("$this.Dock");
        this.Enabled = (bool)resources.GetObject("$this.Enabled");
        this.Font = (Font)resources.GetObject("$this.Font");
        this.HelpButton = true;
        this.Icon = (Icon)resources.GetObject("$this.Icon");
        this.ImeMode = (ImeMode)resources.GetObject("$this.ImeMode");
        this.Location = (Point)resources.GetObject("$this.Location");
        this.MaximizeBox = false;
        this.MaximumSize = (Size)resources.GetObject("$this.MaximumSize");
        this.MinimizeBox = false;
        this.MinimumSize = (Size)resources.GetObject("$this.MinimumSize");
        this.Name = "PublishBlockTemplateOptionsDialog";
        this.RightToLeft = (RightToLeft)resources.GetObject("$this.RightToLeft");
        this.ShowInTaskbar = false;
        this.StartPosition = (FormStartPosition)resources.GetObject("$this.StartPosition");
        this.Text = resources.GetString("$this.Text");
        this.Visible = (bool)resources.GetObject("$this.Visible");
        this.EnableDefaultAutoScale(AutoScaleMode.Dpi, true);

        this.groupBox1.ResumeLayout(false);
        this.ResumeLayout(false);
    }

    /// <summary>
    /// Starts from the stored flags so bits other than the two shown survive. Each item is matched
    /// to its option by ordinal comparison with the localized label, then its bit is set or
    /// cleared. Example: stored flags with only nested blocks set, nested unchecked and XRefs
    /// checked, end with only blocks-in-XRefs set.
    /// </summary>
    private void BlkTmplOptsOkButton_Click(object sender, EventArgs e)
    {
        if (m_DxSettings is not null)
        {
            ExtractFlags eFlags = m_DxSettings.DrawingDataExtractor.Settings.ExtractFlags;

            foreach (ListViewItem lvItem in BlkSettingsListView.Items)
            {
                if (string.Compare(lvItem.Text, LocalResources.GetString("IncludeNestedBlocks"), StringComparison.Ordinal) == 0)
                {
                    if (lvItem.Checked)
                        eFlags |= ExtractFlags.ExtractNestedBlocks;
                    else
                        eFlags &= ~ExtractFlags.ExtractNestedBlocks;
                }

                if (string.Compare(lvItem.Text, LocalResources.GetString("IncludeBlocksInXRefs"), StringComparison.Ordinal) == 0)
                {
                    if (lvItem.Checked)
                        eFlags |= ExtractFlags.ExtractBlocksInXRefs;
                    else
                        eFlags &= ~ExtractFlags.ExtractBlocksInXRefs;
                }
            }

            m_DxSettings.DrawingDataExtractor.Settings.ExtractFlags = eFlags;
        }

        // Setting DialogResult closes the modal form; Cancel needs no handler because its
        // DialogResult is set in InitializeComponent.
        DialogResult = DialogResult.OK;
    }

    private void BlkTmplOptsHelpButton_Click(object sender, EventArgs e)
    {
        mHelpProvider.InvokeHelp();
    }
}
