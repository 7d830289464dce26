/*
 * Lets the user pick one of the current drawing's table styles and the title, header and data cell
 * styles, and shows the choice in a live preview table. The constructor reads the drawing's table
 * style dictionary through GetTableStyles and fills the style list. OnParentChanged loads the
 * controls from the shared TStylePanelData, and TryNext or TryPrevious write them back through
 * DoDataExchange. UpdateControls refills the cell style lists and sets the radio button states for
 * the selected style, and SetPreviewTableFormat paints the preview rows. Two flags set the order
 * of these calls: _bLoaded keeps UpdateControls idle until Load, and _firstUpdated keeps the
 * preview unpainted and lets default choices apply until the first update finishes.
 */
namespace Autodesk.AutoCAD.DataExtractionWizard
{

public class TableStylePanel : WizardPanelWithNavigation
{
	// The user-set table style
	private Autodesk.AutoCAD.Internal.TableStylePreview stylePreview;
	/// <summary>
	/// Holds one DxTableStyleInfo per entry of the table style dictionary, in dictionary order, and
	/// is cleared and rebuilt by each GetTableStyles call.
	/// </summary>
	private System.Collections.ArrayList _arTableStyles;
	/// <summary>
	/// Set only in the Load handler. Until then UpdateControls returns at once, because the preview
	/// table has not been initialized.
	/// </summary>
	private bool _bLoaded;
	/// <summary>
	/// While false, SetPreviewTableFormat does nothing and UpdateControls applies its default radio
	/// button and check box values. The Load handler and the browse handler set it true in their
	/// finally blocks; the browse handler first sets it false so the defaults are reapplied after
	/// the dialog.
	/// </summary>
	private bool _firstUpdated;
	/// <summary>
	/// Panel state shared with the wizard's data. DoDataExchange reads and writes its
	/// OutputSettings.
	/// </summary>
	private TStylePanelData _styleData;
	/// <summary>
	/// InitializeComponent must run first, because the preview control takes its location and size
	/// from previewPictureBox, which it creates.
	/// </summary>
	public TableStylePanel(WizardManager wManager, string name, string previous, string next, bool finish) :
		base(wManager, name, previous, next, finish)
	{
		InitializeComponent();
		Autodesk.Windows.Forms.ImageListExtensions.EnableAutoScale(imageList1, this);
		_styleData = wizardManager.DataExtractionManager.WizardData.TStylePanelData;

		stylePreview = new Autodesk.AutoCAD.Internal.TableStylePreview();
		Controls.Add(stylePreview);
		System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(Commands));
		stylePreview.AccessibleDescription = resources.GetString("stylePreview.AccessibleDescription");
		stylePreview.AccessibleName = resources.GetString("stylePreview.AccessibleName");
		stylePreview.Anchor = (System.Windows.Forms.AnchorStyles)resources.GetObject("stylePreview.Anchor");
		stylePreview.BackgroundImage = (System.Drawing.Image)resources.GetObject("stylePreview.BackgroundImage");
		stylePreview.Location = this.previewPictureBox.Location;
		stylePreview.Name = "stylePreview";
		stylePreview.Size = this.previewPictureBox.Size;
		stylePreview.TabStop = false;
		stylePreview.TitleText = LocalResources.GetString("stylePreview.TitleText");
		stylePreview.HeaderText = LocalResources.GetString("stylePreview.HeaderText");
		stylePreview.DataText = LocalResources.GetString("stylePreview.DataText");

		_arTableStyles = new System.Collections.ArrayList();
		// The list comes from whatever database ExtractionManager.CurDb returns at construction
		// time.
		Autodesk.AutoCAD.DatabaseServices.Database db = ExtractionManager.CurDb();
		GetTableStyles(db);
		foreach (DxTableStyleInfo tsi in _arTableStyles)
		{
			this.styleComboBox.Items.Add(tsi);
			// Preselects the drawing's current table style by ObjectId; if no entry matches, no
			// item is selected.
			if (tsi.ObjectId == db.Tablestyle)
			{
				this.styleComboBox.SelectedItem = tsi;
			}
		}
	}

	/** Scale the control.
		* @param factor the scale factor
		* @param specified the bounds to scale
		*/
	protected override void ScaleControl(System.Drawing.SizeF factor, System.Windows.Forms.BoundsSpecified specified)
	{
		base.ScaleControl(factor, specified);
		Autodesk.Windows.Forms.ContainerExtensions.OnScaleControl(this, factor);
	}

	/** override EnableNavigateNext */
	public override bool EnableNavigateNext
	{
		get
		{
			// Next stays enabled whatever the state of the controls.
			return true;
		}
	}

	/** override TryNext */
	public override bool TryNext()
	{
		// Only proceed to next panel if table style exchange is successful
		if (!DoDataExchange(true))
			return false;

		// DoDataExchange as shown always returns true, so this check never blocks navigation; the
		// same holds for TryPrevious.
		return true;
	}

	/** override TryPrevious */
	public override bool TryPrevious()
	{
		// Only proceed to previous panel if table style exchange is successful
		if (!DoDataExchange(true))
			return false;

		return true;
	}

	/// <summary>
	/// DoDataExchange
	/// </summary>
	private bool DoDataExchange(bool bSave)
	{
		// With bSave false, the controls are loaded from OutputSettings; with true, the controls
		// are copied back into OutputSettings.
		if (!bSave)
		{
			// Refresh from PanelData.
			foreach (DxTableStyleInfo tsi in this.styleComboBox.Items) {
				// Matches by ObjectId. If the saved style is no longer in the list, the current
				// selection is kept.
				if (tsi.ObjectId == _styleData.OutputSettings.TableStyleId) {
					this.styleComboBox.SelectedItem = tsi;
					break;
				}
			}
			// Do not use the table if it has no template
			using (var tableStyleObj = new Autodesk.AutoCAD.DataExtraction.ReadOnlyTransaction(ExtractionManager.CurDb())) {
				// get the style
				DxTableStyleInfo tsi = (DxTableStyleInfo)this.styleComboBox.SelectedItem;
				// get the out put data
				Autodesk.AutoCAD.DatabaseServices.TableStyle ts = (Autodesk.AutoCAD.DatabaseServices.TableStyle)tableStyleObj.GetObject(tsi.ObjectId);
				// no template Id
				if (!ts.Template.IsValid) {
					// use manual mode
					this.useTableStyleradioButton.Checked = false;
					// A style with no valid template cannot drive the table, so manual setup is
					// forced and also written back to the settings, which lets the lines after the
					// using block show it.
					this.useTableStyleradioButton.Enabled = false;
					this.manualSetupradioButton.Checked = true;
					this.manualSetupradioButton.Enabled = true;
					_styleData.OutputSettings.ManuallySetupTable = true;
				}
			}
			this.useTableStyleradioButton.Checked = !_styleData.OutputSettings.ManuallySetupTable;
			this.manualSetupradioButton.Checked = _styleData.OutputSettings.ManuallySetupTable;
			titleTextBox.Text = _styleData.OutputSettings.TableTitle;
			// An empty title shows the localized default in gray as a placeholder; the save branch
			// turns that placeholder back into an empty string.
			if (titleTextBox.Text.Length == 0)
			{
				titleTextBox.Text = LocalResources.GetString("DefaultTableTitle");
				titleTextBox.ForeColor = System.Drawing.SystemColors.GrayText;
			}
			else
			{
				titleTextBox.ForeColor = System.Drawing.SystemColors.WindowText;
			}
			titleStyleComboBox.SelectedItem = _styleData.OutputSettings.TitleCellStyle;
			headerStyleComboBox.SelectedItem = _styleData.OutputSettings.HeaderCellStyle;
			cellStyleComboBox.SelectedItem = _styleData.OutputSettings.DataCellStyle;
			useProNamecheckBox.Checked = _styleData.OutputSettings.UsePropertyNameAsColumnHeader;
		}
		else
		{
			// Casts SelectedItem, so an item must be selected before saving.
			_styleData.OutputSettings.TableStyleName = ((DxTableStyleInfo)this.styleComboBox.SelectedItem).Text;
			_styleData.OutputSettings.TableStyleId = ((DxTableStyleInfo)this.styleComboBox.SelectedItem).ObjectId;
			_styleData.OutputSettings.ManuallySetupTable = !this.useTableStyleradioButton.Checked;
			// Uses an ordinal compare: a title exactly equal to the default text is stored as "",
			// and any other text, even one differing only in case, is stored as typed.
			_styleData.OutputSettings.TableTitle = ((0 == string.Compare(titleTextBox.Text, LocalResources.GetString("DefaultTableTitle"), System.StringComparison.Ordinal))? "" : titleTextBox.Text);
			// Stores the displayed text, which is the translated name produced by
			// TranslateReservedString in UpdateControls.
			_styleData.OutputSettings.TitleCellStyle = titleStyleComboBox.Text;
			_styleData.OutputSettings.HeaderCellStyle = headerStyleComboBox.Text;
			_styleData.OutputSettings.DataCellStyle = cellStyleComboBox.Text;
			_styleData.OutputSettings.UsePropertyNameAsColumnHeader = useProNamecheckBox.Checked;
		}
		return true;
	}
	/// <summary>
	/// Rebuilds _arTableStyles from the database's table style dictionary inside a read-only
	/// transaction. Each entry's key becomes the display name and its value the ObjectId.
	/// </summary>
	private void GetTableStyles(Autodesk.AutoCAD.DatabaseServices.Database db)
	{
		_arTableStyles.Clear();
		using (Autodesk.AutoCAD.DataExtraction.ReadOnlyTransaction realTrans = new Autodesk.AutoCAD.DataExtraction.ReadOnlyTransaction(db))
		{
			using (Autodesk.AutoCAD.DatabaseServices.DBDictionary dict = (Autodesk.AutoCAD.DatabaseServices.DBDictionary)realTrans.GetObject(db.TableStyleDictionaryId))
			{
				foreach (Autodesk.AutoCAD.DatabaseServices.DBDictionaryEntry entry in dict)
				{
					// Each entry is turned into a DictionaryEntry so that Key and Value can be
					// cast to a string and an ObjectId.
					System.Collections.DictionaryEntry de = (System.Collections.DictionaryEntry)entry;
					Autodesk.AutoCAD.DatabaseServices.TableStyle ts =
						(Autodesk.AutoCAD.DatabaseServices.TableStyle)realTrans.GetObject((Autodesk.AutoCAD.DatabaseServices.ObjectId)de.Value);
					DxTableStyleInfo tsi =
						new DxTableStyleInfo((string)de.Key, (Autodesk.AutoCAD.DatabaseServices.ObjectId)de.Value);
					// ImageIndex selects an image in imageList1: 1 when the style's Annotative
					// state is False, 2 otherwise.
					if (ts.Annotative == Autodesk.AutoCAD.DatabaseServices.AnnotativeStates.False) {
						tsi.ImageIndex = 1;
					} else {
						tsi.ImageIndex = 2;
					}
					_arTableStyles.Add(tsi);
				}
			}
		}
	}

	/// <summary>
	/// Remembers the drawing's current table style, makes sure the AcadAcTable service is loaded,
	/// and runs the table style dialog. It then rebuilds the list and restores a selection.
	/// </summary>
	private void styleBrowseButton_Click(System.Object sender, System.EventArgs e)
	{
		try
		{
			_firstUpdated = false;
			DxTableStyleInfo currTstyle = (DxTableStyleInfo)this.styleComboBox.SelectedItem;
			// AcadAcTable will not be preloaded by wizard so need to or OCM
			Autodesk.AutoCAD.DatabaseServices.ObjectId tableStyleId = ExtractionManager.CurDb().Tablestyle;
			// Disable modal interaction thru COM and the dialog box
			if (!Autodesk.AutoCAD.Runtime.SystemObjects.ServiceDictionary.Contains("AcadAcTable"))
			{
				// Loads AcTable.arx only when the AcadAcTable service is not registered yet.
				Autodesk.AutoCAD.Runtime.SystemObjects.DynamicLinker.LoadModule("AcTable.arx", false, false);
			}
			// The preview is switched off while the dialog runs inside the user interaction scope
			// and switched back on afterwards.
			using (Autodesk.AutoCAD.EditorInput.EditorExtension.StartUserInteraction(
				Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor, wizardManager.WizardBase as WizardBase))
			{
				stylePreview.EnablePreview(false);
				Autodesk.AutoCAD.Internal.Utils.InvokeTableStyleDialog();
				stylePreview.EnablePreview(true);
			}

			bool bChanged = false;
			Autodesk.AutoCAD.DatabaseServices.Database CurDb = ExtractionManager.CurDb();
			// A change counts when the dialog changed the drawing's current style, or when the
			// previously selected ObjectId is no longer valid.
			if (tableStyleId != CurDb.Tablestyle)
			{
				bChanged = true;
			}
			else
			{
				bChanged = !currTstyle.ObjectId.IsValid;
			}

			// Replace old table style with new, preview new style, assume first one edited...
			if (bChanged)
				tableStyleId = CurDb.Tablestyle;
			GetTableStyles(CurDb);

			// Fix the style list, get back previously selected style
			this.styleComboBox.Items.Clear();
			foreach (DxTableStyleInfo tsi in _arTableStyles)
			{
				this.styleComboBox.Items.Add(tsi);
				// After a change, the drawing's new current style is selected; otherwise the
				// previously selected style is found again by its ObjectId.
				if (bChanged)
				{
					if (tsi.ObjectId == tableStyleId)
					{
						this.styleComboBox.SelectedItem = tsi;
					}
				}
				else if (tsi.ObjectId == currTstyle.ObjectId)
				{
					this.styleComboBox.SelectedItem = tsi;
				}
			}

			// Runs while _firstUpdated is still false, so UpdateControls applies its default
			// choices for the style.
			UpdateControls();
		}
		catch(System.SystemException except)
		{
			// Only SystemException is caught here. The finally block still sets _firstUpdated and
			// repaints the preview.
			System.Windows.Forms.MessageBox.Show(except.Message, "Error Browsing Tablestyles");
		}
		finally
		{
			_firstUpdated = true;
			SetPreviewTableFormat();
		}
	}

	private void styleComboBox_SelectedIndexChanged(System.Object sender, System.EventArgs e)
	{
		UpdateControls();
	}

	/// <summary>
	/// Owner-draws each style entry with its icon followed by its name. The background is skipped
	/// for the edit portion when VistaTheme is on.
	/// </summary>
	private void styleComboBox__DrawItem(System.Object sender, System.Windows.Forms.DrawItemEventArgs e)
	{
		if (!this.styleComboBox.VistaTheme || !this.styleComboBox.IsInEdit(e.State))
			e.DrawBackground();
		e.DrawFocusRectangle();
		ComboBoxIconItem item = new ComboBoxIconItem();
		System.Drawing.Size iconSize = this.styleComboBox.ImageList.ImageSize;
		//Paint bounds, we'll need to adjust
		System.Drawing.Rectangle bounds = e.Bounds;
		//Set the text rendering hint
		e.Graphics.TextRenderingHint = System.Drawing.Text.TextRenderingHint.ClearTypeGridFit;
		//Setup text format flags, wee need EndEllipsis on to match the normal ComboBox
		System.Windows.Forms.TextFormatFlags flags = System.Windows.Forms.TextFormatFlags.VerticalCenter |
			System.Windows.Forms.TextFormatFlags.SingleLine |
			System.Windows.Forms.TextFormatFlags.Left | System.Windows.Forms.TextFormatFlags.EndEllipsis;

		//current item is null while using combobox in a custom way.
		try {
			//Set up the items. If the format is not specific
			//ComboBoxLayeredItem we'll need to use a ToString()
			item = this.styleComboBox.Items[e.Index] as ComboBoxIconItem;
			if (-1 != item.ImageIndex) {
				//Draw the image
				this.styleComboBox.ImageList.Draw(e.Graphics,
					bounds.Left, bounds.Top, item.ImageIndex);
				//Adjust text start, move right, add ImageSize.Width
				//So text won't overpaint the image
				bounds.X += iconSize.Width;
				// Moves the text right by the icon width so it does not paint over the image.
				// Example: a 16-pixel icon in bounds at X 0 with width 120 gives text at X 16 with
				// width 104.
				bounds.Width -= iconSize.Width;
			}
			//Draw the text
			System.Windows.Forms.TextRenderer.DrawText(e.Graphics, item.Text, e.Font, bounds, e.ForeColor, flags);
		} catch {
			// Fallback when the item is not a ComboBoxIconItem or the index is -1: it draws the
			// item's ToString, or the empty item's Text when there is no index.
			string s;
			if (-1 != e.Index) {
				s = this.styleComboBox.Items[e.Index].ToString();
			} else {
				s = item.Text;
			}
			System.Windows.Forms.TextRenderer.DrawText(e.Graphics, s, e.Font, bounds, e.ForeColor, flags);
		}
	}

	/// <summary>
	/// Syncs the preview and the cell style controls to the selected table style. Any exception is
	/// swallowed, which leaves the remaining steps undone.
	/// </summary>
	private void UpdateControls()
	{
		if (!_bLoaded)
			return;
		try
		{
			if (stylePreview.TableStyle != ((DxTableStyleInfo)this.styleComboBox.SelectedItem).ObjectId)
			{
				DxTableStyleInfo tsi = (DxTableStyleInfo)this.styleComboBox.SelectedItem;
				// Keeps the preview's current row count before its table style is switched.
				stylePreview.NumRows = stylePreview.Table.Rows.Count;
				stylePreview.TableStyle = tsi.ObjectId;
			}
			SetPreviewTableFormat();
			stylePreview.ShowTablePreview(true);

			using (var TStableObj = new Autodesk.AutoCAD.DataExtraction.ReadOnlyTransaction(ExtractionManager.CurDb()))
			{
				if (titleTextBox.Text.Length == 0)
				{
					titleTextBox.Text = LocalResources.GetString("DefaultTableTitle");
					titleTextBox.ForeColor = System.Drawing.SystemColors.GrayText;
				}
				else
				{
					if (LocalResources.GetString("DefaultTableTitle") == titleTextBox.Text)
					{
						titleTextBox.ForeColor = System.Drawing.SystemColors.GrayText;
					}
					else
					{
						titleTextBox.ForeColor = System.Drawing.SystemColors.WindowText;
					}
				}
				// get the tableStyle
				DxTableStyleInfo TStableData = (DxTableStyleInfo)this.styleComboBox.SelectedItem;
				// get the out put data
				Autodesk.AutoCAD.DatabaseServices.TableStyle TStProperData = (Autodesk.AutoCAD.DatabaseServices.TableStyle)TStableObj.GetObject(TStableData.ObjectId);
				// Shows a message and returns early, leaving the previous cell style lists in
				// place.
				if (TStProperData.CellStyles == null)
				{
					System.Windows.Forms.MessageBox.Show("Cell Styles Not Found");
					return;
				}

				titleStyleComboBox.Items.Clear();
				headerStyleComboBox.Items.Clear();
				cellStyleComboBox.Items.Clear();

				foreach (var iStyle in TStProperData.CellStyles)
				{
					string cellStyle = Autodesk.AutoCAD.Runtime.Utilities.TranslateReservedString(iStyle);
					// Names that translate to an empty string are skipped, so all three lists hold
					// the same entries in the same order.
					if (cellStyle != "")
					{
						titleStyleComboBox.Items.Add(cellStyle);
						headerStyleComboBox.Items.Add(cellStyle);
						cellStyleComboBox.Items.Add(cellStyle);
					}
				}

				// Title, header and data take entries 0, 1 and 2. Fewer than three entries throws,
				// and the outer catch silently ends the update. Each assignment raises
				// SelectedIndexChanged, which repaints the preview.
				titleStyleComboBox.SelectedIndex = 0;
				headerStyleComboBox.SelectedIndex = 1;
				cellStyleComboBox.SelectedIndex = 2;

				// Might be default table style
				if (!TStProperData.Template.IsValid)
				{
					useTableStyleradioButton.Checked = false;
					useTableStyleradioButton.Enabled = false;
					manualSetupradioButton.Checked = true;
					manualSetupradioButton.Enabled = true;
					// Defaults apply only before the first update and only when the wizard is not
					// using a template, so loaded or user choices are not overwritten later.
					if (!_firstUpdated && !wizardManager.DataExtractionManager.WizardData.IsUsingTemplate)
					{
						// Default value
						useProNamecheckBox.Checked = true;
					}
				}
				else
				{
					useTableStyleradioButton.Enabled = true;
					manualSetupradioButton.Enabled = true;
					if (!_firstUpdated && !wizardManager.DataExtractionManager.WizardData.IsUsingTemplate)
					{
						this.useTableStyleradioButton.Checked = true;
						this.manualSetupradioButton.Checked = false;
						// Default value
						useProNamecheckBox.Checked = false;
					}
				}
				// In manual mode, the title and header controls follow the style's suppression
				// flags.
				if (this.manualSetupradioButton.Checked)
				{
					titlelabel.Enabled = !TStProperData.IsTitleSuppressed;
					titleTextBox.Enabled = !TStProperData.IsTitleSuppressed;
					titleCelllabel.Enabled = !TStProperData.IsTitleSuppressed;
					titleStyleComboBox.Enabled = !TStProperData.IsTitleSuppressed;
					headerCelllabel.Enabled = !TStProperData.IsHeaderSuppressed;
					headerStyleComboBox.Enabled = !TStProperData.IsHeaderSuppressed;
				}
			}
			// In edit mode, the setup and cell style controls are disabled whatever the steps
			// above set.
			if (wizardManager.DataExtractionManager.WizardData.IsEditMode)
			{
				// Enabling/Disabling controls within table group boxes
				manualSetupradioButton.Enabled = false;
				useTableStyleradioButton.Enabled = false;
				titleTextBox.Enabled = false;
				titleStyleComboBox.Enabled = false;
				headerStyleComboBox.Enabled = false;
				cellStyleComboBox.Enabled = false;
			}
		}
		catch (System.Exception)
		{
		}
	}

	/// <summary>
	/// _bLoaded must be true, and the preview table initialized, before UpdateControls can do any
	/// work.
	/// </summary>
	private void Panel7TableStyle_Load(System.Object sender, System.EventArgs e)
	{
		try
		{
			_bLoaded = true;
			this.titleTextBox.Focus();
			stylePreview.InitializeTable();
			UpdateControls();
		}
		catch (System.Exception except)
		{
			System.Windows.Forms.MessageBox.Show(except.Message, "Error Loading");
		}
		finally
		{
			_firstUpdated = true;
			SetPreviewTableFormat();
		}
	}

	/// <summary>
	/// On entry, clears the gray placeholder so the user types into an empty box.
	/// </summary>
	private void titleTextBox_Enter(System.Object sender, System.EventArgs e)
	{
		if (0 == System.String.Compare(titleTextBox.Text, LocalResources.GetString("DefaultTableTitle"),
			System.StringComparison.Ordinal))
		{
			titleTextBox.Text = "";
			titleTextBox.ForeColor = System.Drawing.SystemColors.WindowText;
		}
		titleTextBox.SelectAll();
	}

	private void titleTextBox_Leave(System.Object sender, System.EventArgs e)
	{
		if (titleTextBox.Text.Length == 0)
		{
			titleTextBox.Text = LocalResources.GetString("DefaultTableTitle");
			titleTextBox.ForeColor = System.Drawing.SystemColors.GrayText;
		}
		else
		{
			// A non-empty title goes at once to both the preview and the shared settings, before
			// any DoDataExchange call.
			stylePreview.TitleText = titleTextBox.Text;
			_styleData.OutputSettings.TableTitle = titleTextBox.Text;
		}
	}

	private void Panel7TableStyle_Resize(System.Object sender, System.EventArgs e)
	{
		// The preview is hidden on each resize; the handlers above show it again with
		// ShowTablePreview(true).
		if (stylePreview != null)
			stylePreview.ShowTablePreview(false);
	}

	protected override void OnParentChanged(System.EventArgs e)
	{
		base.OnParentChanged (e);
		// Loads from the shared data only when this panel is placed under the wizard's UI root.
		if (this.Parent != wizardManager.WizardBase.UIRoot)
			return;
		DoDataExchange(false);
	}

	/// <summary>
	/// Table style mode disables all formatting controls and manual mode enables them. Both
	/// handlers then call the check box handler to rebuild the preview rows for the new mode.
	/// </summary>
	private void useTableStyleradioButton_CheckedChanged(System.Object sender, System.EventArgs e)
	{
		if (this.useTableStyleradioButton.Checked)
		{
			titlelabel.Enabled = false;
			titleTextBox.Enabled = false;
			titleCelllabel.Enabled = false;
			titleStyleComboBox.Enabled = false;
			headerCelllabel.Enabled = false;
			headerStyleComboBox.Enabled = false;
			dataCelllabel.Enabled = false;
			cellStyleComboBox.Enabled = false;
		}
		else
		{
			titlelabel.Enabled = true;
			titleTextBox.Enabled = true;
			titleCelllabel.Enabled = true;
			titleStyleComboBox.Enabled = true;
			headerCelllabel.Enabled = true;
			headerStyleComboBox.Enabled = true;
			dataCelllabel.Enabled = true;
			cellStyleComboBox.Enabled = true;
		}
		useProNamecheckBox_CheckedChanged(null, null);
	}

	private void manualSetupradioButton_CheckedChanged(System.Object sender, System.EventArgs e)
	{
		if (this.manualSetupradioButton.Checked)
		{
			titlelabel.Enabled = true;
			titleTextBox.Enabled = true;
			titleCelllabel.Enabled = true;
			titleStyleComboBox.Enabled = true;
			headerCelllabel.Enabled = true;
			headerStyleComboBox.Enabled = true;
			dataCelllabel.Enabled = true;
			cellStyleComboBox.Enabled = true;
		}
		else
		{
			titlelabel.Enabled = false;
			titleTextBox.Enabled = false;
			titleCelllabel.Enabled = false;
			titleStyleComboBox.Enabled = false;
			headerCelllabel.Enabled = false;
			headerStyleComboBox.Enabled = false;
			dataCelllabel.Enabled = false;
			cellStyleComboBox.Enabled = false;
		}
		useProNamecheckBox_CheckedChanged(null, null);
	}

	private void titleStyleComboBox_SelectedIndexChanged(System.Object sender, System.EventArgs e)
	{
		SetPreviewTableFormat();
		stylePreview.ShowTablePreview(true);
	}

	/// <summary>
	/// Trims the preview to its first row, then inserts rows using the "stylePreview.NumRows"
	/// resource count. Example: with a count of 5, it requests 4 rows after the first row; table
	/// style mode with property names adds one more, and manual mode without them deletes row 1.
	/// NumRows is then synced to the result.
	/// </summary>
	void RestoreTable()
	{
		stylePreview.Table.DeleteRows(1, stylePreview.Table.Rows.Count-1);
		int rows = (int)new System.Resources.ResourceManager(typeof(Commands)).GetObject("stylePreview.NumRows");
		stylePreview.Table.InsertRows(2, stylePreview.Table.Rows[0].Height, rows-1);
		if (useTableStyleradioButton.Checked)
		{
			if (useProNamecheckBox.Checked)
			{
				stylePreview.Table.InsertRows(rows, stylePreview.Table.Rows[0].Height, 1);
			}
		} else
		{
			if (!useProNamecheckBox.Checked)
			{
				stylePreview.Table.DeleteRows(1, 1);
			}
		}
		stylePreview.NumRows = stylePreview.Table.Rows.Count;
	}

	private void useProNamecheckBox_CheckedChanged(System.Object sender, System.EventArgs e)
	{
		// With fewer than two rows the preview is not ready, so nothing is rebuilt.
		if (stylePreview.Table.Rows.Count < 2)
		{
			return;
		}

		// Table preview gets mix up here, so restore it

		RestoreTable();

		SetPreviewTableFormat();
		stylePreview.ShowTablePreview(true);
	}
	/// <summary>
	/// An endRow of 0 styles only cell (0, 0). Otherwise rows startRow through endRow inclusive are
	/// styled across every column; (1, 2), for example, sets rows 1 and 2.
	/// </summary>
	void SetRowsFormat(int startRow, int endRow, string format, string text)
	{
		// only title
		if (endRow == 0)
		{
			Autodesk.AutoCAD.DatabaseServices.Cell Cell = stylePreview.Table.Cells[0, 0];
			Cell.Style = format;
			Cell.TextString = text;
			return;
		}

		for (int i = startRow; i < endRow+1; i++)
		{
			for (int j = 0; j < stylePreview.Table.Columns.Count; j++)
			{
				Autodesk.AutoCAD.DatabaseServices.Cell Cell = stylePreview.Table.Cells[i, j];
				Cell.Style = format;
				Cell.TextString = text;
			}
		}
	}
	/// <summary>
	/// Row 0 is always the title. In table style mode with property names, rows 1 to 2 are headers
	/// and 3 to the last row are data. In table style mode without them, or manual mode with them,
	/// row 1 is the header and the rest are data. In manual mode without them, every row after the
	/// title is data.
	/// </summary>
	void SetPreviewTableFormat()
	{
		// This method is called prior to the palen intializing
		if (!_firstUpdated)
		{
			return;
		}

		// Returns without painting while any of the three cell style lists has no selection, for
		// example before UpdateControls has filled them.
		if ("" == titleStyleComboBox.Text ||
			"" == headerStyleComboBox.Text ||
			"" == cellStyleComboBox.Text)
		{
			return;
		}

		try
		{
			SetRowsFormat(0, 0, titleStyleComboBox.Text, LocalResources.GetString("stylePreview.TitleText"));

			if (useTableStyleradioButton.Checked)
			{
				if (useProNamecheckBox.Checked)
				{
					SetRowsFormat(1, 2, headerStyleComboBox.Text, LocalResources.GetString("stylePreview.HeaderText"));
					SetRowsFormat(3, stylePreview.Table.Rows.Count - 1, cellStyleComboBox.Text, LocalResources.GetString("stylePreview.DataText"));
				}
				else
				{
					SetRowsFormat(1, 1, headerStyleComboBox.Text, LocalResources.GetString("stylePreview.HeaderText"));
					SetRowsFormat(2, stylePreview.Table.Rows.Count - 1, cellStyleComboBox.Text, LocalResources.GetString("stylePreview.DataText"));
				}
			}
			else
			{
				if (useProNamecheckBox.Checked)
				{
					SetRowsFormat(1, 1, headerStyleComboBox.Text, LocalResources.GetString("stylePreview.HeaderText"));
					SetRowsFormat(2, stylePreview.Table.Rows.Count - 1, cellStyleComboBox.Text, LocalResources.GetString("stylePreview.DataText"));
				}
				else
				{
					SetRowsFormat(1, stylePreview.Table.Rows.Count - 1, cellStyleComboBox.Text, LocalResources.GetString("stylePreview.DataText"));
				}
			}
		}
		catch
		{
			// bad path brings bad result, at least, not crash
			System.Windows.Forms.MessageBox.Show("Error setting cell styles");
		}
	}

	public override void InitPanel()
	{
		// Only clears the Dirty flag; the controls are reloaded through OnParentChanged instead.
		if (_styleData.Dirty)
		{
			_styleData.Dirty = false;
		}
	}

	/// <summary>
	/// Clean up any resources being used.
	/// </summary>
	protected override void Dispose( bool disposing )
	{
		if( disposing )
		{
			if (components != null)
			{
				components.Dispose();
			}
		}
		base.Dispose( disposing );
	}

	#region Windows Form Designer generated code
	/// <summary>
	/// Required method for Designer support - do not modify
	/// the contents of this method with the code editor.
	/// </summary>
	private void InitializeComponent()
	{
		this.components = new System.ComponentModel.Container();
		System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(TableStylePanel));
		this.groupBoxFmtandStr = new System.Windows.Forms.GroupBox();
		this.useProNamecheckBox = new System.Windows.Forms.CheckBox();
		this.manualSetupradioButton = new System.Windows.Forms.RadioButton();
		this.useTableStyleradioButton = new System.Windows.Forms.RadioButton();
		this.cellStyleComboBox = new System.Windows.Forms.ComboBox();
		this.headerStyleComboBox = new System.Windows.Forms.ComboBox();
		this.titleStyleComboBox = new System.Windows.Forms.ComboBox();
		this.dataCelllabel = new System.Windows.Forms.Label();
		this.headerCelllabel = new System.Windows.Forms.Label();
		this.titleCelllabel = new System.Windows.Forms.Label();
		this.titlelabel = new System.Windows.Forms.Label();
		this.titleTextBox = new System.Windows.Forms.TextBox();
		this.previewPictureBox = new System.Windows.Forms.PictureBox();
		this.groupBoxTableStyle = new System.Windows.Forms.GroupBox();
		this.label1 = new System.Windows.Forms.Label();
		this.styleComboBox = new ComboBoxWithIcon();
		this.imageList1 = new System.Windows.Forms.ImageList(this.components);
		this.styleBrowseButton = new System.Windows.Forms.Button();
		this.groupBoxFmtandStr.SuspendLayout();
		((System.ComponentModel.ISupportInitialize)(this.previewPictureBox)).BeginInit();
		this.groupBoxTableStyle.SuspendLayout();
		this.SuspendLayout();
		//
		// groupBoxFmtandStr
		//
		this.groupBoxFmtandStr.Controls.Add(this.useProNamecheckBox);
		this.groupBoxFmtandStr.Controls.Add(this.manualSetupradioButton);
		this.groupBoxFmtandStr.Controls.Add(this.useTableStyleradioButton);
		this.groupBoxFmtandStr.Controls.Add(this.cellStyleComboBox);
		this.groupBoxFmtandStr.Controls.Add(this.headerStyleComboBox);
		this.groupBoxFmtandStr.Controls.Add(this.titleStyleComboBox);
		this.groupBoxFmtandStr.Controls.Add(this.dataCelllabel);
		this.groupBoxFmtandStr.Controls.Add(this.headerCelllabel);
		this.groupBoxFmtandStr.Controls.Add(this.titleCelllabel);
		this.groupBoxFmtandStr.Controls.Add(this.titlelabel);
		this.groupBoxFmtandStr.Controls.Add(this.titleTextBox);
		resources.ApplyResources(this.groupBoxFmtandStr, "groupBoxFmtandStr");
		this.groupBoxFmtandStr.Name = "groupBoxFmtandStr";
		this.groupBoxFmtandStr.TabStop = false;
		//
		// useProNamecheckBox
		//
		resources.ApplyResources(this.useProNamecheckBox, "useProNamecheckBox");
		this.useProNamecheckBox.Name = "useProNamecheckBox";
		this.useProNamecheckBox.UseVisualStyleBackColor = true;
		this.useProNamecheckBox.CheckedChanged += new System.EventHandler(this.useProNamecheckBox_CheckedChanged);
		//
		// manualSetupradioButton
		//
		resources.ApplyResources(this.manualSetupradioButton, "manualSetupradioButton");
		this.manualSetupradioButton.Name = "manualSetupradioButton";
		this.manualSetupradioButton.TabStop = true;
		this.manualSetupradioButton.UseVisualStyleBackColor = true;
		this.manualSetupradioButton.CheckedChanged += new System.EventHandler(this.manualSetupradioButton_CheckedChanged);
		//
		// useTableStyleradioButton
		//
		resources.ApplyResources(this.useTableStyleradioButton, "useTableStyleradioButton");
		this.useTableStyleradioButton.Name = "useTableStyleradioButton";
		this.useTableStyleradioButton.TabStop = true;
		this.useTableStyleradioButton.UseVisualStyleBackColor = true;
		this.useTableStyleradioButton.CheckedChanged += new System.EventHandler(this.useTableStyleradioButton_CheckedChanged);
		//
		// cellStyleComboBox
		//
		this.cellStyleComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
		resources.ApplyResources(this.cellStyleComboBox, "cellStyleComboBox");
		this.cellStyleComboBox.FormattingEnabled = true;
		this.cellStyleComboBox.Name = "cellStyleComboBox";
		this.cellStyleComboBox.SelectedIndexChanged += new System.EventHandler(this.titleStyleComboBox_SelectedIndexChanged);
		//
		// headerStyleComboBox
		//
		this.headerStyleComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
		resources.ApplyResources(this.headerStyleComboBox, "headerStyleComboBox");
		this.headerStyleComboBox.FormattingEnabled = true;
		this.headerStyleComboBox.Name = "headerStyleComboBox";
		this.headerStyleComboBox.SelectedIndexChanged += new System.EventHandler(this.titleStyleComboBox_SelectedIndexChanged);
		//
		// titleStyleComboBox
		//
		this.titleStyleComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
		resources.ApplyResources(this.titleStyleComboBox, "titleStyleComboBox");
		this.titleStyleComboBox.FormattingEnabled = true;
		this.titleStyleComboBox.Name = "titleStyleComboBox";
		this.titleStyleComboBox.SelectedIndexChanged += new System.EventHandler(this.titleStyleComboBox_SelectedIndexChanged);
		//
		// dataCelllabel
		//
		resources.ApplyResources(this.dataCelllabel, "dataCelllabel");
		this.dataCelllabel.Name = "dataCelllabel";
		//
		// headerCelllabel
		//
		resources.ApplyResources(this.headerCelllabel, "headerCelllabel");
		this.headerCelllabel.Name = "headerCelllabel";
		//
		// titleCelllabel
		//
		resources.ApplyResources(this.titleCelllabel, "titleCelllabel");
		this.titleCelllabel.Name = "titleCelllabel";
		//
		// titlelabel
		//
		resources.ApplyResources(this.titlelabel, "titlelabel");
		this.titlelabel.Name = "titlelabel";
		//
		// titleTextBox
		//
		this.titleTextBox.ForeColor = System.Drawing.SystemColors.GrayText;
		resources.ApplyResources(this.titleTextBox, "titleTextBox");
		this.titleTextBox.Name = "titleTextBox";
		this.titleTextBox.Enter += new System.EventHandler(this.titleTextBox_Enter);
		this.titleTextBox.Leave += new System.EventHandler(this.titleTextBox_Leave);
		//
		// previewPictureBox
		//
		resources.ApplyResources(this.previewPictureBox, "previewPictureBox");
		this.previewPictureBox.Name = "previewPictureBox";
		this.previewPictureBox.TabStop = false;
		//
		// groupBoxTableStyle
		//
		this.groupBoxTableStyle.Controls.Add(this.label1);
		this.groupBoxTableStyle.Controls.Add(this.styleComboBox);
		this.groupBoxTableStyle.Controls.Add(this.styleBrowseButton);
		resources.ApplyResources(this.groupBoxTableStyle, "groupBoxTableStyle");
		this.groupBoxTableStyle.Name = "groupBoxTableStyle";
		this.groupBoxTableStyle.TabStop = false;
		//
		// label1
		//
		resources.ApplyResources(this.label1, "label1");
		this.label1.Name = "label1";
		//
		// styleComboBox
		//
		this.styleComboBox.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
		this.styleComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
		this.styleComboBox.FormattingEnabled = true;
		this.styleComboBox.ImageList = this.imageList1;
		resources.ApplyResources(this.styleComboBox, "styleComboBox");
		this.styleComboBox.Name = "styleComboBox";
		this.styleComboBox.SelectionChangeCommitted += new System.EventHandler(this.styleComboBox_SelectedIndexChanged);
		this.styleComboBox.DrawItem += new System.Windows.Forms.DrawItemEventHandler(this.styleComboBox__DrawItem);
		//
		// imageList1
		//
		this.imageList1.Images.Add("0", Autodesk.Windows.Forms.AdaptiveImage.Bitmap(new System.Uri("pack://application:,,,/AcDxWizard;component/Resources/Images/tbl_tablestyle.tif")));
		this.imageList1.Images.Add("1", Autodesk.Windows.Forms.AdaptiveImage.Bitmap(new System.Uri("pack://application:,,,/AcDxWizard;component/Resources/Images/anno_style.tif")));
		this.imageList1.Images.Add("2", Autodesk.Windows.Forms.AdaptiveImage.Bitmap(new System.Uri("pack://application:,,,/AcDxWizard;component/Resources/Images/xr_status_blank.tif")));
		//
		// styleBrowseButton
		//
		resources.ApplyResources(this.styleBrowseButton, "styleBrowseButton");
		this.styleBrowseButton.Name = "styleBrowseButton";
		this.styleBrowseButton.Image = Autodesk.Windows.Forms.AdaptiveImage.Bitmap(new System.Uri("pack://application:,,,/AcDxWizard;component/Resources/Images/tbl_tablestyle.tif"));
		this.styleBrowseButton.UseVisualStyleBackColor = true;
		this.styleBrowseButton.Click += new System.EventHandler(this.styleBrowseButton_Click);
		//
		// TableStylePanel
		//
		this.Controls.Add(this.groupBoxTableStyle);
		this.Controls.Add(this.previewPictureBox);
		this.Controls.Add(this.groupBoxFmtandStr);
		this.Name = "TableStylePanel";
		resources.ApplyResources(this, "$this");
		Autodesk.Windows.Forms.ContainerExtensions.EnableDefaultAutoScale(this, System.Windows.Forms.AutoScaleMode.Dpi);
		this.Load += new System.EventHandler(this.Panel7TableStyle_Load);
		this.Resize += new System.EventHandler(this.Panel7TableStyle_Resize);
		this.groupBoxFmtandStr.ResumeLayout(false);
		this.groupBoxFmtandStr.PerformLayout();
		((System.ComponentModel.ISupportInitialize)(this.previewPictureBox)).EndInit();
		this.groupBoxTableStyle.ResumeLayout(false);
		this.groupBoxTableStyle.PerformLayout();
		this.ResumeLayout(false);

	}

	private System.Windows.Forms.GroupBox groupBoxFmtandStr;
	private System.Windows.Forms.TextBox titleTextBox;
	private System.Windows.Forms.PictureBox previewPictureBox;

	private System.Windows.Forms.ComboBox cellStyleComboBox;
	private System.Windows.Forms.ComboBox headerStyleComboBox;
	private System.Windows.Forms.ComboBox titleStyleComboBox;

	private System.Windows.Forms.Label dataCelllabel;
	private System.Windows.Forms.Label headerCelllabel;
	private System.Windows.Forms.Label titleCelllabel;
	private System.Windows.Forms.Label titlelabel;

	private System.Windows.Forms.GroupBox groupBoxTableStyle;
	private System.Windows.Forms.Label label1;

	private System.ComponentModel.IContainer components;
	/// <summary>
	/// Owner-drawn list of DxTableStyleInfo items whose icons come from imageList1.
	/// </summary>
	private ComboBoxWithIcon styleComboBox;
	private System.Windows.Forms.Button styleBrowseButton;
	private System.Windows.Forms.CheckBox useProNamecheckBox;
	private System.Windows.Forms.RadioButton manualSetupradioButton;
	private System.Windows.Forms.RadioButton useTableStyleradioButton;
	/// <summary>
	/// Images keyed "0", "1" and "2"; the ImageIndex values set in GetTableStyles refer to these
	/// positions.
	/// </summary>
	private System.Windows.Forms.ImageList imageList1;
	#endregion
}

}
