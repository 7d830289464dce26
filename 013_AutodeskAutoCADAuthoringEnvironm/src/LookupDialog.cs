/*
 * Runs a modal WinForms dialog for editing the lookup table of a block lookup action. The
 * constructor reads the action's name inside a database transaction. It then links an input grid
 * and an output grid as buddies over one shared LookupTable, which is loaded from the action id.
 * Load restores the window and column layout from a per-user registry subkey. Closing with OK
 * first validates the table, then saves its rows and columns in the order the grids show, and only
 * then writes the layout back. Escape ends an active cell edit instead of closing the dialog, and
 * F1 on the wired controls opens help.
 */
#region Namespaces

using System;
using System.Collections;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Security;
using System.Windows.Forms;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Internal;
using Autodesk.AutoCAD.Internal.DatabaseServices;
using Autodesk.AutoCAD.Internal.Forms;
using Autodesk.AutoCAD.Runtime;
using Autodesk.Windows;
using AcadApp = Autodesk.AutoCAD.ApplicationServices.Application;
using AcadException = Autodesk.AutoCAD.Runtime.Exception;
#endregion

namespace Autodesk.AutoCAD.AuthoringEnvironment
{
internal class LookupDialog : System.Windows.Forms.Form
{
    #region static registry key strings
	/// <summary>
	/// Value names stored under the Dialogs\LookupDialog subkey of the profile key; SaveSettings
	/// writes each of them and RestoreSettings reads them back with defaults.
	/// </summary>
	internal class RegistryKeys
	{
		public static string Dialogs = "Dialogs";
		public static string DialogRectangle = "DialogRectangle";
		public static string InputGridWidth = "InputGridWidth";
		public static string InputGridColumnWidths = "InputGridColumnWidths";
		public static string OutputGridColumnWidths = "OutputGridColumnWidths";
	};

    #endregion // static registry key strings

    #region Data members

	private System.ComponentModel.Container components = null;
	private InputLookupGrid InputGrid;
	private LookupGrid OutputGrid;
	private System.Windows.Forms.Label inputGridCaption;
	private System.Windows.Forms.Panel inputGridPanel;
	private System.Windows.Forms.Label outputGridCaption;
	private System.Windows.Forms.Panel outputGridPanel;
	private System.Windows.Forms.Button CancelBtn;
	private System.Windows.Forms.Button HelpBtn;
	private System.Windows.Forms.Label ActionNameLabel;
	private System.Windows.Forms.Button OkBtn;
	private System.Windows.Forms.Panel GridPanel;
	private System.Windows.Forms.Splitter GridSplitter;
    private System.Windows.Forms.Button AddPropertyBtn;
    private System.Windows.Forms.TextBox ActionNameText;
	/// <summary>
	/// The one table both grids edit; it is created and loaded in the constructor and later read by
	/// Validate, the add-property handler and the closing handler.
	/// </summary>
	private LookupTable mLookupTable = null;
	private System.Windows.Forms.Splitter splitter1;
	private System.Windows.Forms.Button AuditBtn;
	private Autodesk.AutoCAD.Internal.Forms.HelpProvider mHelpProvider;

	// Help ID strings
	const string msRegistryKeyName = "LookupDialog";
	static string HIDC_LOOKUPDIALOG_ACTIONNAME = "HIDC_LOOKUPDIALOG_ACTIONNAME";
	static string HIDC_LOOKUPDIALOG_ADDPROPERTY = "HIDC_LOOKUPDIALOG_ADDPROPERTY";
	static string HIDC_LOOKUPDIALOG_AUDIT = "HIDC_LOOKUPDIALOG_AUDIT";
	static string HIDC_LOOKUPDIALOG_INPUTGRID = "HIDC_LOOKUPDIALOG_INPUTGRID";
	static string HIDC_LOOKUPDIALOG_OUTPUTGRID = "HIDC_LOOKUPDIALOG_OUTPUTGRID";
	static string HIDOK = "HIDOK";
	static string HIDCANCEL = "HIDCANCEL";
	static string HIDHELP = "HIDHELP";

	Size mLastGridPanelSize = Size.Empty;

    #endregion // Data members

	#region Constructor / Dispose

    /// <summary>
    /// InitializeComponent must run first, because the help provider below attaches topics to
    /// controls it creates. The cast to BlockLookupAction assumes the id refers to that type; any
    /// other object makes the cast throw out of the constructor.
    /// </summary>
    public LookupDialog(ObjectId lookupActionId)
    {
        //
        // Required for Windows Form Designer support
        //
        InitializeComponent();
		mHelpProvider = new Autodesk.AutoCAD.Internal.Forms.HelpProvider();
		mHelpProvider.HelpTopic = "PropertyLookupTableDialog";

		//
		// Add help info
		//
		mHelpProvider.Add(ActionNameText,HIDC_LOOKUPDIALOG_ACTIONNAME);
		mHelpProvider.Add(AddPropertyBtn,HIDC_LOOKUPDIALOG_ADDPROPERTY);
		mHelpProvider.Add(AuditBtn,HIDC_LOOKUPDIALOG_AUDIT);
		mHelpProvider.Add(inputGridPanel,HIDC_LOOKUPDIALOG_INPUTGRID);
		mHelpProvider.Add(outputGridPanel,HIDC_LOOKUPDIALOG_OUTPUTGRID);
		mHelpProvider.Add(OkBtn,HIDOK);
		mHelpProvider.Add(CancelBtn,HIDCANCEL);
		mHelpProvider.Add(HelpBtn,HIDHELP);

		BlockLookupAction action;
		// The action is opened ForRead only to copy its name into the read-only text box; the
		// finally block disposes the transaction even when the read or the cast throws.
		Transaction trans = lookupActionId.Database.TransactionManager.StartTransaction();

        try
		{
			action = (BlockLookupAction)
				 trans.GetObject(lookupActionId, OpenMode.ForRead);

			this.ActionNameText.Text = action.Name;

			trans.Commit();
		}
		finally
		{
			if (trans != null)
    			trans.Dispose();
		}

		//
		// Set some params on the lookup grids
		//
		InputGrid.BuddyGrid = OutputGrid;
		OutputGrid.BuddyGrid = InputGrid;
		// These flags override the designer, which sets Output to false on both grids; only the
		// right-hand grid is marked as the output side.
		InputGrid.Output = false;
		OutputGrid.Output = true;

		// The table is loaded after the buddy links and flags are set, and both grids then receive
		// the same instance.
		mLookupTable = new LookupTable(lookupActionId);
		mLookupTable.Load();

		InputGrid.LookupTable = mLookupTable;
		OutputGrid.LookupTable = mLookupTable;
	}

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

	#endregion // Constructor / Dispose


    #region Settings Helper Functions
	/// <summary>
	/// Save the positions and size of various windows/controls in the 
	/// dialog to the registry
	/// </summary>
	private void SaveSettings()
	{
		try
		{
			// The full path is the profile key followed by \Dialogs\LookupDialog. CreateSubKey
			// opens the key, or creates it if it is missing.
			string strKeyName = Util.GetProfileKey();

			// First set up our path in the AutoCAD registry...
			strKeyName += "\\";
			strKeyName += LookupDialog.RegistryKeys.Dialogs;
			strKeyName += "\\";
			strKeyName += LookupDialog.msRegistryKeyName;

			Autodesk.AutoCAD.Runtime.RegistryKey RK =
				Autodesk.AutoCAD.Runtime.Registry.CurrentUser.
				CreateSubKey(strKeyName);

			// The bounds are stored as one "left,top,width,height" string, for example
			// "100,50,640,480", which RestoreSettings splits on commas.
			string sDialogRect = String.Format("{0},{1},{2},{3}", 
				this.DesktopBounds.Left,
				this.DesktopBounds.Top,
				this.DesktopBounds.Width,
				this.DesktopBounds.Height);

			RK.SetValue(LookupDialog.RegistryKeys.DialogRectangle, sDialogRect);
			RK.SetValue(LookupDialog.RegistryKeys.InputGridWidth, this.inputGridPanel.Width);
			RK.SetValue(LookupDialog.RegistryKeys.InputGridColumnWidths, this.InputGrid.GetColumnWidths());
			RK.SetValue(LookupDialog.RegistryKeys.OutputGridColumnWidths, this.OutputGrid.GetColumnWidths());
        }
		catch (System.Security.SecurityException)
		{
            throw;
		}
	}

	/// <summary>
	/// Restore the positions and size of various windows/controls in the 
	/// dialog from the registry
	/// </summary>
	private void RestoreSettings()
	{
		try
		{
			string strKeyName = Util.GetProfileKey();

			// First get our path in the AutoCAD registry...
			strKeyName += "\\";
			strKeyName += LookupDialog.RegistryKeys.Dialogs;
			strKeyName += "\\";
			strKeyName += LookupDialog.msRegistryKeyName;

			Autodesk.AutoCAD.Runtime.RegistryKey RK =
				Autodesk.AutoCAD.Runtime.Registry.CurrentUser.OpenSubKey(strKeyName);

			// A missing key means no settings were saved yet, so the designer layout stays
			// unchanged.
			if (null == RK)
				return; // no such key, so return without restoring

			string sDialogRect = (string)RK.GetValue(LookupDialog.RegistryKeys.DialogRectangle,"");

			if (null != sDialogRect)
			{
				if ( !string.Equals(sDialogRect, string.Empty) )
				{
					// The stored rectangle is applied only when it splits into exactly four parts;
					// anything else is ignored.
					string[] sDims = sDialogRect.Split(',');
					// should be a left,top,width,height string
					if (sDims.Length == 4)
					{
						Rectangle r = new Rectangle(
							System.Convert.ToInt32(sDims[0]),
							System.Convert.ToInt32(sDims[1]),
							System.Convert.ToInt32(sDims[2]),
							System.Convert.ToInt32(sDims[3]));

						this.DesktopBounds = r;
					}
				}
			}
			int input_grid_width = (int)RK.GetValue(LookupDialog.RegistryKeys.InputGridWidth, 0);
			// A saved width is used only if it is positive and under 90% of the form width. For a
			// form 800 wide the limit is 720, so a stored 750 is skipped.
			if ((input_grid_width > 0) && (input_grid_width < this.Width - 0.1 * this.Width))
				this.inputGridPanel.Width = input_grid_width;

			string sColumnWidths = (string)RK.GetValue(LookupDialog.RegistryKeys.InputGridColumnWidths,"");
			if (sColumnWidths.Length > 0)
				this.InputGrid.SetColumnWidths(sColumnWidths);

			sColumnWidths = (string)RK.GetValue(LookupDialog.RegistryKeys.OutputGridColumnWidths,"");
			if (sColumnWidths.Length > 0)
				this.OutputGrid.SetColumnWidths(sColumnWidths);
		}
		catch (System.Security.SecurityException)
		{
            throw;
		}
	}

    #endregion // Settings Helper Functions


    #region Query helper functions

	/// <summary>
	/// Return validation status of table - this version does not
	/// return the validation error
	/// </summary>
	/// <remarks>
	/// This version of validate gives a message box with the 
	/// message that describes why validation failed and also moves
	/// the user to the point in the grid where the error is
	/// </remarks>
	/// <param name="bClosing">
	/// is the dialog currently getting ready to close?
	/// </param> 
	private bool Validate(bool bClosing)
	{
		// Runs the full validation, including its message boxes, and discards the error code.
		ValidationError throwaway;
		return Validate(bClosing, out throwaway);
	}

    /// <summary>
	/// Return validation status of table
	/// </summary>
	/// <remarks>
	/// This version of validate gives a message box with the 
	/// message that describes why validation failed and also moves
	/// the user to the point in the grid where the error is
	/// </remarks>
	/// <param name="bClosing">
	/// is the dialog currently getting ready to close?
	/// </param> 
	/// <param name="validationStatus">
	/// validation error as returned by LookupTable.Validate 
	/// </param> 
	private bool Validate(bool bClosing, out ValidationError validationStatus)
	{
		ArrayList invalids;
		System.Windows.Forms.MessageBoxButtons buttons;
		bool bCanClose;

		string error = "";

		// The table fills invalids with details of the problem, and their shape depends on which
		// error it returns.
		validationStatus = mLookupTable.Validate(out invalids);

		// A missing lookup parameter shows its own task dialog and returns false without asking,
		// so closing with OK is always blocked in this case.
		if (validationStatus == ValidationError.NoLookupParameter)
		{
			Autodesk.Windows.TaskDialog.CreateFromFile(AcadTaskDialogs.Source(),
				AcadTaskDialogs.AcAuthEnvironLookupParameterNotDefined, null
				).Show(this);
			return false;
		}

		if (validationStatus == ValidationError.NullsInInputOrOutput ||
			validationStatus == ValidationError.InvalidValueInInput)
		{
			if (validationStatus == ValidationError.NullsInInputOrOutput)
				error = LocalResources.GetString("AuditErrorNullInInput");
			else
				error = LocalResources.GetString("AuditErrorInvalidValueInInput");

			// For these two errors, invalids[0] is the bad DataRow and invalids[1] is the bad
			// column. The column's descriptor decides which grid receives the current cell and
			// focus.
			LookupColumn col = (LookupColumn)invalids[1];
			LookupGrid selectedGrid;

			// the two collections passed as the out parameters are
			// assumed to be a row of nulls, and the particular column
			// that has the problem. We will pick the grid that the column
			// in question is in
			if (col.LookupColumnDescriptor.IsOutputColumn)
				selectedGrid = OutputGrid;
			else
				selectedGrid = InputGrid;

			selectedGrid.SetCurrentCell((DataRow)invalids[0], col);

			selectedGrid.Focus();
		}
		else if (validationStatus == ValidationError.DuplicateRowsInInput) 
		{
			error = LocalResources.GetString("AuditErrorDuplicateRowsInInput");
			// For duplicate rows, every entry in invalids is a DataRow, and all of them are
			// selected in the input grid.
			InputGrid.SelectRows((DataRow[])invalids.ToArray(typeof(DataRow)));

			InputGrid.Focus();
		}

		// once error and grid scrolling is done ...
		if (bClosing)
		{
			// When closing, a prompt is appended and the box offers Yes/No. Button2 makes No the
			// default, so pressing Enter keeps the dialog open.
			error += "\n";
			error += LocalResources.GetString("AuditErrorCloseDialog");
			buttons = System.Windows.Forms.MessageBoxButtons.YesNo;
		}
		else
			buttons = System.Windows.Forms.MessageBoxButtons.OK;

		// return value
		bCanClose = true;

		if (validationStatus != ValidationError.Success) 
		{
			bCanClose = false;

			DialogResult result = MessageBox.Show(error,
				HostApplicationServices.Current.Product,
				buttons,
				MessageBoxIcon.Warning,
				MessageBoxDefaultButton.Button2);

			// With the OK button an audit always returns true after the warning. When closing, the
			// result is true only if the user answers Yes and chooses to close despite the error.
			if (result == DialogResult.Yes || result == DialogResult.OK)
				bCanClose = true;
		}

		return bCanClose;
	}

    #endregion // Query helper functions


    #region Event Handlers

	private void LookupTableDialog_Load(object sender, System.EventArgs e)
	{
		// Restoring here, rather than in the constructor, applies the saved bounds to the form as
		// it is first shown.
		RestoreSettings();
	}

	private void AddPropertyBtn_Click(object sender, System.EventArgs e)
	{
		// The parameter dialog is shown modally through AutoCAD. New columns are added to the
		// table only on OK, and then both grids rebuild their columns from it.
		AddParameterDialog dlg = new AddParameterDialog(mLookupTable);

		if (AcadApp.ShowModalDialog(dlg) != System.Windows.Forms.DialogResult.OK)
			return;

		mLookupTable.AddColumns(dlg.Columns);

		InputGrid.UpdateColumns();
		OutputGrid.UpdateColumns();
	}

	private void AuditBtn_Click(object sender, System.EventArgs e)
	{
		ValidationError validationStatus;

		// Passing false makes Validate show any warning with a single OK button; only the success
		// path needs its own confirmation.
		Validate(false, out validationStatus);

		// No errors, notify user
		if (validationStatus == ValidationError.Success)
		{
			Autodesk.Windows.TaskDialog.CreateFromFile(AcadTaskDialogs.Source(),
				AcadTaskDialogs.AcAuthEnvironNoErrorsFound, null
				).Show(this);
			return;
		}

	}

	private void HelpBtn_Click(object sender, System.EventArgs e)
	{
		mHelpProvider.InvokeHelp();
	}

    #endregion // Event Handlers

	#region Windows Form Designer generated code
	/// <summary>
	/// Required method for Designer support - do not modify
	/// the contents of this method with the code editor.
	/// </summary>
	private void InitializeComponent()
	{
		System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(LookupDialog));
		System.Drawing.Font normalMSSansSerif8Point = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.OkBtn = new System.Windows.Forms.Button();
			this.GridPanel = new System.Windows.Forms.Panel();
			this.OutputGrid = new LookupGrid();
			this.outputGridCaption = new System.Windows.Forms.Label();
			this.outputGridPanel = new System.Windows.Forms.Panel();
			this.GridSplitter = new System.Windows.Forms.Splitter();
			this.InputGrid = new InputLookupGrid();
			this.inputGridCaption = new System.Windows.Forms.Label();
			this.inputGridPanel = new System.Windows.Forms.Panel();
			this.CancelBtn = new System.Windows.Forms.Button();
			this.HelpBtn = new System.Windows.Forms.Button();
			this.AddPropertyBtn = new System.Windows.Forms.Button();
			this.ActionNameText = new System.Windows.Forms.TextBox();
			this.ActionNameLabel = new System.Windows.Forms.Label();
			this.splitter1 = new System.Windows.Forms.Splitter();
			this.AuditBtn = new System.Windows.Forms.Button();
			this.GridPanel.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.OutputGrid)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.InputGrid)).BeginInit();
			this.SuspendLayout();
			// 
			// OkBtn
			// 
			this.OkBtn.AccessibleDescription = resources.GetString("OkBtn.AccessibleDescription");
			this.OkBtn.AccessibleName = resources.GetString("OkBtn.AccessibleName");
			this.OkBtn.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("OkBtn.Anchor")));
			this.OkBtn.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("OkBtn.BackgroundImage")));
			this.OkBtn.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.OkBtn.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("OkBtn.Dock")));
			this.OkBtn.Enabled = ((bool)(resources.GetObject("OkBtn.Enabled")));
			this.OkBtn.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("OkBtn.FlatStyle")));
			this.OkBtn.Font = ((System.Drawing.Font)(resources.GetObject("OkBtn.Font")));
			this.OkBtn.Image = ((System.Drawing.Image)(resources.GetObject("OkBtn.Image")));
			this.OkBtn.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("OkBtn.ImageAlign")));
			this.OkBtn.ImageIndex = ((int)(resources.GetObject("OkBtn.ImageIndex")));
			this.OkBtn.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("OkBtn.ImeMode")));
			this.OkBtn.Location = ((System.Drawing.Point)(resources.GetObject("OkBtn.Location")));
			this.OkBtn.Name = "OkBtn";
			this.OkBtn.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("OkBtn.RightToLeft")));
			this.OkBtn.Size = ((System.Drawing.Size)(resources.GetObject("OkBtn.Size")));
			this.OkBtn.TabIndex = ((int)(resources.GetObject("OkBtn.TabIndex")));
			this.OkBtn.Text = resources.GetString("OkBtn.Text");
			this.OkBtn.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("OkBtn.TextAlign")));
			this.OkBtn.Visible = ((bool)(resources.GetObject("OkBtn.Visible")));
			this.OkBtn.KeyDown += new System.Windows.Forms.KeyEventHandler(this.KeyDownForHelp);
			// 
			// GridPanel
			// 
			this.GridPanel.AccessibleDescription = resources.GetString("GridPanel.AccessibleDescription");
			this.GridPanel.AccessibleName = resources.GetString("GridPanel.AccessibleName");
			this.GridPanel.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("GridPanel.Anchor")));
			this.GridPanel.AutoScroll = ((bool)(resources.GetObject("GridPanel.AutoScroll")));
			this.GridPanel.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("GridPanel.AutoScrollMargin")));
			this.GridPanel.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("GridPanel.AutoScrollMinSize")));
			this.GridPanel.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("GridPanel.BackgroundImage")));
			this.GridPanel.Controls.AddRange(new System.Windows.Forms.Control[] {
			this.inputGridPanel,
			this.GridSplitter,
			this.outputGridPanel});
			this.GridPanel.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("GridPanel.Dock")));
			this.GridPanel.Enabled = ((bool)(resources.GetObject("GridPanel.Enabled")));
			this.GridPanel.Font = ((System.Drawing.Font)(resources.GetObject("GridPanel.Font")));
			this.GridPanel.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("GridPanel.ImeMode")));
			this.GridPanel.Location = ((System.Drawing.Point)(resources.GetObject("GridPanel.Location")));
			this.GridPanel.Name = "GridPanel";
			this.GridPanel.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("GridPanel.RightToLeft")));
			this.GridPanel.Size = ((System.Drawing.Size)(resources.GetObject("GridPanel.Size")));
			this.GridPanel.TabIndex = ((int)(resources.GetObject("GridPanel.TabIndex")));
			this.GridPanel.Text = resources.GetString("GridPanel.Text");
			this.GridPanel.Visible = ((bool)(resources.GetObject("GridPanel.Visible")));
			{
				int	CaptionHeight = 24;
				System.Drawing.ContentAlignment Alignment = System.Drawing.ContentAlignment.MiddleLeft;
				System.Drawing.Size outputGridSize = ((System.Drawing.Size)(resources.GetObject("OutputGrid.Size")));
			
				// 
				// OutputGrid
				// 
				this.OutputGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
				this.OutputGrid.ColumnHeadersDefaultCellStyle.WrapMode = DataGridViewTriState.False;
				this.OutputGrid.AccessibleDescription = resources.GetString("OutputGrid.AccessibleDescription");
				this.OutputGrid.AccessibleName = resources.GetString("OutputGrid.AccessibleName");
				this.OutputGrid.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right);
				this.OutputGrid.BackgroundColor = System.Drawing.SystemColors.Window;
				this.OutputGrid.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("OutputGrid.BackgroundImage")));
				this.OutputGrid.BorderStyle = System.Windows.Forms.BorderStyle.None;
				this.OutputGrid.BuddyGrid = null;
				this.outputGridCaption.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right);
				this.outputGridCaption.BackColor = System.Drawing.SystemColors.Control;
				this.outputGridCaption.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
				this.outputGridCaption.Font = normalMSSansSerif8Point;
				this.outputGridCaption.ForeColor = System.Drawing.SystemColors.ControlText;
				this.outputGridCaption.Text = resources.GetString("OutputGrid.CaptionText");
				this.outputGridCaption.Location = new System.Drawing.Point(0, 0);
				this.outputGridCaption.Size = new System.Drawing.Size(outputGridSize.Width, CaptionHeight);
				this.outputGridCaption.TextAlign = Alignment;
				this.OutputGrid.DataMember = "";
				this.OutputGrid.Enabled = ((bool)(resources.GetObject("OutputGrid.Enabled")));
				this.OutputGrid.Font = ((System.Drawing.Font)(resources.GetObject("OutputGrid.Font")));
				this.OutputGrid.ColumnHeaderFont = normalMSSansSerif8Point;
				this.OutputGrid.ColumnHeaderForeColor = System.Drawing.SystemColors.ControlText;
				this.OutputGrid.HorizScrollBarVisible = false;
				this.OutputGrid.IgnoreLayout = false;
				this.OutputGrid.IgnoreScroll = false;
				this.OutputGrid.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("OutputGrid.ImeMode")));
				this.OutputGrid.Location = new System.Drawing.Point(0, CaptionHeight);
				this.OutputGrid.LookupTable = null;
				this.OutputGrid.Name = "OutputGrid";
				this.OutputGrid.Output = false;
				this.OutputGrid.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("OutputGrid.RightToLeft")));
				this.OutputGrid.RowHeadersVisible = false;
				this.OutputGrid.Size = new System.Drawing.Size(outputGridSize.Width, outputGridSize.Height - CaptionHeight);
				this.OutputGrid.TabIndex = ((int)(resources.GetObject("OutputGrid.TabIndex")));
				this.OutputGrid.Visible = ((bool)(resources.GetObject("OutputGrid.Visible")));
				this.OutputGrid.KeyDown += new System.Windows.Forms.KeyEventHandler(this.KeyDownForHelp);
				// 
				// outputGridPanel
				// 
				this.outputGridPanel.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("OutputGrid.Anchor")));
				this.outputGridPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
				this.outputGridPanel.Size = outputGridSize;
				this.outputGridPanel.Location = ((System.Drawing.Point)(resources.GetObject("OutputGrid.Location")));
				this.outputGridPanel.Controls.AddRange(new System.Windows.Forms.Control[] {
																							  this.outputGridCaption,
																							  this.OutputGrid});
				this.outputGridPanel.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("OutputGrid.Dock")));
			}
			// 
			// GridSplitter
			// 
			this.GridSplitter.AccessibleDescription = resources.GetString("GridSplitter.AccessibleDescription");
			this.GridSplitter.AccessibleName = resources.GetString("GridSplitter.AccessibleName");
			this.GridSplitter.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("GridSplitter.Anchor")));
			this.GridSplitter.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("GridSplitter.BackgroundImage")));
			this.GridSplitter.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("GridSplitter.Dock")));
			this.GridSplitter.Enabled = ((bool)(resources.GetObject("GridSplitter.Enabled")));
			this.GridSplitter.Font = ((System.Drawing.Font)(resources.GetObject("GridSplitter.Font")));
			this.GridSplitter.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("GridSplitter.ImeMode")));
			this.GridSplitter.Location = ((System.Drawing.Point)(resources.GetObject("GridSplitter.Location")));
			this.GridSplitter.MinExtra = ((int)(resources.GetObject("GridSplitter.MinExtra")));
			this.GridSplitter.MinSize = ((int)(resources.GetObject("GridSplitter.MinSize")));
			this.GridSplitter.Name = "GridSplitter";
			this.GridSplitter.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("GridSplitter.RightToLeft")));
			this.GridSplitter.Size = ((System.Drawing.Size)(resources.GetObject("GridSplitter.Size")));
			this.GridSplitter.TabIndex = ((int)(resources.GetObject("GridSplitter.TabIndex")));
			this.GridSplitter.TabStop = false;
			this.GridSplitter.Visible = ((bool)(resources.GetObject("GridSplitter.Visible")));
			{
				int	CaptionHeight = 24;
				System.Drawing.ContentAlignment Alignment = System.Drawing.ContentAlignment.MiddleLeft;
				System.Drawing.Size inputGridSize = ((System.Drawing.Size)(resources.GetObject("InputGrid.Size")));
					
				// 
				// InputGrid
				// 
				this.InputGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
				this.InputGrid.ColumnHeadersDefaultCellStyle.WrapMode = DataGridViewTriState.False;
				this.InputGrid.AccessibleDescription = resources.GetString("InputGrid.AccessibleDescription");
				this.InputGrid.AccessibleName = resources.GetString("InputGrid.AccessibleName");
				this.InputGrid.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right);
				this.InputGrid.BackgroundColor = System.Drawing.SystemColors.Window;
				this.InputGrid.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("InputGrid.BackgroundImage")));
				this.InputGrid.BuddyGrid = null;
				this.InputGrid.BorderStyle = System.Windows.Forms.BorderStyle.None;
				this.inputGridCaption.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right);
				this.inputGridCaption.BackColor = System.Drawing.SystemColors.Control;
				this.inputGridCaption.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
				this.inputGridCaption.Font = normalMSSansSerif8Point;
				this.inputGridCaption.ForeColor = System.Drawing.SystemColors.ControlText;
				this.inputGridCaption.Text = resources.GetString("InputGrid.CaptionText");
				this.inputGridCaption.Location = new System.Drawing.Point(0, 0);
				this.inputGridCaption.Size = new System.Drawing.Size(inputGridSize.Width, CaptionHeight);
				this.inputGridCaption.TextAlign = Alignment;
				this.InputGrid.DataMember = "";
				this.InputGrid.Enabled = ((bool)(resources.GetObject("InputGrid.Enabled")));
				this.InputGrid.Font = ((System.Drawing.Font)(resources.GetObject("InputGrid.Font")));
				this.InputGrid.ColumnHeaderFont = normalMSSansSerif8Point;
				this.InputGrid.ColumnHeaderForeColor = System.Drawing.SystemColors.ControlText;
				this.InputGrid.HorizScrollBarVisible = false;
				this.InputGrid.IgnoreLayout = false;
				this.InputGrid.IgnoreScroll = false;
				this.InputGrid.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("InputGrid.ImeMode")));
				this.InputGrid.Location = new System.Drawing.Point(0, CaptionHeight);
				this.InputGrid.LookupTable = null;
				this.InputGrid.Name = "InputGrid";
				this.InputGrid.Output = false;
				this.InputGrid.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("InputGrid.RightToLeft")));
				this.InputGrid.Size = new System.Drawing.Size((inputGridSize.Width), (inputGridSize.Height - CaptionHeight));
				this.InputGrid.TabIndex = ((int)(resources.GetObject("InputGrid.TabIndex")));
				this.InputGrid.Visible = ((bool)(resources.GetObject("InputGrid.Visible")));
				this.InputGrid.KeyDown += new System.Windows.Forms.KeyEventHandler(this.KeyDownForHelp);
				// 
				// inputGridPanel
				// 
				this.inputGridPanel.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("InputGrid.Anchor")));
				this.inputGridPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
				this.inputGridPanel.Size = inputGridSize;
				this.inputGridPanel.Location = ((System.Drawing.Point)(resources.GetObject("InputGrid.Location")));
				this.inputGridPanel.Controls.AddRange(new System.Windows.Forms.Control[] {
																							 this.inputGridCaption,
																							 this.InputGrid});
				this.inputGridPanel.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("InputGrid.Dock")));
			}
			// 
			// CancelBtn
			// 
			this.CancelBtn.AccessibleDescription = resources.GetString("CancelBtn.AccessibleDescription");
			this.CancelBtn.AccessibleName = resources.GetString("CancelBtn.AccessibleName");
			this.CancelBtn.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("CancelBtn.Anchor")));
			this.CancelBtn.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("CancelBtn.BackgroundImage")));
			this.CancelBtn.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.CancelBtn.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("CancelBtn.Dock")));
			this.CancelBtn.Enabled = ((bool)(resources.GetObject("CancelBtn.Enabled")));
			this.CancelBtn.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("CancelBtn.FlatStyle")));
			this.CancelBtn.Font = ((System.Drawing.Font)(resources.GetObject("CancelBtn.Font")));
			this.CancelBtn.Image = ((System.Drawing.Image)(resources.GetObject("CancelBtn.Image")));
			this.CancelBtn.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("CancelBtn.ImageAlign")));
			this.CancelBtn.ImageIndex = ((int)(resources.GetObject("CancelBtn.ImageIndex")));
			this.CancelBtn.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("CancelBtn.ImeMode")));
			this.CancelBtn.Location = ((System.Drawing.Point)(resources.GetObject("CancelBtn.Location")));
			this.CancelBtn.Name = "CancelBtn";
			this.CancelBtn.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("CancelBtn.RightToLeft")));
			this.CancelBtn.Size = ((System.Drawing.Size)(resources.GetObject("CancelBtn.Size")));
			this.CancelBtn.TabIndex = ((int)(resources.GetObject("CancelBtn.TabIndex")));
			this.CancelBtn.Text = resources.GetString("CancelBtn.Text");
			this.CancelBtn.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("CancelBtn.TextAlign")));
			this.CancelBtn.Visible = ((bool)(resources.GetObject("CancelBtn.Visible")));
			this.CancelBtn.KeyDown += new System.Windows.Forms.KeyEventHandler(this.KeyDownForHelp);
			// 
			// HelpBtn
			// 
			this.HelpBtn.AccessibleDescription = resources.GetString("HelpBtn.AccessibleDescription");
			this.HelpBtn.AccessibleName = resources.GetString("HelpBtn.AccessibleName");
			this.HelpBtn.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("HelpBtn.Anchor")));
			this.HelpBtn.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("HelpBtn.BackgroundImage")));
			this.HelpBtn.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("HelpBtn.Dock")));
			this.HelpBtn.Enabled = ((bool)(resources.GetObject("HelpBtn.Enabled")));
			this.HelpBtn.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("HelpBtn.FlatStyle")));
			this.HelpBtn.Font = ((System.Drawing.Font)(resources.GetObject("HelpBtn.Font")));
			this.HelpBtn.Image = ((System.Drawing.Image)(resources.GetObject("HelpBtn.Image")));
			this.HelpBtn.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("HelpBtn.ImageAlign")));
			this.HelpBtn.ImageIndex = ((int)(resources.GetObject("HelpBtn.ImageIndex")));
			this.HelpBtn.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("HelpBtn.ImeMode")));
			this.HelpBtn.Location = ((System.Drawing.Point)(resources.GetObject("HelpBtn.Location")));
			this.HelpBtn.Name = "HelpBtn";
			this.HelpBtn.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("HelpBtn.RightToLeft")));
			this.HelpBtn.Size = ((System.Drawing.Size)(resources.GetObject("HelpBtn.Size")));
			this.HelpBtn.TabIndex = ((int)(resources.GetObject("HelpBtn.TabIndex")));
			this.HelpBtn.Text = resources.GetString("HelpBtn.Text");
			this.HelpBtn.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("HelpBtn.TextAlign")));
			this.HelpBtn.Visible = ((bool)(resources.GetObject("HelpBtn.Visible")));
			this.HelpBtn.Click += new System.EventHandler(this.HelpBtn_Click);
			this.HelpBtn.KeyDown += new System.Windows.Forms.KeyEventHandler(this.KeyDownForHelp);
			// 
			// AddPropertyBtn
			// 
			this.AddPropertyBtn.AccessibleDescription = resources.GetString("AddPropertyBtn.AccessibleDescription");
			this.AddPropertyBtn.AccessibleName = resources.GetString("AddPropertyBtn.AccessibleName");
			this.AddPropertyBtn.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("AddPropertyBtn.Anchor")));
			this.AddPropertyBtn.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("AddPropertyBtn.BackgroundImage")));
			this.AddPropertyBtn.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("AddPropertyBtn.Dock")));
			this.AddPropertyBtn.Enabled = ((bool)(resources.GetObject("AddPropertyBtn.Enabled")));
			this.AddPropertyBtn.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("AddPropertyBtn.FlatStyle")));
			this.AddPropertyBtn.Font = ((System.Drawing.Font)(resources.GetObject("AddPropertyBtn.Font")));
			this.AddPropertyBtn.Image = ((System.Drawing.Image)(resources.GetObject("AddPropertyBtn.Image")));
			this.AddPropertyBtn.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("AddPropertyBtn.ImageAlign")));
			this.AddPropertyBtn.ImageIndex = ((int)(resources.GetObject("AddPropertyBtn.ImageIndex")));
			this.AddPropertyBtn.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("AddPropertyBtn.ImeMode")));
			this.AddPropertyBtn.Location = ((System.Drawing.Point)(resources.GetObject("AddPropertyBtn.Location")));
			this.AddPropertyBtn.Name = "AddPropertyBtn";
			this.AddPropertyBtn.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("AddPropertyBtn.RightToLeft")));
			this.AddPropertyBtn.Size = ((System.Drawing.Size)(resources.GetObject("AddPropertyBtn.Size")));
			this.AddPropertyBtn.TabIndex = ((int)(resources.GetObject("AddPropertyBtn.TabIndex")));
			this.AddPropertyBtn.Text = resources.GetString("AddPropertyBtn.Text");
			this.AddPropertyBtn.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("AddPropertyBtn.TextAlign")));
			this.AddPropertyBtn.Visible = ((bool)(resources.GetObject("AddPropertyBtn.Visible")));
			this.AddPropertyBtn.Click += new System.EventHandler(this.AddPropertyBtn_Click);
			this.AddPropertyBtn.KeyDown += new System.Windows.Forms.KeyEventHandler(this.KeyDownForHelp);
			// 
			// ActionNameText
			// 
			this.ActionNameText.AccessibleDescription = resources.GetString("ActionNameText.AccessibleDescription");
			this.ActionNameText.AccessibleName = resources.GetString("ActionNameText.AccessibleName");
			this.ActionNameText.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("ActionNameText.Anchor")));
			this.ActionNameText.AutoSize = ((bool)(resources.GetObject("ActionNameText.AutoSize")));
			this.ActionNameText.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("ActionNameText.BackgroundImage")));
			this.ActionNameText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.ActionNameText.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("ActionNameText.Dock")));
			this.ActionNameText.Enabled = ((bool)(resources.GetObject("ActionNameText.Enabled")));
			this.ActionNameText.Font = ((System.Drawing.Font)(resources.GetObject("ActionNameText.Font")));
			this.ActionNameText.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("ActionNameText.ImeMode")));
			this.ActionNameText.Location = ((System.Drawing.Point)(resources.GetObject("ActionNameText.Location")));
			this.ActionNameText.MaxLength = ((int)(resources.GetObject("ActionNameText.MaxLength")));
			this.ActionNameText.Multiline = ((bool)(resources.GetObject("ActionNameText.Multiline")));
			this.ActionNameText.Name = "ActionNameText";
			this.ActionNameText.PasswordChar = ((char)(resources.GetObject("ActionNameText.PasswordChar")));
			this.ActionNameText.ReadOnly = true;
			this.ActionNameText.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("ActionNameText.RightToLeft")));
			this.ActionNameText.ScrollBars = ((System.Windows.Forms.ScrollBars)(resources.GetObject("ActionNameText.ScrollBars")));
			this.ActionNameText.Size = ((System.Drawing.Size)(resources.GetObject("ActionNameText.Size")));
			this.ActionNameText.TabIndex = ((int)(resources.GetObject("ActionNameText.TabIndex")));
			this.ActionNameText.TabStop = false;
			this.ActionNameText.Text = resources.GetString("ActionNameText.Text");
			this.ActionNameText.TextAlign = ((System.Windows.Forms.HorizontalAlignment)(resources.GetObject("ActionNameText.TextAlign")));
			this.ActionNameText.Visible = ((bool)(resources.GetObject("ActionNameText.Visible")));
			this.ActionNameText.WordWrap = ((bool)(resources.GetObject("ActionNameText.WordWrap")));
			this.ActionNameText.KeyDown += new System.Windows.Forms.KeyEventHandler(this.KeyDownForHelp);
			// 
			// ActionNameLabel
			// 
			this.ActionNameLabel.AccessibleDescription = resources.GetString("ActionNameLabel.AccessibleDescription");
			this.ActionNameLabel.AccessibleName = resources.GetString("ActionNameLabel.AccessibleName");
			this.ActionNameLabel.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("ActionNameLabel.Anchor")));
			this.ActionNameLabel.AutoSize = ((bool)(resources.GetObject("ActionNameLabel.AutoSize")));
			this.ActionNameLabel.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("ActionNameLabel.Dock")));
			this.ActionNameLabel.Enabled = ((bool)(resources.GetObject("ActionNameLabel.Enabled")));
			this.ActionNameLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.ActionNameLabel.Font = ((System.Drawing.Font)(resources.GetObject("ActionNameLabel.Font")));
			this.ActionNameLabel.Image = ((System.Drawing.Image)(resources.GetObject("ActionNameLabel.Image")));
			this.ActionNameLabel.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("ActionNameLabel.ImageAlign")));
			this.ActionNameLabel.ImageIndex = ((int)(resources.GetObject("ActionNameLabel.ImageIndex")));
			this.ActionNameLabel.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("ActionNameLabel.ImeMode")));
			this.ActionNameLabel.Location = ((System.Drawing.Point)(resources.GetObject("ActionNameLabel.Location")));
			this.ActionNameLabel.Name = "ActionNameLabel";
			this.ActionNameLabel.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("ActionNameLabel.RightToLeft")));
			this.ActionNameLabel.Size = ((System.Drawing.Size)(resources.GetObject("ActionNameLabel.Size")));
			this.ActionNameLabel.TabIndex = ((int)(resources.GetObject("ActionNameLabel.TabIndex")));
			this.ActionNameLabel.Text = resources.GetString("ActionNameLabel.Text");
			this.ActionNameLabel.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("ActionNameLabel.TextAlign")));
			this.ActionNameLabel.Visible = ((bool)(resources.GetObject("ActionNameLabel.Visible")));
			// 
			// splitter1
			// 
			this.splitter1.AccessibleDescription = resources.GetString("splitter1.AccessibleDescription");
			this.splitter1.AccessibleName = resources.GetString("splitter1.AccessibleName");
			this.splitter1.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("splitter1.Anchor")));
			this.splitter1.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("splitter1.BackgroundImage")));
			this.splitter1.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("splitter1.Dock")));
			this.splitter1.Enabled = ((bool)(resources.GetObject("splitter1.Enabled")));
			this.splitter1.Font = ((System.Drawing.Font)(resources.GetObject("splitter1.Font")));
			this.splitter1.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("splitter1.ImeMode")));
			this.splitter1.Location = ((System.Drawing.Point)(resources.GetObject("splitter1.Location")));
			this.splitter1.MinExtra = ((int)(resources.GetObject("splitter1.MinExtra")));
			this.splitter1.MinSize = ((int)(resources.GetObject("splitter1.MinSize")));
			this.splitter1.Name = "splitter1";
			this.splitter1.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("splitter1.RightToLeft")));
			this.splitter1.Size = ((System.Drawing.Size)(resources.GetObject("splitter1.Size")));
			this.splitter1.TabIndex = ((int)(resources.GetObject("splitter1.TabIndex")));
			this.splitter1.TabStop = false;
			this.splitter1.Visible = ((bool)(resources.GetObject("splitter1.Visible")));
			// 
			// AuditBtn
			// 
			this.AuditBtn.AccessibleDescription = resources.GetString("AuditBtn.AccessibleDescription");
			this.AuditBtn.AccessibleName = resources.GetString("AuditBtn.AccessibleName");
			this.AuditBtn.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("AuditBtn.Anchor")));
			this.AuditBtn.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("AuditBtn.BackgroundImage")));
			this.AuditBtn.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("AuditBtn.Dock")));
			this.AuditBtn.Enabled = ((bool)(resources.GetObject("AuditBtn.Enabled")));
			this.AuditBtn.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("AuditBtn.FlatStyle")));
			this.AuditBtn.Font = ((System.Drawing.Font)(resources.GetObject("AuditBtn.Font")));
			this.AuditBtn.Image = ((System.Drawing.Image)(resources.GetObject("AuditBtn.Image")));
			this.AuditBtn.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("AuditBtn.ImageAlign")));
			this.AuditBtn.ImageIndex = ((int)(resources.GetObject("AuditBtn.ImageIndex")));
			this.AuditBtn.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("AuditBtn.ImeMode")));
			this.AuditBtn.Location = ((System.Drawing.Point)(resources.GetObject("AuditBtn.Location")));
			this.AuditBtn.Name = "AuditBtn";
			this.AuditBtn.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("AuditBtn.RightToLeft")));
			this.AuditBtn.Size = ((System.Drawing.Size)(resources.GetObject("AuditBtn.Size")));
			this.AuditBtn.TabIndex = ((int)(resources.GetObject("AuditBtn.TabIndex")));
			this.AuditBtn.Text = resources.GetString("AuditBtn.Text");
			this.AuditBtn.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("AuditBtn.TextAlign")));
			this.AuditBtn.Visible = ((bool)(resources.GetObject("AuditBtn.Visible")));
			this.AuditBtn.Click += new System.EventHandler(this.AuditBtn_Click);
			this.AuditBtn.KeyDown += new System.Windows.Forms.KeyEventHandler(this.KeyDownForHelp);
			// 
			// LookupDialog
			// 
			this.AcceptButton = this.OkBtn;
			this.AccessibleDescription = resources.GetString("$this.AccessibleDescription");
			this.AccessibleName = resources.GetString("$this.AccessibleName");
			this.AutoScaleBaseSize = ((System.Drawing.Size)(resources.GetObject("$this.AutoScaleBaseSize")));
			this.AutoScroll = ((bool)(resources.GetObject("$this.AutoScroll")));
			this.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("$this.AutoScrollMargin")));
			this.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("$this.AutoScrollMinSize")));
			this.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("$this.BackgroundImage")));
			this.CancelButton = this.CancelBtn;
			this.ClientSize = ((System.Drawing.Size)(resources.GetObject("$this.ClientSize")));
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
			this.OkBtn,
			this.GridPanel,
			this.CancelBtn,
			this.HelpBtn,
			this.AddPropertyBtn,
			this.ActionNameText,
			this.ActionNameLabel,
			this.AuditBtn});
			this.Enabled = ((bool)(resources.GetObject("$this.Enabled")));
			this.Font = ((System.Drawing.Font)(resources.GetObject("$this.Font")));
			this.HelpButton = true;
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("$this.ImeMode")));
			this.Location = ((System.Drawing.Point)(resources.GetObject("$this.Location")));
			this.MaximizeBox = false;
			this.MaximumSize = ((System.Drawing.Size)(resources.GetObject("$this.MaximumSize")));
			this.MinimizeBox = false;
			this.MinimumSize = ((System.Drawing.Size)(resources.GetObject("$this.MinimumSize")));
			this.Name = LookupDialog.msRegistryKeyName;
			this.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("$this.RightToLeft")));
			this.ShowInTaskbar = false;
			this.StartPosition = ((System.Windows.Forms.FormStartPosition)(resources.GetObject("$this.StartPosition")));
			this.Text = resources.GetString("$this.Text");
			this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.KeyDownForHelp);
			this.Closing += new CancelEventHandler(LookupDialog_Closing);
			this.Load += new System.EventHandler(this.LookupTableDialog_Load);
			this.GridPanel.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.OutputGrid)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.InputGrid)).EndInit();
			this.ResumeLayout(false);
		}
	#endregion

	/// <summary>
	/// Runs for every close reason. The blank input column is removed even when the dialog is
	/// cancelled.
	/// </summary>
	private void LookupDialog_Closing(object sender, System.ComponentModel.CancelEventArgs e)
	{
		// No matter what the end result is, remove the potential
		// bogus data column
		InputGrid.RemoveBlankColumn();
		
		// Only an OK close validates and saves; other results close and leave the table unsaved.
		if (this.DialogResult == DialogResult.OK)
		{
			if (!Validate(true))
			{
				// cannot close ...
				e.Cancel = true;	
				return;
			}


			ArrayList inputs = InputGrid.GetColumnOrder();
			ArrayList outputs = OutputGrid.GetColumnOrder();

			// Save receives the input columns in their on-screen order followed by the output
			// columns, together with the input grid's row order.
			inputs.AddRange(outputs);

			ArrayList rowOrdering = InputGrid.GetRowOrder();
			// A failed save cancels the close so the user keeps the edits in the dialog.
			if ( !mLookupTable.Save(rowOrdering,inputs) )
			{
				// Couldn't save
				e.Cancel = true;
				return;
			}

			// The layout is written only after the table has been saved successfully.
			SaveSettings();
		}
	}

	protected override bool ProcessCmdKey(ref Message msg, Keys keyData)
	{
		// During a cell edit, Escape only ends that edit, moves focus to the grid's parent panel
		// and returns true. This stops the form's CancelButton from closing the dialog, so a
		// second Escape is needed to cancel.
		if ((keyData & Keys.KeyCode) == Keys.Escape)
		{
			if (InputGrid.IsCurrentCellInEditMode)
			{
				InputGrid.EndEdit();
				if( InputGrid.Parent is Control)
					InputGrid.Parent.Focus();
				return true;
			}
			if (OutputGrid.IsCurrentCellInEditMode)
			{
				OutputGrid.EndEdit();
				if( OutputGrid.Parent is Control)
					OutputGrid.Parent.Focus();
				return true;
			}
		}
		return base.ProcessCmdKey(ref msg, keyData);
	}

	/// <summary>
	/// Private handler for KeyDown Event 
	/// to check for F1 and invoke help
	/// </summary>
	/// <param name="sender">
	/// Event sender
	/// </param>
	/// <param name="e">
	/// Event Args
	/// </param>
	private void KeyDownForHelp(object sender, KeyEventArgs e)
	{
		// Only a plain F1 counts. InitializeComponent wires this handler to the buttons, both
		// grids, the name box and the form, and Handled keeps the key from being processed
		// further.
		if ((e.KeyCode == Keys.F1) && (e.Modifiers == Keys.None))
		{
			HelpBtn_Click(sender,e);
			e.Handled = true;
		}
	}
}
}
