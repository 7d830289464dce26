using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Data;
using System.Windows.Forms;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.Windows;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Internal.Forms;
using Autodesk.AutoCAD.Internal;
using Autodesk.Windows;
using Autodesk.Windows.Forms;

using ResultBuffer = Autodesk.AutoCAD.DatabaseServices.ResultBuffer;
using Application = Autodesk.AutoCAD.ApplicationServices.Application;


namespace Autodesk.AutoCAD.ScaleList
{
///<summary>
///ScaleListForm
///
///Provides the ScaleList custom dialog box functionality.
///</summary>
public class ScaleListForm : Autodesk.Windows.Palettes.Highlight.HighlightableForm, System.Windows.Forms.IMessageFilter, IInPlaceEditUpdater
{
    #region incorporate Palettes' scaling radar
    [Flags]
    private enum ScaleType
    {
        Invalidity = 0,
        Normal = 1,
        Referenced = 2,
        Xref = 4
    }
    private ScaleType selectionType;
    private bool IsSelContains(ScaleType scaleType)
    {
        // All bits of scaleType must be set. Invalidity is 0, so testing it always returns true.
        return (selectionType & scaleType) == scaleType;
    }
    #endregion
    #region Declarations

    /**
    * statusLabels is a six element array of strings.  It contains
    * custom text for in-place editing.  The text is used mixed in
    * between scale values while singular or plural depending upon
    * the value being singular or plural.
    * [0] : the text used with value 1 at the end of the paper space line
    * [1] : the text used with values other than 1 at the end of the paper space line
    * [2] : the text used at the beginning of the paper line label
    * [3] : the text used with value 1 at the end of the model space line
    * [4] : the text used with values other than 1 at the end of the model space line
    * [5] : the text used at the beginning of the model space line label
    */
    public static string[] statusLabels = new string[6];

    // OldScaleStrList is the list of scale strings currently loaded in the dialog box.
    // This is the same list that was loaded when the dialog box was first invoked.
    public static List<string> mOldScaleStrList = new List<string>();

    // mScaleStrList is the updated list of scale strings created by the user.
    public static List<string> mScaleStrList = new List<string>();

    // mScaleList is the list of scale values created by the user.
    // These are the same size as mScaleStrList.
    // the mScaleStrList[0] has the value of mScaleList[0], mScaleStrList[1] has
    // the value of mScaleList[1], etc...
    public static List<double> mScaleNumList = new List<double>();
    public static List<double> mScaleDenomList = new List<double>();

    /// <summary>
    /// Slot 0 holds the imperial list and slot 1 the metric list, matching the MEASUREMENT rule in
    /// the constructor.
    /// </summary>
    public static ScaleListData[] mScales = new ScaleListData[2];

    // editting flag - to determine if the in place editor is active
    private bool editting = false;

    // scaleCount is the number of scale values and strings that are in the
    // mScaleStrList and mScaleList lists.
    public static int scaleCount = 0;

    // id's of scales that are currently referenced by entities in the drawing
    public static ObjectIdCollection scaleReferencedIds = new ObjectIdCollection();

    // string representations of scales that are referenced by entities in the drawing
    public static List<string> scaleReferencedStr = new List<string>();

    // count of scales that are referenced by entities in the drawing
    public static int [] scaleReferencedCount = new int[1];
    public static string unitScaleName = "";

    // String of List.Varies flag.
    private string varies = "";

    //edit index used in in-place editing
    public static int editIndex = -1;

    // a few fuzziness functions for floating point zero and equality
    private const double fuzz = 1.0E-06;

    private System.Windows.Forms.Button Down;
    private System.Windows.Forms.Button Up;
    private System.Windows.Forms.Button Delete;
    private System.Windows.Forms.Button Add;
    private System.Windows.Forms.Button ResetButton;
    private System.Windows.Forms.Button EditButton;
    private System.Windows.Forms.Button OK;
    private System.Windows.Forms.Button Cancel;
    private System.Windows.Forms.Button Help;
    public System.Windows.Forms.ListBox ScaleListBox;
    private System.Windows.Forms.GroupBox ScaleGroup;
    private System.Windows.Forms.Label ScaleLabel;
    private System.Windows.Forms.RadioButton Imperial;
    private System.Windows.Forms.RadioButton Metric;

    private InPlaceEditControl iptextBox;

    private System.ComponentModel.Container components = null;

    public static int mMeasurement = 0;

    public static bool mEditDefaultScales = false;
    private List<string> xrefScales = new List<string>();
    #endregion

    #region ScaleListForm Constructors, Destructors, and Methods
    public ScaleListForm(bool editDefaultScales, int measurement)
        : base()
    {
        InitializeComponent();

        //
        // Initialize controls
        //

        // set up the status strings
        new System.Resources.ResourceManager(typeof(ScaleListStrings));

        statusLabels[0] = ResourceUtil.GetString(typeof(ScaleListStrings), "$this.statusPaperSingle");
        statusLabels[1] = ResourceUtil.GetString(typeof(ScaleListStrings), "$this.statusPaperPlural");
        statusLabels[2] = ResourceUtil.GetString(typeof(ScaleListStrings), "$this.statusPaperLabel");
        statusLabels[3] = ResourceUtil.GetString(typeof(ScaleListStrings), "$this.statusDrawingSingle");
        statusLabels[4] = ResourceUtil.GetString(typeof(ScaleListStrings), "$this.statusDrawingPlural");
        statusLabels[5] = ResourceUtil.GetString(typeof(ScaleListStrings), "$this.statusDrawingLabel");

        varies = ResourceUtil.GetString(typeof(ScaleListStrings), "$this.statusVaries");

        Closing += new CancelEventHandler(ScaleListForm_Closing);
        HelpRequested += new System.Windows.Forms.HelpEventHandler(this.Help_Click);
        mEditDefaultScales = editDefaultScales;

        //
        // This is a loop of allocating objects.  it is required as the lists
        // mScales[#] are not initialized otherwise.
        //
        for (int i = 0; i < mScales.GetLength(0); i++)
            mScales[i] = new ScaleListData();

        if (editDefaultScales)
        {
            // Now check for editing default scales.
            Text = ResourceUtil.GetString(typeof(ScaleListStrings), "IDS_EDIT_DEFAULT_SCALES");
            // -1 keeps radioButton_CheckedChanged from swapping lists while the radio buttons are
            // set below. That handler only acts when mMeasurement is 0 or more.
            mMeasurement = -1;

            // Must make this check before loading defaults in order to force defaults from MEASUREMENT
            // system variable.
            // zero                 imperial
            // non-zero        metric
            if (0 == measurement)
                Imperial.Checked = true;
            else
                Metric.Checked = true;
        }
        else
        {
            //
            // Hide the radio buttons
            //
            Metric.Visible = false;
            Imperial.Visible = false;
            ChangeControlSize(this);
            ChangeControlSize(ScaleGroup);
            ChangeControlLocation(ScaleListBox);
            ChangeControlLocation(Add);
            ChangeControlLocation(EditButton);
            ChangeControlLocation(Up);
            ChangeControlLocation(Down);
            ChangeControlLocation(Delete);
            ChangeControlLocation(ResetButton);
            ChangeControlLocation(ScaleLabel);
            ChangeControlLocation(OK);
            ChangeControlLocation(Cancel);
            ChangeControlLocation(Help);
        }
        // The real value is set only after the radio buttons are checked. Anything outside
        // 0..mScales length-1 falls back to 0, so mScales[mMeasurement] stays in range.
        mMeasurement = measurement;
        if (mMeasurement < 0 || mMeasurement >= mScales.GetLength(0))
            mMeasurement = 0;

        //
        // Load the Scales from the database
        //        
        restoreData(true, false);
        
        //
        // Init UI
        //
        ScaleListBox.SetSelected(0, true);

        //
        // set up in place editing on the scale list box
        //
        iptextBox = new InPlaceEditControl(this);
        iptextBox.BorderStyle = BorderStyle.Fixed3D;
        ScaleListBox.Controls.Add(iptextBox);
        toolTip_ = new ListBoxToolTip();
        toolTip_.Initialize(ScaleListBox);
    }

    // Clean up any resources being used.
    protected override void Dispose (bool disposing)
    {
        if (disposing)
            if (components != null)
                components.Dispose();
        base.Dispose(disposing);
    }

    protected override void ScaleControl(SizeF factor, BoundsSpecified specified)
    {
        base.ScaleControl(factor, specified);
        this.OnScaleControl(factor);
    }


    private void InitializeComponent()
    {
        System.ComponentModel.ComponentResourceManager iResources = new System.ComponentModel.ComponentResourceManager(typeof(ScaleListForm));

        this.ScaleGroup = new System.Windows.Forms.GroupBox();
        this.Imperial = new System.Windows.Forms.RadioButton();
        this.Metric = new System.Windows.Forms.RadioButton();
        this.ScaleLabel = new System.Windows.Forms.Label();
        this.Down = new System.Windows.Forms.Button();
        this.Up = new System.Windows.Forms.Button();
        this.ResetButton = new System.Windows.Forms.Button();
        this.Delete = new System.Windows.Forms.Button();
        this.EditButton = new System.Windows.Forms.Button();
        this.Add = new System.Windows.Forms.Button();
        this.ScaleListBox = new System.Windows.Forms.ListBox();
        this.OK = new System.Windows.Forms.Button();
        this.Cancel = new System.Windows.Forms.Button();
        this.Help = new System.Windows.Forms.Button();
        this.ScaleGroup.SuspendLayout();
        this.SuspendLayout();
        // 
        // ScaleGroup
        // 
        this.ScaleGroup.Controls.AddRange(new System.Windows.Forms.Control[] {
            this.Imperial,
            this.Metric,
            this.ScaleLabel,
            this.Down,
            this.Up,
            this.ResetButton,
            this.Delete,
            this.EditButton,
            this.Add,
            this.ScaleListBox});
        this.ScaleGroup.FlatStyle = System.Windows.Forms.FlatStyle.System;
        iResources.ApplyResources(this.ScaleGroup, "ScaleGroup");
        this.ScaleGroup.Name = "ScaleGroup";
        this.ScaleGroup.TabStop = false;
        // 
        // Imperial
        // 
        iResources.ApplyResources(this.Imperial, "Imperial");
        this.Imperial.Name = "Imperial";
        this.Imperial.TabStop = true;
        this.Imperial.UseVisualStyleBackColor = true;
        this.Imperial.CheckedChanged += new System.EventHandler(this.radioButton_CheckedChanged);
        // 
        // Metric
        // 
        iResources.ApplyResources(this.Metric, "Metric");
        this.Metric.Name = "Metric";
        this.Metric.TabStop = true;
        this.Metric.UseVisualStyleBackColor = true;
        // 
        // ScaleLabel
        // 
        this.ScaleLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
        iResources.ApplyResources(this.ScaleLabel, "ScaleLabel");
        this.ScaleLabel.Name = "ScaleLabel";
        // 
        // Down
        // 
        iResources.ApplyResources(this.Down, "Down");
        this.Down.Name = "Down";
        this.Down.Click += new System.EventHandler(this.Down_Click);
        this.Down.KeyDown += new System.Windows.Forms.KeyEventHandler(this.OnKeyDown);
        // 
        // Up
        // 
        iResources.ApplyResources(this.Up, "Up");
        this.Up.Name = "Up";
        this.Up.Click += new System.EventHandler(this.Up_Click);
        this.Up.KeyDown += new System.Windows.Forms.KeyEventHandler(this.OnKeyDown);
        // 
        // ResetButton
        // 
        iResources.ApplyResources(this.ResetButton, "ResetButton");
        this.ResetButton.Name = "ResetButton";
        this.ResetButton.Click += new System.EventHandler(this.Reset_Click);
        this.ResetButton.KeyDown += new System.Windows.Forms.KeyEventHandler(this.OnKeyDown);
        // 
        // Delete
        // 
        iResources.ApplyResources(this.Delete, "Delete");
        this.Delete.Name = "Delete";
        this.Delete.Click += new System.EventHandler(this.Delete_Click);
        this.Delete.KeyDown += new System.Windows.Forms.KeyEventHandler(this.OnKeyDown);
        // 
        // EditButton
        // 
        iResources.ApplyResources(this.EditButton, "EditButton");
        this.EditButton.Name = "EditButton";
        this.EditButton.Click += new System.EventHandler(this.Edit_Click);
        this.EditButton.KeyDown += new System.Windows.Forms.KeyEventHandler(this.OnKeyDown);
        // 
        // Add
        // 
        iResources.ApplyResources(this.Add, "Add");
        this.Add.Name = "Add";
        this.Add.Click += new System.EventHandler(this.Add_Click);
        this.Add.KeyDown += new System.Windows.Forms.KeyEventHandler(this.OnKeyDown);
        // 
        // ScaleListBox
        // 
        iResources.ApplyResources(this.ScaleListBox, "ScaleListBox");
        this.ScaleListBox.Name = "ScaleListBox";
        this.ScaleListBox.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended;
        this.ScaleListBox.SelectedIndexChanged += new System.EventHandler(this.OnSelectionChanged);
        this.ScaleListBox.DoubleClick += new System.EventHandler(this.OnDoubleClick);
        this.ScaleListBox.KeyDown += new System.Windows.Forms.KeyEventHandler(this.OnKeyDown);
        // 
        // OK
        // 
        this.OK.DialogResult = System.Windows.Forms.DialogResult.OK;
        iResources.ApplyResources(this.OK, "OK");
        this.OK.Name = "OK";
        this.OK.Click += new System.EventHandler(this.OK_Click);
        this.OK.KeyDown += new System.Windows.Forms.KeyEventHandler(this.OnKeyDown);
        // 
        // Cancel
        // 
        this.Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
        iResources.ApplyResources(this.Cancel, "Cancel");
        this.Cancel.Name = "Cancel";
        this.Cancel.Click += new System.EventHandler(this.Cancel_Click);
        this.Cancel.KeyDown += new System.Windows.Forms.KeyEventHandler(this.OnKeyDown);
        // 
        // Help
        // 
        this.Help.Cursor = System.Windows.Forms.Cursors.Default;
        iResources.ApplyResources(this.Help, "Help");
        this.Help.Name = "Help";
        this.Help.Click += new System.EventHandler(this.Help_Click);
        this.Help.KeyDown += new System.Windows.Forms.KeyEventHandler(this.OnKeyDown);
        // 
        // ScaleListForm
        // 
        this.AcceptButton = this.OK;
        iResources.ApplyResources(this, "$this");
        this.CancelButton = this.Cancel;
        this.Controls.AddRange(new System.Windows.Forms.Control[] {
            this.Help,
            this.Cancel,
            this.OK,
            this.ScaleGroup});
        this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
        this.MaximizeBox = false;
        this.MinimizeBox = false;
        this.Name = "ScaleListForm";
        this.ShowInTaskbar = false;
        this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide;
        this.EnableDefaultAutoScale(System.Windows.Forms.AutoScaleMode.Dpi, true);

        this.Load += new EventHandler(ScaleListForm_Load);
        this.ScaleGroup.ResumeLayout(false);
        this.ScaleGroup.PerformLayout();
        this.ResumeLayout(false);

    }

    DialogResult ShowModalDialogHelper(Form dialog)
    {
        // remove message filtering on this form
        // so child controls get mouse and keyboard messages
        System.Windows.Forms.Application.RemoveMessageFilter(this);
        DialogResult ret = Application.ShowModalDialog(this, dialog);
        System.Windows.Forms.Application.AddMessageFilter(this);
        return ret;
    }

    DialogResult MessageBoxHelper(String text, MessageBoxButtons buttons, MessageBoxIcon icon)
    {
        // remove message filtering on this form
        // so child controls get mouse and keyboard messages
        System.Windows.Forms.Application.RemoveMessageFilter(this);
        DialogResult ret = MessageBox.Show(text, HostApplicationServices.Current.Product, buttons, icon);
        System.Windows.Forms.Application.AddMessageFilter(this);
        return ret;
    }

    DialogResult MessageBoxHelper(String text)
    {
        // remove message filtering on this form
        // so child controls get mouse and keyboard messages
        System.Windows.Forms.Application.RemoveMessageFilter(this);
        DialogResult ret = MessageBox.Show(text, HostApplicationServices.Current.Product);
        System.Windows.Forms.Application.AddMessageFilter(this);
        return ret;
    }

    private void ScaleListForm_Load(object sender, System.EventArgs e)
    {
        System.Windows.Forms.Application.AddMessageFilter(this);
    }

    private void ScaleListForm_Closing(object sender, System.ComponentModel.CancelEventArgs e)
    {
        // if the in place editor is visible, cancel the closing of the dialog
        // and return
        // this is here just in case the user presses the "X" button in the upper
        // corner of the dialog while in place editing is still active.
        if (iptextBox.Visible == true)
        {
            // Closing is blocked while the in-place editor is visible, so a half-typed name is
            // never left pending on a closed form.
            e.Cancel = true;
            return;
        }

        // remove message filtering on this form
        // so other forms and apps get the message
        System.Windows.Forms.Application.RemoveMessageFilter(this);
    }

    private bool HandleKeyDown(Keys keyCode)
    {
        if (keyCode == Keys.F2)
        {
            StartInPlaceRename();
            return true;
        }
        else if (keyCode == Keys.Delete)
        {
            DeleteSelection();
            return true;
        }

        return false;
    }

    public bool PreFilterMessage(ref System.Windows.Forms.Message m)
    {
        // if we are not in place editing and the form has focus then
        if ((iptextBox.Visible == false) && (m.Msg == 0x100) && ContainsFocus)
        {
            // 0x100 is the Windows key-down message. WParam holds the virtual key, and the mask
            // strips modifier bits so that F2 and Delete compare cleanly.
            Keys keyCode = (Keys)(int)m.WParam & Keys.KeyCode;
            // Returning true swallows the key so the focused control never sees it. Any other key
            // is passed on.
            return HandleKeyDown(keyCode);
        }
        return false;
    }

    // IsReferencedScale() returns true if the scale string parameter is a scale that is
    // referenced by drawing entities.
    public static
    bool IsReferencedScale(string scaleName, double num, double denom)
    {
        // if the scaleName matches one of the referenced scales, return true
        for (int i = 0; i < scaleReferencedCount[0]; i++)
        {
            // Matching ignores case throughout, so "1:2" and "1:2 " are different while "ABC" and
            // "abc" are the same.
            if (string.Compare(scaleReferencedStr[i], scaleName, StringComparison.OrdinalIgnoreCase) == 0)
                return true;
        }
        // if we're editting default scale list, is the scale referenced 
        // within a different list than the one currently selected i.e. metric/imperial
        if (mEditDefaultScales)
        {
            for (int i = 0; i < mScales.GetLength(0); i++)
            {
                if (i != mMeasurement)
                {
                    if (string.Compare(mScales[i].unitScaleName, scaleName, StringComparison.OrdinalIgnoreCase) == 0)
                    {
                        for (int j = 0; j < mScales[i].scaleCount; j++)
                        {
                            if (string.Compare(mScales[i].mScaleStrList[j], scaleName, StringComparison.OrdinalIgnoreCase) == 0)
                            {
                                // As in IsExistingScale, a same-named scale in the other list
                                // counts only when its ratio differs by more than the fuzz.
                                if (!fuzzyZero(mScales[i].mScaleNumList[j] - num) || !fuzzyZero(mScales[i].mScaleDenomList[j] - denom))
                                {
                                    return true;
                                }
                            }
                        }
                    }
                }
            }
        }
        return false;
    }

    static void ChangeControlSize(Control cntl)
    {
        Size cntlSize = cntl.Size;
        // The hidden radio buttons leave a 22-pixel strip. The form and group shrink by that
        // height and the controls below move up by the same amount.
        cntlSize.Height -= 22;
        cntl.Size = cntlSize;
    }

    static void ChangeControlLocation(Control cntl)
    {
        Point cntlLocation = cntl.Location;
        cntlLocation.Y -= 22;
        cntl.Location = cntlLocation;
    }
    // IsExistingScale() returns true if the scale string parameter is a scale that is
    // already defined in the scale strings lists.
    public static
        bool IsExistingScale(string scaleName, double num, double denom)
    {
        bool ret = false;

        //
        // check to see whether the given scaleName already exists in any
        // of the scale string lists.
        //
        for (int i = 0; i < scaleCount; i++)
        {
            // The entry being renamed is skipped so it does not count as a duplicate of itself.
            if (i == editIndex)
                continue;
            if (string.Compare(mScaleStrList[i], scaleName, StringComparison.OrdinalIgnoreCase) == 0)
            {
                ret = true;
                break;
            }
        }

        // default scales can only be edit by editDefaults, this metric/imperial intersection rule does
        // not apply to normal implicit zoom based scales
        if (mEditDefaultScales)
        {
            for (int i = 0; i < mScales.GetLength(0); i++)
            {
                // skip the current one
                if (i == mMeasurement)
                    continue;
                for (int j = 0; j < mScales[i].scaleCount; j++)
                {
                    if (string.Compare(mScales[i].mScaleStrList[j], scaleName, StringComparison.OrdinalIgnoreCase) == 0)
                    {
                        // In the other measurement list, a matching name only conflicts when its
                        // values differ. The same name with the same ratio may live in both lists.
                        if (!fuzzyZero(mScales[i].mScaleNumList[j] - num) || !fuzzyZero(mScales[i].mScaleDenomList[j] - denom))
                        {
                            ret = true;
                            break;
                        }
                    }
                }
            }
        }
        return ret;
    }

    void AddOrReplaceScale(string scaleName, double num, double denom)
    {
        // Add to the scale list
        int editIndex = -1;

        for (int i = 0; (i < scaleCount) && (editIndex < 0); i++)
        {
            // A name that is already present, ignoring case, keeps its position and only takes the
            // new numerator and denominator.
            if (string.Compare(mScaleStrList[i], scaleName, StringComparison.OrdinalIgnoreCase) == 0)
            {
                mScaleNumList[i] = num;
                mScaleDenomList[i] = denom;
                editIndex = i;
                break;
            }
        }
        if (editIndex < 0)
        {
            // A new scale goes just after the current selection. With no selection, SelectedIndex
            // is -1 and the scale goes to the top.
            editIndex = ScaleListBox.SelectedIndex + 1;

            // check to see if the selected index was the last one, if so reset it to the end
            if (editIndex < 0 || editIndex > scaleCount)
                editIndex = scaleCount;

            scaleCount++;
            // The old-name list gets the new name too, so all four lists stay parallel and the new
            // entry reads as unrenamed on save.
            mOldScaleStrList.Insert(editIndex, scaleName); 
            mScaleStrList.Insert(editIndex, scaleName);
            mScaleNumList.Insert(editIndex, num);
            mScaleDenomList.Insert(editIndex, denom);
        }
        
        // reload the List Box
        ScaleListBox.Items.Clear();
        for (int i = 0; i < scaleCount; i++)
        {
            ScaleListBox.Items.Add(mScaleStrList[i]);
        }

        ScaleListBox.SetSelected(editIndex, true);
        // In default-scale editing, a scale with the same name in the other measurement list is
        // given the same values, keeping the two lists consistent.
        if (mEditDefaultScales)
        {
            // check for the scale string in the other measurement scales.
            for (int i = 0; i < mScales.GetLength(0); i++)
            {
                // skip the current one
                if (i == mMeasurement)
                    continue;
                for (int j = 0; j < mScales[i].scaleCount; j++)
                {
                    if (string.Compare(mScales[i].mScaleStrList[j], scaleName, StringComparison.OrdinalIgnoreCase) == 0)
                    {
                        mScales[i].mScaleNumList[j] = num;
                        mScales[i].mScaleDenomList[j] = denom;
                        break;
                    }
                }
            }
        }
    }
    private void Add_Click(object sender, System.EventArgs e)
    {
        //
        // Express scale is specified via Name/Num/Den combination.
        //
        editting = true;        
        //
        // editIndex needs to be set to -1 here so the initial resolution
        // doesn't think that we're editting a scale.
        //
        editIndex = -1;
        ScaleListAdd dlg = new ScaleListAdd(xrefScales, mMeasurement);
        ShowModalDialogHelper(dlg);
        // An empty name or a non-positive numerator or denominator means the add dialog was
        // dismissed, so nothing is added.
        if (dlg.outString.Length > 0 && dlg.outNum > 0.0 && dlg.outDenom > 0.0)
            AddOrReplaceScale(dlg.outString, dlg.outNum, dlg.outDenom);
        editting = false;
    }

    private void Edit_Click(object sender, System.EventArgs e)
    {
        editting = true;
        // Edit is enabled only for a single selection, so SelectedIndex is that one scale.
        editIndex = ScaleListBox.SelectedIndex;

        bool isRef = false;
        string origStr = mScaleStrList[editIndex];
        for (int k = 0; k < scaleReferencedCount[0]; k++)
        {
            if (string.Compare(scaleReferencedStr[k], origStr, StringComparison.OrdinalIgnoreCase) == 0)
                isRef = true;
        }

        ScaleListEdit edlg = new ScaleListEdit(isRef);

        ShowModalDialogHelper(edlg);
        // The same output test applies here. Nothing changes unless the edit dialog returned a
        // full, positive ratio.
        if (edlg.outString.Length > 0 && edlg.outNum > 0.0 && edlg.outDenom > 0.0)
        {
            string origname = mScaleStrList[editIndex];

            //
            // Add expressed scale to the strlists.
            //
            mScaleStrList[editIndex] = edlg.outString;
            mScaleNumList[editIndex] = edlg.outNum;
            mScaleDenomList[editIndex] = edlg.outDenom;

            UpdateReferencedScaleStrings(origname, edlg.outString);

            // reload the List Box
            ScaleListBox.Items.Clear();
            for (int i = 0; i < scaleCount; i++)
                ScaleListBox.Items.Add(mScaleStrList[i]);
            ScaleListBox.SetSelected(editIndex, true);
        }
        editting = false;
    }

    private void DeleteSelection()
    {
        using (new CWaitCursor())
        {
            if (editting)
            {
                return;
            }

            if (IsSelContains(ScaleType.Xref))
            {
                return;
            }

            if (!IsSelContains(ScaleType.Normal))
            {
                return;
            }
            //
            // if the user selects a reference scale to remove, they will be
            // asked if they really want to remove the scale, or cancel the
            // command.
            //
            if (IsSelContains(ScaleType.Referenced))
            {
                if (MessageBoxHelper(ResourceUtil.FormatByLocale(typeof(ScaleListStrings), "IDS_DEL_REFSCALE_MSG"),
                                     MessageBoxButtons.YesNo,
                                     MessageBoxIcon.Warning) != DialogResult.Yes)
                {
                    return;
                }
            }

            int selectionCount = ScaleListBox.SelectedIndices.Count;
            int selectIndex = 0;
            // Selected indices are walked from last to first so that each RemoveAt leaves the
            // lower, not yet visited indices where they were.
            for (int i = selectionCount; i > 0; i--)
            {
                selectIndex = ScaleListBox.SelectedIndices[i - 1];

                // A mixed selection is allowed through, but any referenced scale in it is skipped
                // here and stays in the list.
                if (!IsReferencedScale(mScaleStrList[selectIndex]))
                {
                    mOldScaleStrList.RemoveAt(selectIndex);
                    mScaleStrList.RemoveAt(selectIndex);
                    mScaleNumList.RemoveAt(selectIndex);
                    mScaleDenomList.RemoveAt(selectIndex);
                    scaleCount--;
                }
            }

            // reload the List Box
            ScaleListBox.Items.Clear();
            for (int i = 0; i < scaleCount; i++)
                ScaleListBox.Items.Add(mScaleStrList[i]);

            // Clearing the items drops the selection, so the last visited index is selected again,
            // clamped to the new last item when the tail was removed.
            if (ScaleListBox.SelectedIndices.Count < 1)
            {
                if (selectIndex > scaleCount - 1)
                    selectIndex = scaleCount - 1;
                ScaleListBox.SetSelected(selectIndex, true);
            }
        }
    }
    private void Delete_Click(object sender, System.EventArgs e)
    {
        DeleteSelection();
        Delete.Focus();
    }

    bool ScaleListTaskDialogCallback(Autodesk.Windows.ActiveTaskDialog taskDialog, Autodesk.Windows.TaskDialogCallbackArgs args, object mpCallbackData)
    {
        // Any button other than 1001 clears the verification check box before the dialog closes.
        if (args.Notification == Autodesk.Windows.TaskDialogNotification.ButtonClicked && args.ButtonId != 1001 /* reset scale list */)
        {
            taskDialog.ClickVerification(false, false);
        }
        return false;
    }

    private void Reset_Click(object sender, System.EventArgs e)
    {
        int iResult = 0;
        int iMeasureSystem = mMeasurement;

        if (mEditDefaultScales == false)
        {
            //
            // scale list dialog
            //
            Autodesk.Windows.TaskDialog dlg = Autodesk.Windows.TaskDialog.CreateFromFile(AcadTaskDialogs.Source(), AcadTaskDialogs.ScaleListResetScaleList, null);
            dlg.Callback = this.ScaleListTaskDialogCallback;
            iResult = dlg.Show(this);

            // The task dialog result selects the reset target: 1001 metric, 1002 imperial, 1003
            // both. Any other result, including close, leaves the list unchanged.
            if (iResult == 1001)
            {
                iMeasureSystem = 1; // metric
            }
            else if (iResult == 1002)
            {
                iMeasureSystem = 0; // imperial
            }
            else if (iResult == 1003)
            {
                iMeasureSystem = -1; // both
            }
            else
            {
                return;
            }
        }

        // Default-scale mode skips the prompt and resets only the list currently shown.
        Reset(iMeasureSystem);
        restoreData(false, true);
        ScaleListBox.SetSelected(0, true);
    }

    private void Up_Click(object sender, System.EventArgs e)
    {
        int index = ScaleListBox.SelectedIndex;
        int swap = index - 1;
        // Moving the top item up is ignored. swapList also rejects indices outside
        // 0..scaleCount-1.
        if (swap >= 0)
            swapList(index, swap);
        Up.Focus();
    }

    private void Down_Click(object sender, System.EventArgs e)
    {
        int index = ScaleListBox.SelectedIndex;
        int swap = index + 1;
        if (swap < scaleCount)
            swapList(index, swap);
        Down.Focus();
    }

    private void swapList(int index, int swap)
    {
        if (swap < 0 || swap >= scaleCount)
            return;
        if (index < 0 || index >= scaleCount)
            return;

        string tempStr = mScaleStrList[index];
        double tempDouble1 = mScaleNumList[index];
        double tempDouble2 = mScaleDenomList[index];

        mScaleStrList[index] = mScaleStrList[swap];
        mScaleNumList[index] = mScaleNumList[swap];
        mScaleDenomList[index] = mScaleDenomList[swap];
        mScaleStrList[swap] = tempStr;
        mScaleNumList[swap] = tempDouble1;
        mScaleDenomList[swap] = tempDouble2;

        tempStr = mOldScaleStrList[index];
        mOldScaleStrList[index] = mOldScaleStrList[swap];
        mOldScaleStrList[swap] = tempStr;

        // Swap list item strings
        // set the current selected index to the swapped one
        ScaleListBox.Items[index] = mScaleStrList[index];
        ScaleListBox.Items[swap] = mScaleStrList[swap];
        // The moved scale stays selected at its new position and the old position is deselected,
        // because the list box allows several selections.
        ScaleListBox.SetSelected(swap, true);
        ScaleListBox.SetSelected(index, false);
    }

    private void Cancel_Click(object sender, System.EventArgs e)
    {
        using (new CWaitCursor())
        {
            base.Close();
        }
    }

    private void OK_Click(object sender, System.EventArgs e)
    {
        using (new CWaitCursor())
        {
            Write();
            base.Close();
        }
    }

    private void Help_Click(object sender, System.EventArgs e)
    {
        if (mEditDefaultScales)
        {
            Application.InvokeHelp(null, "DefaultScaleListDialog");
            return;
        }
        Application.InvokeHelp(null, "ScaleListEditDialog");
    }

    static void Write()
    {
        if (mEditDefaultScales)
        {
            List<string> scaleStrList = new List<string>();
            List<double> scaleNumList = new List<double>();
            List<double> scaleDenomList = new List<double>();
            List<int> measurement = new List<int>();
            int numScales = 0;

            //
            // client (ed) is saving the defaults
            //
            SaveCurrentScales();

            for (int i = 0; i < mScales.GetLength(0); i++)
            {
                for (int j = 0; j < mScales[i].scaleCount; j++)
                {
                    scaleStrList.Add(mScales[i].mScaleStrList[j]);
                    scaleNumList.Add(mScales[i].mScaleNumList[j]);
                    scaleDenomList.Add(mScales[i].mScaleDenomList[j]);

                    // Each saved default scale is tagged with its list and a unit-scale flag: list
                    // i gives (i+1)*2, plus 1 for the unit scale. For example, list 0 gives 2 (or
                    // 3 for its unit scale) and list 1 gives 4 (or 5).
                    int measureVar = (i + 1) << 1;
                    if (string.Compare(mScales[i].mScaleStrList[j], mScales[i].unitScaleName, StringComparison.OrdinalIgnoreCase) == 0)
                        measureVar++;

                    measurement.Add(measureVar);
                    numScales++;
                }
            }

            ScaleListHelpers.setDefaultScaleList(scaleStrList, scaleNumList, scaleDenomList, measurement, numScales);
        }
        else
        {
            ScaleListHelpers.updateScaleList(mOldScaleStrList, mScaleStrList,
                                   mScaleNumList, mScaleDenomList, scaleCount);

            // copy the StrList to the OldStrList
            for (int i = 0; i < scaleCount; i++)
                mOldScaleStrList[i] = mScaleStrList[i];
        }
    }

    static void Reset(int measurement)
    {
        int[] numScales = new int[1];

        mScaleStrList.Clear();
        mScaleNumList.Clear();
        mScaleDenomList.Clear();

        if (mEditDefaultScales)
        {
            unitScaleName = ScaleListHelpers.getDefaultScaleList(true, mMeasurement, mScaleStrList, mScaleNumList, mScaleDenomList, numScales);
            scaleCount = numScales[0];
        }
        else
        {
            ScaleListHelpers.resetScaleList(measurement, mScaleStrList, mScaleNumList, mScaleDenomList, numScales);
            scaleCount = numScales[0];

            for (int i = 0; i < scaleCount; i++)
                mOldScaleStrList.Insert(i, mScaleStrList[i]);
        }
    }


    public static bool fuzzyZero(double num)
    {
        // A value is zero when it lies strictly inside ±1e-6. For example, 1e-7 counts as zero and
        // 2e-6 does not.
        return ((num < fuzz) && (num > -fuzz)) ? true : false;
    }

    public static bool fuzzyEq(Double x, Double y)
    {
        return ScaleListForm.fuzzyZero(x - y);
    }
    #endregion

    #region IInPlaceEditUpdater memebers
    public bool IpeIsValidText(InPlaceEditControl edit, string text)
    {
        text = text.Trim();

        // Convert the text to a valid database string
        text = new Autodesk.AutoCAD.DatabaseServices.DBText { TextString = text }.TextString;

        // Empty text and unchanged text are both rejected, which ends the edit without an update.
        if (text.Length < 1 || text.Equals(edit.OriginalText))
            return false;

        // The duplicate check passes the edited entry's own ratio, so a name clash with the other
        // measurement list is allowed when the ratios match.
        if (IsExistingScale(text, mScaleNumList[editIndex], mScaleDenomList[editIndex]))
        {
            MessageBoxHelper(ResourceUtil.FormatByLocale(typeof(ScaleListStrings), "scaleAlreadyExists", text));
            return false;
        }
        return true;
    }

    public void IpeUpdateText(InPlaceEditControl edit, string text)
    {
        text = text.Trim();
        // Convert the text to a valid database string
        text = new Autodesk.AutoCAD.DatabaseServices.DBText { TextString = text }.TextString;

        // replace the old string with the new one in the internal list
        string origname = mScaleStrList[editIndex];
        mScaleStrList[editIndex] = text;

        // replace the old string with the new one in the referenced
        // string list and map list
        UpdateReferencedScaleStrings(origname, text);

        ScaleListBox.Items[editIndex] = text;
    }	
#endregion

    private void radioButton_CheckedChanged(object sender, System.EventArgs e)
    {
        // do this to ensure the arrays are updated
        if (mMeasurement >= 0)
        {
            // The current list is stored in its slot before mMeasurement flips; the other slot is
            // then loaded and its referenced set recomputed.
            SaveCurrentScales();

            // toggle measurement from 0 - 1 or 1 - 0
            mMeasurement = (mMeasurement == 0) ? 1 : 0;

            LoadCurrentScales();

            InitReferencedScalesList();

            // reload the List Box
            ScaleListBox.Items.Clear();
            for (int i = 0; i < scaleCount; i++)
                ScaleListBox.Items.Add(mScaleStrList[i]);

            ScaleListBox.SetSelected(0, true);
        }
    }

    static void LoadCurrentScales()
    {
        mOldScaleStrList.Clear();
        mScaleStrList.Clear();
        mScaleNumList.Clear();
        mScaleDenomList.Clear();

        for (int i = 0; i < mScales[mMeasurement].scaleCount; i++)
        {
            mOldScaleStrList.Add(mScales[mMeasurement].mOldScaleStrList[i]);
            mScaleStrList.Add(mScales[mMeasurement].mScaleStrList[i]);
            mScaleNumList.Add(mScales[mMeasurement].mScaleNumList[i]);
            mScaleDenomList.Add(mScales[mMeasurement].mScaleDenomList[i]);
        }
        scaleCount = mScales[mMeasurement].scaleCount;
        unitScaleName = mScales[mMeasurement].unitScaleName;
    }

    static void SaveCurrentScales()
    {
        mScales[mMeasurement].mOldScaleStrList.Clear();
        mScales[mMeasurement].mScaleStrList.Clear();
        mScales[mMeasurement].mScaleNumList.Clear();
        mScales[mMeasurement].mScaleDenomList.Clear();

        for (int i = 0; i < scaleCount; i++)
        {
            mScales[mMeasurement].mOldScaleStrList.Add(mOldScaleStrList[i]);
            mScales[mMeasurement].mScaleStrList.Add(mScaleStrList[i]);
            mScales[mMeasurement].mScaleNumList.Add(mScaleNumList[i]);
            mScales[mMeasurement].mScaleDenomList.Add(mScaleDenomList[i]);
        }

        mScales[mMeasurement].scaleCount = scaleCount;
        mScales[mMeasurement].unitScaleName = unitScaleName;
    }

    static void InitReferencedScalesList()
    {
        Database database = Application.DocumentManager.MdiActiveDocument.Database;
        scaleReferencedStr.Clear();
        scaleReferencedIds.Clear();

        // In default-scale mode no drawing is consulted; the unit scale is the only scale treated
        // as referenced.
        if (mEditDefaultScales)
        {
            // call a different method to  get the referenced scales
            scaleReferencedStr.Add(unitScaleName);
            scaleReferencedCount[0] = 1;
            return;
        }

        ScaleListHelpers.GetReferencedScaleNames(database, scaleReferencedIds, scaleReferencedStr, scaleReferencedCount);

        // Get the Unit target Scale Name
        unitScaleName = ScaleListHelpers.GetUnitScaleName(database);
    }

    private void InitXrefScalesList()
    {
        if (!mEditDefaultScales)
        {
            // Get all scales from the database, and then find the one(s)
            // that are marked as temporary scale, these are the
            // scales from the Xrefs.
            ObjectContextManager ocm = Application.DocumentManager.MdiActiveDocument.Database.ObjectContextManager;
            foreach (ObjectContext oc in ocm.GetContextCollection("ACDB_ANNOTATIONSCALES"))
            {
                var scale = oc as AnnotationScale;
                // Temporary annotation scales come from xrefs and are collected so they can be
                // shown but not deleted or edited.
                if (scale != null && scale.IsTemporaryScale)
                    xrefScales.Add(scale.Name);
            }
        }
    }

    private void restoreData(bool bResetIfNoData, bool bResettingScales)
    {
        InitReferencedScalesList();

        // When resetting default scales, Read is skipped so it does not overwrite the lists Reset
        // has just filled.
        if (!bResettingScales || !mEditDefaultScales)
            Read();
        //
        // client has requested resetting of the scales.
        //
        if (scaleCount < 1 & bResetIfNoData)
        {
            // In default-scale mode Reset ignores this argument and uses mMeasurement.
            Reset(2);
        }

        InitXrefScalesList();

        // reload the List Box
        ScaleListBox.Items.Clear();
        // The old-name list is rebuilt from the current names, so a rename is only detected
        // against the state after this load.
        mOldScaleStrList.Clear();
        for (int i = 0; i < scaleCount; i++)
        {
            ScaleListBox.Items.Add(mScaleStrList[i]);
            // copy all the values to the OldStrList
            mOldScaleStrList.Add(mScaleStrList[i]);
        }
    }

    static void Read()
    {
        int[] numScales = new int[1];
        mScaleStrList.Clear();
        mScaleNumList.Clear();
        mScaleDenomList.Clear();
        if (mEditDefaultScales)
        {
            for (int measurement = 0; measurement < mScales.GetLength(0); measurement++)
            {
                mScales[measurement].unitScaleName = ScaleListHelpers.getDefaultScaleList(false, measurement, 
                    mScales[measurement].mScaleStrList,
                    mScales[measurement].mScaleNumList, 
                    mScales[measurement].mScaleDenomList, numScales);
                mScales[measurement].mOldScaleStrList.Clear();

                for (int i = 0; i < numScales[0]; i++)
                    mScales[measurement].mOldScaleStrList.Add(mScales[measurement].mScaleStrList[i]);

                mScales[measurement].scaleCount = numScales[0];

                // Each pass loads whatever mMeasurement selects, so after the loop the visible
                // lists hold the current measurement system.
                LoadCurrentScales();
                InitReferencedScalesList();
            }
        }
        else
        {
            ScaleListHelpers.loadScaleList(scaleReferencedIds, scaleReferencedCount,
                mScaleStrList, mScaleNumList, mScaleDenomList, numScales);
            scaleCount = numScales[0];

            ScaleListHelpers.loadScaleUnitStrings(statusLabels);
        }
    }

    private void OnKeyDown(object sender, KeyEventArgs e)
    {
        if (e.KeyCode == Keys.Escape)
        {
            // Escape closes the dialog even when focus is on a button, matching the Cancel button.
            Cancel_Click(sender, e);
        }
        base.OnKeyDown(e);
    }

    private ListBoxToolTip toolTip_;

    public class ListBoxToolTip
    {
        public void Initialize(System.Windows.Forms.ListBox listBox)
        {
            oldIndex_ = -1;

            // setup tooltip
            this.toolTip_ = new System.Windows.Forms.ToolTip();
            this.toolTip_.InitialDelay = 500;
            this.toolTip_.ReshowDelay = 0;

            // atach events
            this.listBox_ = listBox;

            this.listBox_.MouseMove += new System.Windows.Forms.MouseEventHandler(this.ListBox_MouseMove);
        }

        private int oldIndex_ = -1;
        private System.Windows.Forms.ToolTip toolTip_;
        private System.Windows.Forms.ListBox listBox_;
        private void ListBox_MouseMove(object sender, System.Windows.Forms.MouseEventArgs e)
        {
            int index = this.listBox_.IndexFromPoint(e.X, e.Y);
            if (index != -1)
            {
                // The tooltip is rebuilt only when the pointer moves onto a different item. This
                // avoids resetting it on every mouse move.
                if (index != oldIndex_)
                {
                    oldIndex_ = index;
                    if (this.toolTip_.Active)
                        this.toolTip_.Active = false;

                    string str = this.listBox_.Items[index].ToString();
                    int measuredWidth = (int)this.listBox_.CreateGraphics().MeasureString(str, this.listBox_.Font).Width;
                    // A tooltip appears only for names wider than the list box, which would
                    // otherwise be clipped.
                    if (measuredWidth > this.listBox_.Width)
                    {
                        this.toolTip_.SetToolTip(this.listBox_, str);
                        this.toolTip_.Active = true;
                    }
                    else
                    {
                        this.toolTip_.Active = false;
                    }
                }
            }
            else
            {
                this.toolTip_.Active = false;
            }
        }
    }

    private void StartInPlaceRename()
    {
        editIndex = ScaleListBox.SelectedIndex;
        // With no selection, nothing is edited and the static editIndex is left at -1.
        if (editIndex != -1 && !IsXrefScale(mScaleStrList[editIndex]))
        {
            Rectangle rect = ScaleListBox.GetItemRectangle(editIndex);
            iptextBox.BeginEdit(rect, ScaleListBox.Items[editIndex].ToString());
        }
    }

    private void OnDoubleClick(object sender, EventArgs e)
    {
        StartInPlaceRename();
    }

    private void OnSelectionChanged(object sender, EventArgs e)
    {
        Down.Enabled = false;
        Up.Enabled = false;
        Delete.Enabled = false;
        EditButton.Enabled = false;
        ScaleLabel.Text = " ";
        // The classification is rebuilt from scratch on every selection change. The buttons start
        // disabled and are enabled below only when allowed.
        selectionType = ScaleType.Invalidity;
        if (ScaleListBox.SelectedIndices.Count < 1)
            return;
        int selectIndex = ScaleListBox.SelectedIndex;
        if (selectIndex < 0 || selectIndex >= scaleCount)
            return;
        //
        // Classify scale selections
        //
        for (int i = 0; i < ScaleListBox.SelectedIndices.Count; i++)
        {
            string selectedStr = mScaleStrList[ScaleListBox.SelectedIndices[i]];
            if (IsXrefScale(selectedStr))
                selectionType |= ScaleType.Xref;
            else if (!IsReferencedScale(selectedStr))
                selectionType |= ScaleType.Normal;
            else
                selectionType |= ScaleType.Referenced;
        }

        // Delete is offered only when nothing from an xref is selected and at least one selected
        // scale is unreferenced.
        if (!IsSelContains(ScaleType.Xref) && IsSelContains(ScaleType.Normal))
        {
            Delete.Enabled = true;
        }

        // Up, Down, Edit and the detail label apply to one scale only. A multiple selection shows
        // the "varies" text instead.
        if (ScaleListBox.SelectedIndices.Count == 1)
        {
            ScaleLabel.Text = GetScaleDetail(selectIndex);

            if (selectIndex > 0)
                Up.Enabled = true;

            if (selectIndex < scaleCount-1)
                Down.Enabled = true;

            if (IsSelContains(ScaleType.Normal) || IsSelContains(ScaleType.Referenced))
            {
                EditButton.Enabled = true;
            }
        }
        else
        {
            ScaleLabel.Text = varies;
        }
    }

    bool IsXrefScale(string str)
    {
        if (xrefScales != null && xrefScales.Count > 0)
        {
            for (int i = 0; i < xrefScales.Count; i++)
            {
                if (string.Compare(xrefScales[i], str, StringComparison.OrdinalIgnoreCase) == 0)
                    return true;
            }
        }
        return false;
    }

    bool IsReferencedScale(string str)
    {
        // The drawing's unit scale always counts as referenced, even if no entity uses it.
        if (string.Compare(unitScaleName, str, StringComparison.OrdinalIgnoreCase) == 0)
            return true;

        for (int i = 0; i < scaleReferencedCount[0]; i++)
        {
            if (string.Compare(scaleReferencedStr[i], str, StringComparison.OrdinalIgnoreCase) == 0)
                return true;
        }
        return false;
    }

    private string GetScaleDetail(int selectIndex)
    {
        // For example, 1 and 48 produce "1 " + statusLabels[0] + " = 48 " + statusLabels[4].
        string detailStr = ResourceUtil.FormatInvariant("{0} ", mScaleNumList[selectIndex]);
        // Singular wording is chosen only for an exact 1.0. A value such as 1.0000001 uses the
        // plural text.
        if (mScaleNumList[selectIndex] == 1.0)
            detailStr += ResourceUtil.FormatInvariant(statusLabels[0]);
        else
            detailStr += ResourceUtil.FormatInvariant(statusLabels[1]);

        detailStr += ResourceUtil.FormatInvariant(" = {0} ", mScaleDenomList[selectIndex]);
        if (mScaleDenomList[selectIndex] == 1.0)
            detailStr += ResourceUtil.FormatInvariant(statusLabels[3]);
        else
            detailStr += ResourceUtil.FormatInvariant(statusLabels[4]);

        return detailStr;
    }

    private void UpdateReferencedScaleStrings(string oldName, string newName)
    {
        if (string.Compare(unitScaleName, oldName, StringComparison.OrdinalIgnoreCase) == 0)
            unitScaleName = newName;

        for (int i = 0; i < scaleReferencedCount[0]; i++)
        {
            if (string.Compare(scaleReferencedStr[i], oldName, StringComparison.Ordinal) == 0)
            {
                scaleReferencedStr[i] = newName;
                break;
            }
        }
    }

    private void GiveFocus(Object sender, System.EventArgs e)
    {
        ScaleListBox.Focus();
    }
}
}
