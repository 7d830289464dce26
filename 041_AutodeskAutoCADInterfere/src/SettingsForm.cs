/*
 * Provides a settings dialog for interference display: the highlight color, the visual style for
 * the interfering objects, the visual style for the viewport, and whether pairs or the
 * interference itself are highlighted. The constructor builds the designer controls first. It then
 * creates the color picker by hand and configures it from LocalResources, fills both visual-style
 * lists from the current database, and registers a help ID for each control. Load shows the stored
 * color and highlight mode. OK writes the chosen values back to the current database and to the
 * owning application inside one transaction. Cancel relies on its DialogResult and writes nothing.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using Autodesk.AutoCAD.Internal;
using Autodesk.AutoCAD.DatabaseServices;
using System.Resources;
using System.ComponentModel;
using Autodesk.AutoCAD.Internal.Forms;
using Autodesk.AutoCAD.Colors;

namespace Autodesk.AutoCAD.Interfere
{
	/// <summary>
	/// Summary description for SettingsForm.
	/// </summary>
	internal class SettingsForm : Form
	{
		// Help support
		private const string HIDC_INTERFERESETTINGS_COLOR_COMBOBOX="HIDC_INTERFERESETTINGS_COLOR_COMBOBOX";
		/// <summary>
		/// Each ID is passed to settingsHelpProvider.Add together with its matching control at the
		/// end of the constructor.
		/// </summary>
		private const string HIDC_INTERFERESETTINGS_OBJECTSVISUALSTYLE_COMBOBOX="HIDC_INTERFERESETTINGS_OBJECTSVISUALSTYLE_COMBOBOX";
		private const string HIDC_INTERFERESETTINGS_VIEWPORTVISUALSTYLE_COMBOBOX="HIDC_INTERFERESETTINGS_VIEWPORTVISUALSTYLE_COMBOBOX";
		private const string HIDC_INTERFERESETTINGS_CANCEL_BUTTON="HIDC_INTERFERESETTINGS_CANCEL_BUTTON";
		private const string HIDC_INTERFERESETTINGS_OK_BUTTON="HIDC_INTERFERESETTINGS_OK_BUTTON";
		private const string HIDC_INTERFERESETTINGS_HIGHLIGHTPAIR_RADIOBUTTON="HIDC_INTERFERESETTINGS_HIGHLIGHTPAIR_RADIOBUTTON";
		private const string HIDC_INTERFERESETTINGS_HELP_BUTTON="HIDC_INTERFERESETTINGS_HELP_BUTTON";
		private const string HIDC_INTERFERESETTINGS_HIGHLIGHTINTERFERENCE_RADIOBUTTON="HIDC_INTERFERESETTINGS_HIGHLIGHTINTERFERENCE_RADIOBUTTON";

		#region Windows Form Designer generated code
		private System.Windows.Forms.GroupBox groupBoxInterferenceObjects;
		private System.Windows.Forms.Button buttonHelp;
		private System.Windows.Forms.Button buttonCancel;
		private System.Windows.Forms.Button buttonOK;
		private System.Windows.Forms.GroupBox groupBoxViewport;
		private System.Windows.Forms.Label labelViewportVisualStyle;
		private System.Windows.Forms.ComboBox comboBoxViewportVisualStyle;
		private System.Windows.Forms.ComboBox comboBoxObjectsVisualStyle;
		private System.Windows.Forms.Label labelObjectsVisualStyle;
		private System.Windows.Forms.Panel panelTop;
		private System.Windows.Forms.Panel panelBottom;
		/// <summary>
		/// InitializeComponent does not create this control; the constructor does.
		/// </summary>
		private Autodesk.AutoCAD.Internal.TrueColorPicker interfereColorPicker;
		private Autodesk.AutoCAD.Internal.Forms.HelpProvider settingsHelpProvider;
		/// <summary>
		/// This object's HighlightPairs is read in SettingsForm_Load to set the radio buttons and
		/// written in buttonOK_Click.
		/// </summary>
		private InterfereApplication thisApp;
		private System.Windows.Forms.Label labelColor;
		private System.Windows.Forms.RadioButton radioButtonHighlightPair;
		private System.Windows.Forms.RadioButton radioButtonHighlightInterference;
		/// <summary>
		/// The picker is created after InitializeComponent because it is added to
		/// groupBoxInterferenceObjects, which only exists once that call has run.
		/// </summary>
		internal SettingsForm(InterfereApplication theApp)
		{
			thisApp = theApp;

			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			// Every picker property, except Name, comes from LocalResources rather than the form's
			// ComponentResourceManager, so those keys must exist in that resource set.
			interfereColorPicker = new TrueColorPicker();
			this.groupBoxInterferenceObjects.Controls.Add(this.interfereColorPicker);
			//Resources start
			interfereColorPicker.AccessibleDescription = LocalResources.GetString("interfereColorPicker.AccessibleDescription");
			interfereColorPicker.AccessibleName = LocalResources.GetString("interfereColorPicker.AccessibleName");
			interfereColorPicker.Anchor = (AnchorStyles) LocalResources.GetObject("interfereColorPicker.Anchor");
			interfereColorPicker.BackgroundImage = (Image) LocalResources.GetObject("interfereColorPicker.BackgroundImage");
			interfereColorPicker.Dock = (DockStyle) LocalResources.GetObject("interfereColorPicker.Dock");
			interfereColorPicker.Enabled = (bool) LocalResources.GetObject("interfereColorPicker.Enabled");
			interfereColorPicker.Font = (Font) LocalResources.GetObject("interfereColorPicker.Font");
			interfereColorPicker.ImeMode = (ImeMode) LocalResources.GetObject("interfereColorPicker.ImeMode");
			interfereColorPicker.Location = (Point) LocalResources.GetObject("interfereColorPicker.Location");
			interfereColorPicker.Name = "interfereColorPicker";
			interfereColorPicker.RightToLeft = (RightToLeft) LocalResources.GetObject("interfereColorPicker.RightToLeft");
			interfereColorPicker.Size = (Size) LocalResources.GetObject("interfereColorPicker.Size");
			interfereColorPicker.TabIndex = (int) LocalResources.GetObject("interfereColorPicker.TabIndex");
			interfereColorPicker.Text = LocalResources.GetString("interfereColorPicker.Text");
			interfereColorPicker.Visible = (bool) LocalResources.GetObject("interfereColorPicker.Visible");
			//Resources end

			// Made ComboBoxes the same height as the ColorPicker
			comboBoxViewportVisualStyle.Height = this.interfereColorPicker.Height;
			// The combo heights are copied after the resource Size has been applied to the picker,
			// so both lists match its final height.
			comboBoxObjectsVisualStyle.Height = this.interfereColorPicker.Height;

			// add any available VS from DB
			PopulateComboBoxes();

			//
			// Initialize Help
			//
			this.settingsHelpProvider = new Autodesk.AutoCAD.Internal.Forms.HelpProvider();
			// HelpTopic also serves as the target of the Help button.
			this.settingsHelpProvider.HelpPrefix = "INTF";
			this.settingsHelpProvider.HelpTopic = "InterferenceSettingsDialog";
			this.settingsHelpProvider.Add(this.interfereColorPicker,SettingsForm.HIDC_INTERFERESETTINGS_COLOR_COMBOBOX);
			this.settingsHelpProvider.Add(this.comboBoxObjectsVisualStyle,SettingsForm.HIDC_INTERFERESETTINGS_OBJECTSVISUALSTYLE_COMBOBOX);
			this.settingsHelpProvider.Add(this.comboBoxViewportVisualStyle,SettingsForm.HIDC_INTERFERESETTINGS_VIEWPORTVISUALSTYLE_COMBOBOX);
			this.settingsHelpProvider.Add(this.buttonCancel,SettingsForm.HIDC_INTERFERESETTINGS_CANCEL_BUTTON);
			this.settingsHelpProvider.Add(this.buttonOK,SettingsForm.HIDC_INTERFERESETTINGS_OK_BUTTON);
			this.settingsHelpProvider.Add(this.buttonHelp,SettingsForm.HIDC_INTERFERESETTINGS_HELP_BUTTON);
			this.settingsHelpProvider.Add(this.radioButtonHighlightInterference,SettingsForm.HIDC_INTERFERESETTINGS_HIGHLIGHTINTERFERENCE_RADIOBUTTON);
			this.settingsHelpProvider.Add(this.radioButtonHighlightPair,SettingsForm.HIDC_INTERFERESETTINGS_HIGHLIGHTPAIR_RADIOBUTTON);
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			base.Dispose( disposing );
		}
		#endregion
		/// <summary>
		/// Both combo boxes get the same filtered list, in the same order, holding only the names
		/// that Utils.Is3dVisualStyle accepts. The stored ObjectIds are then turned into names.
		/// Setting Text on a DropDownList box selects the entry with that name, and buttonOK_Click
		/// later reads that entry back as SelectedItem.
		/// </summary>
		private void PopulateComboBoxes()
		{
			foreach(string curVS in Util.curDb().GetVisualStyleList())
			{
				if (Utils.Is3dVisualStyle(curVS))
				{
					// Add to ComboBoxes
					comboBoxObjectsVisualStyle.Items.Add(curVS);
					comboBoxViewportVisualStyle.Items.Add(curVS);
				}
			}

			comboBoxObjectsVisualStyle.Text = Utils.visualStyleName(Util.curDb().Interfereobjvs);
			comboBoxViewportVisualStyle.Text = Utils.visualStyleName(Util.curDb().Interferevpvs);
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(Autodesk.AutoCAD.Interfere.SettingsForm));
			this.panelTop = new System.Windows.Forms.Panel();
			this.groupBoxInterferenceObjects = new System.Windows.Forms.GroupBox();
			this.radioButtonHighlightInterference = new System.Windows.Forms.RadioButton();
			this.radioButtonHighlightPair = new System.Windows.Forms.RadioButton();
			this.labelColor = new System.Windows.Forms.Label();
			this.labelObjectsVisualStyle = new System.Windows.Forms.Label();
			this.comboBoxObjectsVisualStyle = new System.Windows.Forms.ComboBox();
			this.panelBottom = new System.Windows.Forms.Panel();
			this.buttonHelp = new System.Windows.Forms.Button();
			this.buttonCancel = new System.Windows.Forms.Button();
			this.buttonOK = new System.Windows.Forms.Button();
			this.groupBoxViewport = new System.Windows.Forms.GroupBox();
			this.comboBoxViewportVisualStyle = new System.Windows.Forms.ComboBox();
			this.labelViewportVisualStyle = new System.Windows.Forms.Label();
			this.panelTop.SuspendLayout();
			this.groupBoxInterferenceObjects.SuspendLayout();
			this.panelBottom.SuspendLayout();
			this.groupBoxViewport.SuspendLayout();
			this.SuspendLayout();
			this.panelTop.Controls.Add(this.groupBoxInterferenceObjects);
			resources.ApplyResources(this.panelTop, "panelTop");
			this.panelTop.Name = "panelTop";
			this.groupBoxInterferenceObjects.Controls.Add(this.radioButtonHighlightInterference);
			this.groupBoxInterferenceObjects.Controls.Add(this.radioButtonHighlightPair);
			this.groupBoxInterferenceObjects.Controls.Add(this.labelColor);
			this.groupBoxInterferenceObjects.Controls.Add(this.labelObjectsVisualStyle);
			this.groupBoxInterferenceObjects.Controls.Add(this.comboBoxObjectsVisualStyle);
			resources.ApplyResources(this.groupBoxInterferenceObjects, "groupBoxInterferenceObjects");
			this.groupBoxInterferenceObjects.Name = "groupBoxInterferenceObjects";
			this.groupBoxInterferenceObjects.TabStop = false;
			resources.ApplyResources(this.radioButtonHighlightInterference, "radioButtonHighlightInterference");
			this.radioButtonHighlightInterference.Name = "radioButtonHighlightInterference";
			this.radioButtonHighlightInterference.UseVisualStyleBackColor = true;
			this.radioButtonHighlightPair.Checked = true;
			resources.ApplyResources(this.radioButtonHighlightPair, "radioButtonHighlightPair");
			this.radioButtonHighlightPair.Name = "radioButtonHighlightPair";
			this.radioButtonHighlightPair.TabStop = true;
			this.radioButtonHighlightPair.UseVisualStyleBackColor = true;
			resources.ApplyResources(this.labelColor, "labelColor");
			this.labelColor.Name = "labelColor";
			this.labelColor.GotFocus += new System.EventHandler(this.labelColor_GotFocus);
			resources.ApplyResources(this.labelObjectsVisualStyle, "labelObjectsVisualStyle");
			this.labelObjectsVisualStyle.Name = "labelObjectsVisualStyle";
			this.comboBoxObjectsVisualStyle.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend;
			this.comboBoxObjectsVisualStyle.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems;
			this.comboBoxObjectsVisualStyle.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			resources.ApplyResources(this.comboBoxObjectsVisualStyle, "comboBoxObjectsVisualStyle");
			this.comboBoxObjectsVisualStyle.Name = "comboBoxObjectsVisualStyle";
			this.panelBottom.Controls.Add(this.buttonHelp);
			this.panelBottom.Controls.Add(this.buttonCancel);
			this.panelBottom.Controls.Add(this.buttonOK);
			this.panelBottom.Controls.Add(this.groupBoxViewport);
			resources.ApplyResources(this.panelBottom, "panelBottom");
			this.panelBottom.Name = "panelBottom";
			resources.ApplyResources(this.buttonHelp, "buttonHelp");
			this.buttonHelp.Name = "buttonHelp";
			this.buttonHelp.Click += new System.EventHandler(this.buttonHelp_Click);
			this.buttonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			resources.ApplyResources(this.buttonCancel, "buttonCancel");
			this.buttonCancel.Name = "buttonCancel";
			resources.ApplyResources(this.buttonOK, "buttonOK");
			this.buttonOK.Name = "buttonOK";
			this.buttonOK.Click += new System.EventHandler(this.buttonOK_Click);
			this.groupBoxViewport.Controls.Add(this.comboBoxViewportVisualStyle);
			this.groupBoxViewport.Controls.Add(this.labelViewportVisualStyle);
			resources.ApplyResources(this.groupBoxViewport, "groupBoxViewport");
			this.groupBoxViewport.Name = "groupBoxViewport";
			this.groupBoxViewport.TabStop = false;
			this.comboBoxViewportVisualStyle.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend;
			this.comboBoxViewportVisualStyle.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems;
			this.comboBoxViewportVisualStyle.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			resources.ApplyResources(this.comboBoxViewportVisualStyle, "comboBoxViewportVisualStyle");
			this.comboBoxViewportVisualStyle.Name = "comboBoxViewportVisualStyle";
			resources.ApplyResources(this.labelViewportVisualStyle, "labelViewportVisualStyle");
			this.labelViewportVisualStyle.Name = "labelViewportVisualStyle";
			this.AcceptButton = this.buttonOK;
			resources.ApplyResources(this, "$this");
			this.CancelButton = this.buttonCancel;
			this.Controls.Add(this.panelBottom);
			this.Controls.Add(this.panelTop);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "SettingsForm";
			this.ShowInTaskbar = false;
			this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide;
			this.Load += new System.EventHandler(this.SettingsForm_Load);
			this.panelTop.ResumeLayout(false);
			this.groupBoxInterferenceObjects.ResumeLayout(false);
			this.panelBottom.ResumeLayout(false);
			this.groupBoxViewport.ResumeLayout(false);
			this.ResumeLayout(false);
		}
		#endregion

		/// <summary>
		/// Moves focus from the label to the picker, so reaching the label through the keyboard
		/// lands on the control it describes.
		/// </summary>
		private void labelColor_GotFocus(object sender, System.EventArgs e)
		{
			interfereColorPicker.Focus();
		}

		private void interfereColorPicker_HandleCreated(object sender, System.EventArgs e)
		{
			interfereColorPicker.SetCurrentByColor(Util.curDb().Interferecolor);
		}

		/// <summary>
		/// Each setting is written only when a value is present. A null picker color or an empty
		/// combo selection leaves the database value unchanged. Commit and Close sit in finally, so
		/// they run even if a step throws. For example, if the viewport style lookup throws, the
		/// color and object style already assigned are still committed and the form closes before
		/// the exception propagates.
		/// </summary>
		private void buttonOK_Click(object sender, System.EventArgs e)
		{
			using(Autodesk.AutoCAD.DatabaseServices.Transaction mTr =
				Util.curDb().TransactionManager.StartTransaction())
			{
				try
				{
					// Set selected color
					Autodesk.AutoCAD.Colors.Color selColor = interfereColorPicker.GetCurrentItemColor();
					if(selColor != null)
						Util.curDb().Interferecolor = selColor;

					// Set selected VS for objects
					if(comboBoxObjectsVisualStyle.SelectedItem != null)
					{
						// Utils.visualStyleId is the reverse of the Utils.visualStyleName call in
						// PopulateComboBoxes; it maps the chosen name back to its ObjectId.
						ObjectId selId = Utils.visualStyleId(comboBoxObjectsVisualStyle.SelectedItem.ToString());
						Util.curDb().Interfereobjvs = selId;
					}

					// Set selected VS for viewport
					if(comboBoxViewportVisualStyle.SelectedItem != null)
					{
						ObjectId selId = Utils.visualStyleId(comboBoxViewportVisualStyle.SelectedItem.ToString());
						Util.curDb().Interferevpvs = selId;
					}

					// Highlight pairs?
					thisApp.HighlightPairs = this.radioButtonHighlightPair.Checked;
				}
				finally
				{
					mTr.Commit();
					this.Close();
				}
			}
		}

		private void buttonHelp_Click(object sender, System.EventArgs e)
		{
			// Opens the dialog-level topic rather than one of the per-control IDs.
			this.settingsHelpProvider.InvokeHelp(this.settingsHelpProvider.HelpTopic);
		}

		/// <summary>
		/// Keeps the picker's current width and restores only the height from the resource Size.
		/// For example, a runtime width of 150 and a resource Size of (120,21) give (150,21). The
		/// interference radio button is set explicitly as the complement of the pair button, so
		/// exactly one of them ends up checked, whatever the designer default was.
		/// </summary>
		private void SettingsForm_Load(object sender, System.EventArgs e)
		{
			// Resize bug fix
			Size CPSize = (Size) LocalResources.GetObject("interfereColorPicker.Size");
			CPSize.Width = this.interfereColorPicker.Width;
			this.interfereColorPicker.Size = CPSize;

			interfereColorPicker.SetCurrentByColor(Util.curDb().Interferecolor);
			this.radioButtonHighlightPair.Checked = thisApp.HighlightPairs;
			this.radioButtonHighlightInterference.Checked = !this.radioButtonHighlightPair.Checked;
		}
	}
}
