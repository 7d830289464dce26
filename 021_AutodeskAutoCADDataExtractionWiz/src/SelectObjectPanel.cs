/*
 * Shows a wizard page that lists drawing object types in a grid bound to the shared object table
 * and lets the user check which ones to extract. The Next button stays enabled only while at least
 * one visible row is checked. The display options become three filter fragments, which
 * UpdateViewFilter joins with AND into the DataView's RowFilter. Mouse and keyboard handlers keep
 * a private copy of the multi-row selection, so that one checkbox click or Space toggles every
 * selected row together; bUpdateSelectRows decides whether that copy is restored or rebuilt.
 * InitPanel loads saved settings into the controls when the shared data is dirty, and TryNext and
 * TryPrevious write them back before navigation.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Data;
using System.ComponentModel;
using Autodesk.AutoCAD.Windows;
using Autodesk.AutoCAD.Internal;
using Autodesk.Windows.Forms;
using Autodesk.AutoCAD.DataExtraction;
using Autodesk.AutoCAD.Internal.Database;
using System.Drawing;
using Autodesk.AutoCAD.ApplicationServices.Core;

namespace Autodesk.AutoCAD.DataExtractionWizard
{
    /// <summary>
    /// Wizard page whose constructor arguments pass straight to the navigation base class, which
    /// also supplies the wizardManager used throughout.
    /// </summary>
    public class SelectObjectPanel : WizardPanelWithNavigation
    {
        /// <summary>
        /// Win32 returns a short whose high bit is set while the key is held, so a negative result
        /// means Shift is down; KeyDown uses this to detect Shift+Home and Shift+End.
        /// </summary>
        [System.Runtime.InteropServices.DllImport("user32.dll")]
        private static extern short GetKeyState(int nVirtKey);
        /// <summary>
        /// Sits between the grid and the table's DataView; the check-all, uncheck-all and invert
        /// handlers detach the grid from it and then reattach this same instance.
        /// </summary>
        private BindingSource bindingSource;
        /// <summary>
        /// Shared panel data from the wizard manager: its ObjectTable feeds the grid, and
        /// DoDataExchange reads and writes its settings.
        /// </summary>
        private ObjectPanelData _objectData;
        /// <summary>
        /// Type restriction from the display-mode options; an empty string means no restriction.
        /// </summary>
        private string displayFilterString = "";
        /// <summary>
        /// Fragment that hides excludable blocks while the attribute-block checkbox is checked;
        /// empty otherwise.
        /// </summary>
        private string excludeFilterString = "";
        /// <summary>
        /// Fragment that keeps only in-use types while the used checkbox is checked; empty
        /// otherwise.
        /// </summary>
        private string genericFilterString = "";
        /// <summary>
        /// Snapshot of the grid's selected rows, taken by UpdateSelection, so a checkbox click
        /// inside a multi-row selection can act on all of those rows and then reselect them.
        /// </summary>
        private List<DataGridViewRow> selectedRows = new List<DataGridViewRow>();
        /// <summary>
        /// True makes the next UpdateSelection rebuild the snapshot from the grid; false makes it
        /// reapply the existing snapshot. Starts true.
        /// </summary>
        private bool bUpdateSelectRows = true;
        /// <summary>
        /// Row under the last mouse press, -1 for the header or empty area; it decides whether Edit
        /// Display Name is enabled and which row that command edits.
        /// </summary>
        private int rowIndexWhenMouseDown;

        /// <summary>
        /// These indexes match the order InitializeView adds the grid columns. The check-all,
        /// uncheck-all and invert handlers also use checkboxId as a DataRow index, so column 0 of
        /// ObjectTable must hold the bool check state.
        /// </summary>
        private const int checkboxId = 0;
        private const int globalnameId = 1;
        private const int objectId = 2;
        private const int displayId = 3;
        private const int typeId = 4;
        /// <summary>
        /// Virtual-key code passed to GetKeyState.
        /// </summary>
        private const int VK_SHIFT = 0x10;

        /// <summary>
        /// Owns the context menu and image list, and is disposed in Dispose.
        /// </summary>
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.Label label1;
        private AutomationDataGridView dataGridView;
        private System.Windows.Forms.GroupBox ObjectGroupBox;
        private System.Windows.Forms.GroupBox DisplayOptionGroupBox;
        private System.Windows.Forms.RadioButton displayNonBlockRadioButton;
        private System.Windows.Forms.RadioButton displayBlockRadioButton;
        private System.Windows.Forms.GroupBox previewGroupBox;
        private System.Windows.Forms.PictureBox previewPictureBox;
        private System.Windows.Forms.CheckBox displayAttrBlockCheckBox;
        private System.Windows.Forms.ImageList imageList;
        private System.Windows.Forms.ContextMenuStrip contextMenuStrip;
        private System.Windows.Forms.ToolStripMenuItem checkAllToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem unCheckAllToolStripMenuItem;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator1;
        private System.Windows.Forms.ToolStripMenuItem editDisplayNameToolStripMenuItem;
        private System.Windows.Forms.CheckBox displayUsedCheckBox;
        private System.Windows.Forms.CheckBox displayAllcheckBox;
        private System.Windows.Forms.ToolStripMenuItem invertSelectionToolStripMenuItem;

        /// <summary>
        /// Order matters: controls must exist before the image list is scaled and before
        /// InitializeView binds and adds columns, and column auto-scaling needs the columns already
        /// added.
        /// </summary>
        public SelectObjectPanel(
            WizardManager wManager,
            string name,
            string previous,
            string next,
            bool finish)
            : base(wManager, name, previous, next, finish)
        {
            InitializeComponent();
            imageList.EnableAutoScale(this);
            InitializeView();
            dataGridView.EnableAutoScaleColumnWidth(this);
        }

        /// <summary>
        /// Binds the grid through bindingSource to the default view of ObjectTable and adds the
        /// five columns by hand in the order the index constants expect.
        /// </summary>
        private void InitializeView()
        {
            _objectData = wizardManager.DataExtractionManager.WizardData.ObjectPanelData;

            //
            // Create bindingsource and bind to table in object data class
            //
            bindingSource = new BindingSource();
            dataGridView.DataSource = bindingSource;
            // Turning off auto generation keeps the grid to the five columns below, whatever other
            // columns the table has.
            dataGridView.AutoGenerateColumns = false;

            DataView dataView = _objectData.ObjectTable.DefaultView;
            // DefaultView is the single view the table hands out, so this ascending Object sort
            // and the later RowFilter apply to that shared view.
            dataView.Sort = "Object ASC";
            bindingSource.DataSource = dataView;

            //
            // Add Checkbox column
            //
            DataGridViewCheckBoxColumn checkBoxCol = new DataGridViewCheckBoxColumn();
            checkBoxCol.Name = "CheckBox";
            checkBoxCol.DataPropertyName = "CheckBox";
            // The checkbox column is left editable and has an empty header, so only the check
            // state can be changed in it.
            checkBoxCol.SortMode = DataGridViewColumnSortMode.Automatic;

            checkBoxCol.HeaderText = "";
            checkBoxCol.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells;
            dataGridView.Columns.Add(checkBoxCol);
            //
            // Add Global Name column (but hide it)
            // 
            DataGridViewTextBoxColumn globalNameDataColumn = new DataGridViewTextBoxColumn();
            globalNameDataColumn.Name = "GlobalName";
            globalNameDataColumn.DataPropertyName = "GlobalName";
            dataGridView.Columns.Add(globalNameDataColumn);
            // Hidden, but its cells are still read through globalnameId by GetSelectedType and the
            // click preview.
            globalNameDataColumn.Visible = false;

            //
            // Add object column
            //         
            DataGridViewTextBoxColumn objDataColumn = new DataGridViewTextBoxColumn();
            objDataColumn.Name = "Object";
            objDataColumn.DataPropertyName = "Object";
            objDataColumn.HeaderText = LocalResources.GetString("Object");
            // Object names cannot be edited; only the display name column below is left writable.
            objDataColumn.ReadOnly = true;
            objDataColumn.Resizable = DataGridViewTriState.True;
            objDataColumn.SortMode = DataGridViewColumnSortMode.Automatic;
            dataGridView.Columns.Add(objDataColumn);

            //
            // Add Display Name column
            //
            DataGridViewTextBoxColumn disDataColumn = new DataGridViewTextBoxColumn();
            // The one editable text column; its edits are checked for forbidden characters in
            // dataGridView_CellValidating.
            disDataColumn.Name = "DisplayName";
            disDataColumn.DataPropertyName = "DisplayName";
            disDataColumn.HeaderText = LocalResources.GetString("DisplayName");
            disDataColumn.SortMode = DataGridViewColumnSortMode.Automatic;
            disDataColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells;
            dataGridView.Columns.Add(disDataColumn);

            //
            // Add type column
            //
            DataGridViewTextBoxColumn typeDataColumn = new DataGridViewTextBoxColumn();
            typeDataColumn.Name = "Type";
            typeDataColumn.DataPropertyName = "Type";
            typeDataColumn.HeaderText = LocalResources.GetString("Type");
            typeDataColumn.ReadOnly = true;
            typeDataColumn.Resizable = DataGridViewTriState.True;
            typeDataColumn.SortMode = DataGridViewColumnSortMode.Automatic;
            dataGridView.Columns.Add(typeDataColumn);
        }

        /// <summary>
        /// Scales the base control as usual, then passes the factor on to OnScaleControl for any
        /// extra scaling.
        /// </summary>
        protected override void ScaleControl(SizeF factor, BoundsSpecified specified)
        {
            base.ScaleControl(factor, specified);
            this.OnScaleControl(factor);
        }

        /// <summary>
        /// Display All overrides the radio buttons; otherwise the checked button picks blocks or
        /// non-blocks. Both display paths end in UpdateViewFilter, and the Next button is then
        /// recomputed.
        /// </summary>
        private void displayOptionRadioButton_Click(object sender, EventArgs e)
        {
            if (displayAllcheckBox.Checked)
            {
                DisplayAllObject();
            }
            else
            {
                if (displayBlockRadioButton.Checked)
                {
                    DisplayBlockOnly();
                }
                else
                {
                    DisplayNonBlockOnly();
                }
            }
            // Rechecks Next, which also clears the current cell so no checkbox edit stays pending.
            EnableDisableNextButton();
        }
        /// <summary>
        /// While checked, rows whose IsExcludableBlock is true are hidden through the filter
        /// "IsExcludableBlock &lt;&gt; true".
        /// </summary>
        private void excludeNonAttrBlockCheckBox_CheckedChanged(object sender, System.EventArgs e)
        {
            if (displayAttrBlockCheckBox.Checked)
            {
                excludeFilterString = String.Format("{0} <> true", "IsExcludableBlock");
            }
            else
            {
                excludeFilterString = "";
            }

            UpdateViewFilter();
        }

        /// <summary>
        /// While checked, only rows with IsInUse true stay visible, through the filter "IsInUse =
        /// true".
        /// </summary>
        private void displayUsedCheckBox_CheckedChanged(object sender, System.EventArgs e)
        {
            if (displayUsedCheckBox.Checked)
            {
                genericFilterString = String.Format("{0} = true", "IsInUse");
            }
            else
            {
                genericFilterString = "";
            }
            UpdateViewFilter();
        }
        
        /// <summary>
        /// Clicks on headers (row -1) are ignored. A click in the checkbox column while more than
        /// one row is in the snapshot toggles the clicked row and copies its new value to every
        /// snapshot row. For example, with rows 2, 3 and 5 selected and row 3 unchecked, clicking
        /// row 3's box checks all three. Any other click rebuilds the snapshot and shows the block
        /// preview.
        /// </summary>
        private void dataGridView_CellClick(object sender, DataGridViewCellEventArgs e)
        {
            if (e.RowIndex < 0)
            {
                return;
            }

            // Moves the current cell to the click first, so later code and keyboard input work on
            // this cell.
            this.dataGridView.CurrentCell = this.dataGridView[e.ColumnIndex, e.RowIndex];

            DataGridViewColumn checkColumn = this.dataGridView.Columns["CheckBox"] as DataGridViewCheckBoxColumn;
            if (selectedRows.Count > 1 && e.ColumnIndex == checkColumn.Index)
            {
                DataGridViewRow row = this.dataGridView.Rows[e.RowIndex];
                if (selectedRows.Contains(row))
                {
                    // only process the rows in selected list
                    // toggle the check box of the clicked row and 
                    // update the check box for the rest of rows in selected list
                    bool bChecked = (Boolean)row.Cells[checkColumn.Index].Value;
                    row.Cells[checkColumn.Index].Value = !bChecked;
                    foreach (DataGridViewRow ro in selectedRows)
                    {
                        DataGridViewCheckBoxCell chkBox = ro.Cells[checkColumn.Index] as DataGridViewCheckBoxCell;
                        if (DebugUtil.Verify(chkBox != null))
                        {
                            chkBox.Value = (bool)row.Cells[checkColumn.Index].Value;
                        }
                    }
                    // Keeps the snapshot, so the MouseUp that follows reselects all of these rows
                    // instead of the single clicked row.
                    bUpdateSelectRows = false;
                }
                else
                {
                    // Clicking a checkbox outside the snapshot starts a new selection.
                    bUpdateSelectRows = true;
                }
                EnableDisableNextButton();
                return;
            }

            // A click in any other column, or with at most one row in the snapshot, lets the next
            // UpdateSelection take the grid's own selection.
            bUpdateSelectRows = true;

            //reset preview picture box.
            previewPictureBox.Image = null;

            //Update Preview PictureBox
            DataGridViewRow dataRow = this.dataGridView.Rows[e.RowIndex];
            // Type holds localized text, so block rows are found by comparing with the localized
            // "Block" string; other rows keep the cleared picture.
            if ((string)dataRow.Cells["Type"].Value == LocalResources.GetString("Block"))
            {
                Dictionary<string, Bitmap> blockToImageMap = wizardManager.DataExtractionManager.ExtractionSettings.DrawingDataExtractor.Settings.BlockToImageMap;
                // This lookup keys the image map by the hidden global-name column.
                string blockName = dataRow.Cells[globalnameId].Value.ToString();
                // A block with no cached bitmap leaves the preview empty.
                if(blockToImageMap.ContainsKey(blockName))
                    previewPictureBox.Image = blockToImageMap[blockName];
            }

            // Repaints the picture box at once instead of waiting for the next paint message.
            previewPictureBox.Update();
        }

        /// <summary>
        /// Returns at once while a cell is being edited, so the edit is not disturbed and
        /// rowIndexWhenMouseDown keeps its value. The grid captures the mouse so its MouseUp
        /// arrives even if the button is released elsewhere. A left press outside the snapshot
        /// marks it for rebuilding; a right press moves the current cell to the pressed row before
        /// the context menu opens.
        /// </summary>
        private void dataGridView_CellMouseDown(object sender, DataGridViewCellMouseEventArgs e)
        {
            if (dataGridView.IsCurrentCellInEditMode)
                return;
            // Released again in dataGridView_MouseUp.
            dataGridView.Capture = true;
            rowIndexWhenMouseDown = e.RowIndex;
            if (e.RowIndex >= 0 && (int)System.Windows.Forms.MouseButtons.Left == (int)e.Button)
            {
                DataGridViewRow row = this.dataGridView.Rows[e.RowIndex];
                if (!selectedRows.Contains(row))
                {
                    bUpdateSelectRows = true;
                    // A left press inside the snapshot leaves the flag alone, so a CellClick that
                    // follows can still decide to keep the snapshot.
                    return;
                }
            }
            else if (e.RowIndex >= 0 && (int)System.Windows.Forms.MouseButtons.Right == (int)e.Button)
            {
                try
                {
                    // If the current cell cannot be moved, for example while a pending edit fails
                    // validation, the exception is swallowed and the current cell stays where it
                    // was.
                    this.dataGridView.CurrentCell = this.dataGridView[e.ColumnIndex, e.RowIndex];
                }
                catch (System.InvalidOperationException) { }
            }
        }

        /// <summary>
        /// Releasing the button over a row outside the snapshot means the snapshot no longer holds,
        /// so it is marked for rebuilding.
        /// </summary>
        private void dataGridView_CellMouseUp(object sender, DataGridViewCellMouseEventArgs e)
        {
            if (e.RowIndex >= 0)
            {
                DataGridViewRow row = dataGridView.Rows[e.RowIndex];
                if (false == selectedRows.Contains(row))
                {
                    bUpdateSelectRows = true;
                }
            }
        }

        /// <summary>
        /// With the flag false, the grid's selection may have shrunk to the clicked row, so every
        /// snapshot row is selected again. With the flag true, the snapshot is replaced by the
        /// grid's current SelectedRows. The flag itself is not reset here.
        /// </summary>
        private void UpdateSelection()
        {
            if (!bUpdateSelectRows)
            {
                foreach(DataGridViewRow row in selectedRows)
                {
                    row.Selected = true;
                }
            }
            else
            {
                selectedRows.Clear();
                foreach(DataGridViewRow row in this.dataGridView.SelectedRows)
                {
                    selectedRows.Add(row);
                    row.Selected = true;
                }
            }
        }

        /// <summary>
        /// Grid-level MouseUp fires after the cell mouse and click handlers have set
        /// bUpdateSelectRows, then the capture taken in CellMouseDown is released.
        /// </summary>
        private void dataGridView_MouseUp(object sender, MouseEventArgs e)
        {
            UpdateSelection();
            dataGridView.Capture = false;
        }

        /// <summary>
        /// Edit Display Name needs a real row, so it is disabled when the last press was on the
        /// header or empty space (index -1). The item is found in the strip by its Name.
        /// </summary>
        private void contextMenuStrip_Opening(object sender, CancelEventArgs e)
        {
            ToolStripItem displayName = contextMenuStrip.Items[editDisplayNameToolStripMenuItem.Name];
            if (rowIndexWhenMouseDown < 0)
            {
                displayName.Enabled = false;
                return;
            }
            displayName.Enabled = true;
        }

        /// <summary>
        /// Checks every row while the grid is detached, so the grid is not updated once per row.
        /// </summary>
        private void checkAllToolStripMenuItem_Click(object sender, EventArgs e)
        {
            using (var preserveScrollPos = new RestoreScrollPosForDataGridView(dataGridView))
            {
                // The ScrollPosition will reset (because new rows are bounded to dataGrid)
                // We need to store the current position and reset it after updating rows
                dataGridView.DataSource = null;
                // Writes to the underlying table, so rows hidden by the current filter are checked
                // as well.
                foreach (DataRow dr in _objectData.ObjectTable.Rows)
                {
                    dr[checkboxId] = true;
                }
                dataGridView.DataSource = bindingSource;
                // After reattaching, every visible row is checked, so Next depends only on whether
                // any row passes the filter.
                if (dataGridView.Rows.Count > 0)
                {
                    wizardManager.WizardBase.NavigateNext.Enabled = true;
                }
                else
                {
                    wizardManager.WizardBase.NavigateNext.Enabled = false;
                }
            }
        }

        /// <summary>
        /// Unchecks every table row, visible or not, while the grid is detached.
        /// </summary>
        private void unCheckAllToolStripMenuItem_Click(object sender, EventArgs e)
        {
            using (var preserveScrollPos = new RestoreScrollPosForDataGridView(dataGridView))
            {
                // Clearing the current cell ends any edit in progress before the data source is
                // removed.
                dataGridView.CurrentCell = null;

                // The ScrollPosition will reset (because new rows are bound to dataGrid)
                // We need to store the current position and reset it after updating rows
                dataGridView.DataSource = null;

                foreach (DataRow dr in _objectData.ObjectTable.Rows)
                {
                    dr[checkboxId] = false;
                }
                dataGridView.DataSource = bindingSource;
                // No row is left checked anywhere, so Next is disabled without a scan.
                wizardManager.WizardBase.NavigateNext.Enabled=false;
            }
        }

        /// <summary>
        /// Edits the Display Name cell of the row under the last mouse press; the Opening handler
        /// disables this item when that index is -1. BeginEdit(true) selects the cell's existing
        /// text.
        /// </summary>
        private void displayToolStripMenuItem_Click(object sender, EventArgs e)
        {
            //Begin edit on the display name cell
            dataGridView.CurrentCell = dataGridView[displayId, rowIndexWhenMouseDown];
            dataGridView.BeginEdit(true);
        }

        /// <summary>
        /// Runs on a checkbox content click, before the new state is committed, so Value still
        /// holds the old state and EditedFormattedValue holds the new one. More than one committed
        /// check always leaves another row checked. With one, Next stays on unless it is the
        /// clicked row, in which case the edited value decides. With none, the clicked row's edited
        /// value decides. Example: only row 4 is checked and the user unchecks it, so its edited
        /// value is false and Next is disabled.
        /// </summary>
        private void CheckBoxCellContentChanged(int ColumnIndex, int RowIndex)
        {
            DataGridViewCheckBoxColumn checkColumn = this.dataGridView.Columns["CheckBox"] as DataGridViewCheckBoxColumn;
            // Clicks in any column other than the checkbox column do not change the check state.
            if (ColumnIndex != checkColumn.Index)
                return;

            List<int> checked_row = new List<int>();
            foreach (DataGridViewRow ro in dataGridView.Rows)
            {
                DataGridViewCheckBoxCell chkBox = ro.Cells[checkColumn.Index] as DataGridViewCheckBoxCell;
                if (DebugUtil.Verify(chkBox != null))
                {
                    if ((bool)chkBox.Value)
                    {
                        checked_row.Add(ro.Index);
                    }
                }
            }
            bool bEnable;
            if (checked_row.Count > 1)
            {
                bEnable = true;
            }
            else if(checked_row.Count == 1)
            {
                if (RowIndex != checked_row[0])
                {
                    bEnable = true;
                }
                else
                {
                    bEnable = (bool)dataGridView.Rows[RowIndex].Cells[checkColumn.Index].EditedFormattedValue;
                }
            }    
            else
            {
                bEnable = (bool)dataGridView.Rows[RowIndex].Cells[checkColumn.Index].EditedFormattedValue;
            }
            wizardManager.WizardBase.NavigateNext.Enabled = bEnable;
        }

        /// <summary>
        /// Single clicks on a checkbox go through the shared Next-button check.
        /// </summary>
        private void dataGridView_CellContentClick(object sender, DataGridViewCellEventArgs e)
        {
            CheckBoxCellContentChanged(e.ColumnIndex, e.RowIndex);
        }

        /// <summary>
        /// A double click also toggles a checkbox, so it gets the same Next-button check.
        /// </summary>
        private void dataGridView_CellContentDoubleClick(object sender, DataGridViewCellEventArgs e)
        {
            CheckBoxCellContentChanged(e.ColumnIndex, e.RowIndex);
        }

        /// <summary>
        /// Clears the type fragment and reapplies the filter, so the other two fragments still
        /// apply.
        /// </summary>
        private void DisplayAllObject()
        {
            // Update the bind view to display all object
            if (bindingSource.DataSource is DataView)
            {
                displayFilterString = "";
            }
            UpdateViewFilter();
        }

        private void DisplayNonBlockOnly()
        {
            // Update the bind view to display non block object
            if (bindingSource.DataSource is DataView)
            {
                // Matches rows whose Type equals the localized Nonblock text, the same text the
                // Type column holds.
                displayFilterString = String.Format("Type = '{0}'", LocalResources.GetString("Nonblock"));
            }
            UpdateViewFilter();
        }

        private void DisplayBlockOnly()
        {
            // Update the bind view to display block only
            if (bindingSource.DataSource is DataView)
            {
                // Matches rows whose Type equals the localized Block text, as the preview code
                // does.
                displayFilterString = String.Format("Type = '{0}'", LocalResources.GetString("Block"));
            }
            UpdateViewFilter();
        }

        /// <summary>
        /// Joins the non-empty fragments with AND in a fixed order: display, exclude, then generic.
        /// For example, blocks only plus in use gives "Type = '&lt;Block text&gt;' AND IsInUse =
        /// true"; if all three are empty the filter is cleared. Next is then enabled only if some
        /// row that passes the filter is checked.
        /// </summary>
        private void UpdateViewFilter()
        {
            DataView dataView = bindingSource.DataSource as DataView;

            string FilterString = "";

            if (displayFilterString != "")
            {
                FilterString = displayFilterString;
            }
            if (excludeFilterString != "")
            {
                if (FilterString != "")
                {
                    FilterString = FilterString + " AND " + excludeFilterString;
                }
                else
                {
                    FilterString = excludeFilterString;
                }
            }
            if (genericFilterString != "")
            {
                if (FilterString != "")
                {
                    FilterString = FilterString + " AND " + genericFilterString;
                }
                else
                {
                    FilterString = genericFilterString;
                }
            }
            // Setting RowFilter changes which rows the grid shows, so the scan below sees only the
            // filtered rows.
            dataView.RowFilter = FilterString;

            // Update "Next" button
            wizardManager.WizardBase.NavigateNext.Enabled = false;

            // Next was disabled just before this loop; it is enabled and the method returns at the
            // first visible checked row.
            foreach (DataGridViewRow row in this.dataGridView.Rows)
            {
                DataGridViewCheckBoxCell cell = row.Cells[checkboxId] as DataGridViewCheckBoxCell;
                if (DebugUtil.Verify(cell != null))
                {
                    if ((bool)cell.Value)
                    {
                        wizardManager.WizardBase.NavigateNext.Enabled = true;
                        return;
                    }
                }
            }
        }
        
        /// <summary>
        /// With true, copies the control states into _objectData and saves the committed selection.
        /// With false, copies the saved states back into the controls. Setting a control's Checked
        /// raises its CheckedChanged handler when the value changes, and those handlers rebuild the
        /// filter fragments.
        /// </summary>
        private void DoDataExchange(bool bSave)
        {
            if (bSave)
            {
                if (displayAllcheckBox.Checked)
                {
                    _objectData.DisplayMode = ObjectPanelData.DisplayModeEnum.All;
                }
                else
                {
                    if (displayBlockRadioButton.Checked)
                    {
                        _objectData.DisplayMode = ObjectPanelData.DisplayModeEnum.BlockOnly;
                    }
                    else
                    {
                        _objectData.DisplayMode = ObjectPanelData.DisplayModeEnum.NonBlockOnly;
                    }
                }

                _objectData.ExcludeBlock = displayAttrBlockCheckBox.Checked;
                _objectData.DisplayUsedTypeOnly = displayUsedCheckBox.Checked;
                // Built from grid rows, so it holds the global names of checked rows visible under
                // the current filter.
                _objectData.SelectedTypes = GetSelectedType();
                _objectData.SaveCommittedSelection();
            }
            else
            {
                switch (_objectData.DisplayMode)
                {
                    case ObjectPanelData.DisplayModeEnum.All:
                        displayAllcheckBox.Checked = true;
                        break;
                    case ObjectPanelData.DisplayModeEnum.BlockOnly:
                        displayBlockRadioButton.Checked = true;
                        break;
                    case ObjectPanelData.DisplayModeEnum.NonBlockOnly:
                        displayNonBlockRadioButton.Checked = true;
                        break;
                    default:
                        // An unknown mode leaves the display controls as they are.
                        break;
                }

                displayAttrBlockCheckBox.Checked = _objectData.ExcludeBlock;
                displayUsedCheckBox.Checked = _objectData.DisplayUsedTypeOnly;

            }
        }

        /// <summary>
        /// Clearing the current cell ends any pending checkbox edit, so the Value read below
        /// reflects the user's latest toggle. Next is then enabled at the first checked visible
        /// row, or disabled if none is found.
        /// </summary>
        private void EnableDisableNextButton()
        {
            dataGridView.CurrentCell = null;

            foreach (DataGridViewRow row in this.dataGridView.Rows)
            {

                // Update "Next" button
                if ((bool)row.Cells[checkboxId].Value == true)
                {
                    wizardManager.WizardBase.NavigateNext.Enabled = true;
                    return;

                }

            }

            wizardManager.WizardBase.NavigateNext.Enabled = false;
        }

        /// <summary>
        /// Marks the property panel dirty so it reloads, saves this page's choices, and rebuilds
        /// the property table from them. It always returns true, so navigation goes ahead.
        /// </summary>
        public override bool TryNext()
        {
            wizardManager.DataExtractionManager.WizardData.PropertyPanelData.Dirty = true;
            DoDataExchange(true);
            //
            // Populate Prop Table
            //
            wizardManager.DataExtractionManager.PopulatePropertyTable(false);
            return true;
        }

        /// <summary>
        /// Saves this page's choices when going back but does not rebuild the property table.
        /// </summary>
        public override bool TryPrevious()
        {
            DoDataExchange(true);
            return true;
        }

        /// <summary>
        /// Sizes the display name column to its content, pins that width as its minimum, then
        /// switches it to Fill. It then takes the remaining grid width but never shrinks below its
        /// content.
        /// </summary>
        private void AdjustLastColumnWidth()
        {
            dataGridView.Columns[displayId].AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells;
            dataGridView.Columns[displayId].MinimumWidth = dataGridView.Columns[displayId].Width;
            dataGridView.Columns[displayId].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            dataGridView.Columns[displayId].Resizable = DataGridViewTriState.True;
        }

        /// <summary>
        /// Reloads controls, sizes the column and sets the first cell current only when the shared
        /// data is marked dirty, then clears that mark. The Next button is refreshed on every
        /// visit.
        /// </summary>
        public override void InitPanel()
        {
            if (_objectData.Dirty)
            {
                _objectData.SelectAllType = false;
                // Set Radio Button whether display block or non-block components
                DoDataExchange(false);

                // Let the display name column fill the width of the Data Grid View
                AdjustLastColumnWidth();

                // Make the first cell the current cell
                if (dataGridView.Rows.Count > 0 && dataGridView.Columns.Count > 0)
                {
                    // Both counts are checked because indexing [0, 0] on an empty grid would
                    // throw.
                    dataGridView.CurrentCell = dataGridView[0, 0];
                }

                _objectData.Dirty = false;
            }
            // Update "Next" button        
            EnableDisableNextButton();
        }

        /// <summary>
        /// Returns true only when the checked types differ from the saved SelectedTypes.
        /// </summary>
        private bool IsDirty()
        {
            if (IsSelectedTypeChanged())
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Collects the hidden global names of checked grid rows in display order, so rows hidden
        /// by the filter are left out.
        /// </summary>
        private List<string> GetSelectedType()
        {
            List<string> modifiedSelectedList = new List<string>();
            foreach (DataGridViewRow row in this.dataGridView.Rows)
            {
                // Update Selected List Data
                if ((bool)(row.Cells[checkboxId].Value) == true)
                {
                    modifiedSelectedList.Add(row.Cells[globalnameId].Value as string);
                }
            }
            return modifiedSelectedList;
        }

        /// <summary>
        /// Compares counts first, then checks that each saved name is still checked; order is
        /// ignored. For example, saved [A, B] against checked [B, A] returns false, and against [A,
        /// C] returns true.
        /// </summary>
        private bool IsSelectedTypeChanged()
        {
            List<string> modifiedSelectedList = GetSelectedType();
            if (modifiedSelectedList.Count != _objectData.SelectedTypes.Count)
            {
                return true;
            }
            else
            {
                foreach (string typeM in _objectData.SelectedTypes)
                {
                    if (!modifiedSelectedList.Contains(typeM))
                    {
                        return true;
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// Display All makes the block and non-block choice meaningless, so both radio buttons are
        /// disabled while it is checked; the filter is then reapplied through the radio click
        /// handler.
        /// </summary>
        private void displayAllcheckBox_CheckedChanged(object sender, EventArgs e)
        {
            displayBlockRadioButton.Enabled = !displayAllcheckBox.Checked;
            displayNonBlockRadioButton.Enabled = !displayAllcheckBox.Checked;
            displayOptionRadioButton_Click(sender, e);
        }

        /// <summary>
        /// Hiding excludable blocks only matters when blocks can be shown, so that checkbox is
        /// disabled while Non-block is chosen. Its checked state and filter fragment are kept.
        /// </summary>
        private void displayNonBlockRadioButton_CheckedChanged(object sender, EventArgs e)
        {
            displayAttrBlockCheckBox.Enabled = !displayNonBlockRadioButton.Checked;
        }

        /// <summary>
        /// Flips every table row, including rows hidden by the filter. Next is enabled if any row
        /// in the whole table ends up checked, not only visible ones.
        /// </summary>
        private void invertSelectionToolStripMenuItem_Click(object sender, EventArgs e)
        {
            using (var preserveScrollPos = new RestoreScrollPosForDataGridView(dataGridView))
            {
                // The ScrollPosition will reset (because new rows are bound to dataGrid)
                // We need to store the current position and reset it after updating rows
                dataGridView.DataSource = null;

                bool bIsSelected = false;
                foreach (DataRow dr in _objectData.ObjectTable.Rows)
                {
                    dr[checkboxId] = !((bool)dr[checkboxId]);
                    if ((bool)dr[checkboxId] == true)
                    {
                        bIsSelected = true;
                    }
                }
                dataGridView.DataSource = bindingSource;
                wizardManager.WizardBase.NavigateNext.Enabled = bIsSelected;
            }
        }

        /// <summary>
        /// Previews the first selected row when the grid's selection changes. It always clears the
        /// old picture first, so a non-block row or a block without a cached bitmap shows nothing.
        /// </summary>
        private void dataGridView_SelectionChanged(object sender, EventArgs e)
        {
            //Clear visible bitmap.
            previewPictureBox.Image = null;

            // Nothing is selected, for example while the data source is detached, so the picture
            // stays empty.
            if (this.dataGridView.SelectedRows.Count == 0)
            {
                return;
            }

            //Update Preview PictureBox
            DataGridViewRow dataRow = this.dataGridView.SelectedRows[0];
            if ((string)dataRow.Cells[typeId].Value == LocalResources.GetString("Block"))
            {
                Dictionary<string, Bitmap> blockToImageMap = wizardManager.DataExtractionManager.ExtractionSettings.DrawingDataExtractor.Settings.BlockToImageMap;
                // This handler keys the image map by the Object column.
                string blockName = dataRow.Cells[objectId].Value.ToString();
                if(blockToImageMap.ContainsKey(blockName))
                    previewPictureBox.Image = blockToImageMap[blockName]; 
            }

            previewPictureBox.Update();
            
        }

        /// <summary>
        /// Rejects the new text if it contains any character from the report's invalid display-name
        /// set. It shows a task dialog owned by the main window and sets Cancel, so the cell stays
        /// in edit mode until fixed or Escape is pressed.
        /// </summary>
        private void dataGridView_CellValidating(object sender, DataGridViewCellValidatingEventArgs e)
        {
            string formatted = e.FormattedValue.ToString();
            if (formatted != null)
            {
                char[] invalid = DxReport.GetInvalidCharsForDispName();

                if (formatted.IndexOfAny(invalid) != -1)
                {
                    AcadTaskDialogs.ShowInvalidNameUnsupportedCharactersTD(LocalResources.GetString("InvalidDisplayTDName"), LocalResources.GetString("InvalidTDName"), Autodesk.AutoCAD.ApplicationServices.Core.Application.MainWindow.Handle);
                    e.Cancel = true;
                }
            }
        }

        /// <summary>
        /// On Escape, detaches itself from the editing control, throws away the typed text and
        /// leaves edit mode, so the cell keeps its previous value without reaching validation.
        /// </summary>
        private void EditingControl_PreviewKeyDown(object sender, PreviewKeyDownEventArgs e)
        {
            if (e.KeyData == Keys.Escape)
            {
              Control control = sender as Control;
              if (control != null)
              {
                control.PreviewKeyDown -= EditingControl_PreviewKeyDown;
              }
              dataGridView.CancelEdit();
              dataGridView.EndEdit();
            }
        }
        /// <summary>
        /// Hooks PreviewKeyDown each time an editing control is shown, so Escape is seen before the
        /// grid handles it.
        /// </summary>
        private void dataGridView_EditingControlShowing(object sender, DataGridViewEditingControlShowingEventArgs e)
        {
            if (dataGridView.EditingControl != null)
            {
                dataGridView.EditingControl.PreviewKeyDown += EditingControl_PreviewKeyDown;
            }
        }

        /// <summary>
        /// Space with several rows selected toggles the first selected row and copies its new value
        /// to every selected row. For example, with three rows selected and the first one
        /// unchecked, all three become checked. The snapshot is then reapplied so the selection
        /// survives. Enter, Up and Down instead rebuild the snapshot from the grid's new selection.
        /// </summary>
        private void dataGridView_KeyUp(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Space)
            {
                if (this.dataGridView.SelectedRows.Count > 1)
                {
                    DataGridViewRow toggle_row = this.dataGridView.SelectedRows[0];
                    DataGridViewCheckBoxColumn checkColumn = this.dataGridView.Columns["CheckBox"] as DataGridViewCheckBoxColumn;
                    bool bChecked = (Boolean)toggle_row.Cells[checkColumn.Index].Value;
                    toggle_row.Cells[checkColumn.Index].Value = !bChecked;

                    foreach (DataGridViewRow ro in this.dataGridView.SelectedRows)
                    {                            
                        DataGridViewCheckBoxCell chkBox = ro.Cells[checkColumn.Index] as DataGridViewCheckBoxCell;
                        if (DebugUtil.Verify(chkBox != null))
                        {
                            chkBox.Value = (bool)toggle_row.Cells[checkColumn.Index].Value;
                            
                        }
                    }
                    EnableDisableNextButton(); 
                    bUpdateSelectRows = false;
                    UpdateSelection();
                }
                
            }
            else
            {
                if (e.KeyCode == Keys.Enter ||
                    e.KeyCode == Keys.Down ||
                    e.KeyCode == Keys.Up)
                {
                    bUpdateSelectRows = true;
                    UpdateSelection();
                }
            }
            
        }

        /// <summary>
        /// Shift+Home selects every row from the top down to the highest selected index; Shift+End
        /// selects every row from the lowest selected index to the end. For example, with rows 5 to
        /// 7 selected, Shift+Home selects rows 0 to 7. The snapshot is then rebuilt from the grid.
        /// </summary>
        private void dataGridView_KeyDown(object sender, KeyEventArgs e)
        {
            //Home button
            if (0 > GetKeyState(VK_SHIFT) && e.KeyCode == Keys.Home)
            {
                int last_row = 0;
                foreach (DataGridViewRow ro in this.dataGridView.SelectedRows)
                {
                    if (ro.Index > last_row)
                    {
                        last_row = ro.Index;
                    }
                }
                
                // The loop stops before last_row because that row is already selected.
                for (int i = 0; i < last_row; i++)
                {
                    this.dataGridView.Rows[i].Selected = true;
                }
                bUpdateSelectRows = true;
                UpdateSelection();
            }
            //End button
            else if (0 > GetKeyState(VK_SHIFT) && e.KeyCode == Keys.End)
            {
                // Starts at the last row, so with nothing selected only the last row gets
                // selected.
                int first_row = this.dataGridView.Rows.Count - 1;
                foreach (DataGridViewRow ro in this.dataGridView.SelectedRows)
                {
                    if (ro.Index < first_row)
                    {
                        first_row = ro.Index;
                    }
                }
                for (int i = first_row; i < this.dataGridView.Rows.Count; i++)
                {
                    this.dataGridView.Rows[i].Selected = true;
                }
                bUpdateSelectRows = true;
                UpdateSelection();
            }
        }

        /// <summary>
        /// Disposing the container also disposes the context menu and image list created with it.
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
        /// Builds the controls, applies localized resources and layout, and wires every grid, menu,
        /// checkbox and radio button event to the handlers above.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SelectObjectPanel));
            this.label1 = new System.Windows.Forms.Label();
            this.dataGridView = new AutomationDataGridView();
            this.contextMenuStrip = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.checkAllToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.unCheckAllToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.invertSelectionToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.editDisplayNameToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.ObjectGroupBox = new System.Windows.Forms.GroupBox();
            this.DisplayOptionGroupBox = new System.Windows.Forms.GroupBox();
            this.displayAllcheckBox = new System.Windows.Forms.CheckBox();
            this.displayUsedCheckBox = new System.Windows.Forms.CheckBox();
            this.displayAttrBlockCheckBox = new System.Windows.Forms.CheckBox();
            this.displayNonBlockRadioButton = new System.Windows.Forms.RadioButton();
            this.displayBlockRadioButton = new System.Windows.Forms.RadioButton();
            this.previewGroupBox = new System.Windows.Forms.GroupBox();
            this.previewPictureBox = new System.Windows.Forms.PictureBox();
            this.imageList = new System.Windows.Forms.ImageList(this.components);
            ((System.ComponentModel.ISupportInitialize)(this.dataGridView)).BeginInit();
            this.contextMenuStrip.SuspendLayout();
            this.ObjectGroupBox.SuspendLayout();
            this.DisplayOptionGroupBox.SuspendLayout();
            this.previewGroupBox.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.previewPictureBox)).BeginInit();
            this.SuspendLayout();
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // dataGridView
            // 
            this.dataGridView.AllowUserToAddRows = false;
            this.dataGridView.AllowUserToDeleteRows = false;
            this.dataGridView.AllowUserToResizeRows = false;
            this.dataGridView.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.Disable;
            this.dataGridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dataGridView.ContextMenuStrip = this.contextMenuStrip;
            resources.ApplyResources(this.dataGridView, "dataGridView");
            this.dataGridView.Name = "dataGridView";
            this.dataGridView.RowHeadersVisible = false;
            this.dataGridView.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.dataGridView.StandardTab = true;
            this.dataGridView.CellMouseDown += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.dataGridView_CellMouseDown);
            this.dataGridView.KeyDown += new System.Windows.Forms.KeyEventHandler(this.dataGridView_KeyDown);
            this.dataGridView.CellClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.dataGridView_CellClick);
            this.dataGridView.CellContentDoubleClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.dataGridView_CellContentDoubleClick);
            this.dataGridView.CellMouseUp += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.dataGridView_CellMouseUp);
            this.dataGridView.CellValidating += new System.Windows.Forms.DataGridViewCellValidatingEventHandler(this.dataGridView_CellValidating);
            this.dataGridView.EditingControlShowing += new System.Windows.Forms.DataGridViewEditingControlShowingEventHandler(this.dataGridView_EditingControlShowing);
            this.dataGridView.KeyUp += new System.Windows.Forms.KeyEventHandler(this.dataGridView_KeyUp);
            this.dataGridView.MouseUp += new System.Windows.Forms.MouseEventHandler(this.dataGridView_MouseUp);
            this.dataGridView.SelectionChanged += new System.EventHandler(this.dataGridView_SelectionChanged);
            this.dataGridView.CellContentClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.dataGridView_CellContentClick);
            // 
            // contextMenuStrip
            // 
            this.contextMenuStrip.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.checkAllToolStripMenuItem,
            this.unCheckAllToolStripMenuItem,
            this.toolStripSeparator1,
            this.invertSelectionToolStripMenuItem,
            this.editDisplayNameToolStripMenuItem});
            this.contextMenuStrip.Name = "contextMenuStrip";
            resources.ApplyResources(this.contextMenuStrip, "contextMenuStrip");
            this.contextMenuStrip.Opening += new System.ComponentModel.CancelEventHandler(this.contextMenuStrip_Opening);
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
            // editDisplayNameToolStripMenuItem
            // 
            this.editDisplayNameToolStripMenuItem.Name = "editDisplayNameToolStripMenuItem";
            resources.ApplyResources(this.editDisplayNameToolStripMenuItem, "editDisplayNameToolStripMenuItem");
            this.editDisplayNameToolStripMenuItem.Click += new System.EventHandler(this.displayToolStripMenuItem_Click);
            // 
            // ObjectGroupBox
            // 
            resources.ApplyResources(this.ObjectGroupBox, "ObjectGroupBox");
            this.ObjectGroupBox.Controls.Add(this.dataGridView);
            this.ObjectGroupBox.Name = "ObjectGroupBox";
            this.ObjectGroupBox.TabStop = false;
            // 
            // DisplayOptionGroupBox
            // 
            resources.ApplyResources(this.DisplayOptionGroupBox, "DisplayOptionGroupBox");
            this.DisplayOptionGroupBox.Controls.Add(this.displayAllcheckBox);
            this.DisplayOptionGroupBox.Controls.Add(this.displayUsedCheckBox);
            this.DisplayOptionGroupBox.Controls.Add(this.displayAttrBlockCheckBox);
            this.DisplayOptionGroupBox.Controls.Add(this.displayNonBlockRadioButton);
            this.DisplayOptionGroupBox.Controls.Add(this.displayBlockRadioButton);
            this.DisplayOptionGroupBox.Name = "DisplayOptionGroupBox";
            this.DisplayOptionGroupBox.TabStop = false;
            // 
            // displayAllcheckBox
            // 
            resources.ApplyResources(this.displayAllcheckBox, "displayAllcheckBox");
            this.displayAllcheckBox.Checked = true;
            this.displayAllcheckBox.CheckState = System.Windows.Forms.CheckState.Checked;
            this.displayAllcheckBox.Name = "displayAllcheckBox";
            this.displayAllcheckBox.UseVisualStyleBackColor = true;
            this.displayAllcheckBox.CheckedChanged += new System.EventHandler(this.displayAllcheckBox_CheckedChanged);
            // 
            // displayUsedCheckBox
            // 
            resources.ApplyResources(this.displayUsedCheckBox, "displayUsedCheckBox");
            this.displayUsedCheckBox.Name = "displayUsedCheckBox";
            this.displayUsedCheckBox.UseVisualStyleBackColor = true;
            this.displayUsedCheckBox.CheckedChanged += new System.EventHandler(this.displayUsedCheckBox_CheckedChanged);
            // 
            // displayAttrBlockCheckBox
            // 
            resources.ApplyResources(this.displayAttrBlockCheckBox, "displayAttrBlockCheckBox");
            this.displayAttrBlockCheckBox.Name = "displayAttrBlockCheckBox";
            this.displayAttrBlockCheckBox.UseVisualStyleBackColor = true;
            this.displayAttrBlockCheckBox.CheckedChanged += new System.EventHandler(this.excludeNonAttrBlockCheckBox_CheckedChanged);
            // 
            // displayNonBlockRadioButton
            // 
            resources.ApplyResources(this.displayNonBlockRadioButton, "displayNonBlockRadioButton");
            this.displayNonBlockRadioButton.Name = "displayNonBlockRadioButton";
            this.displayNonBlockRadioButton.UseVisualStyleBackColor = true;
            this.displayNonBlockRadioButton.Click += new System.EventHandler(this.displayOptionRadioButton_Click);
            this.displayNonBlockRadioButton.CheckedChanged += new System.EventHandler(this.displayNonBlockRadioButton_CheckedChanged);
            // 
            // displayBlockRadioButton
            // 
            resources.ApplyResources(this.displayBlockRadioButton, "displayBlockRadioButton");
            this.displayBlockRadioButton.Checked = true;
            this.displayBlockRadioButton.Name = "displayBlockRadioButton";
            this.displayBlockRadioButton.TabStop = true;
            this.displayBlockRadioButton.UseVisualStyleBackColor = true;
            this.displayBlockRadioButton.Click += new System.EventHandler(this.displayOptionRadioButton_Click);
            // 
            // previewGroupBox
            // 
            resources.ApplyResources(this.previewGroupBox, "previewGroupBox");
            this.previewGroupBox.Controls.Add(this.previewPictureBox);
            this.previewGroupBox.Name = "previewGroupBox";
            this.previewGroupBox.TabStop = false;
            // 
            // previewPictureBox
            // 
            resources.ApplyResources(this.previewPictureBox, "previewPictureBox");
            this.previewPictureBox.Name = "previewPictureBox";
            this.previewPictureBox.TabStop = false;
            // 
            // imageList
            // 
            this.imageList.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageList.ImageStream")));
            this.imageList.TransparentColor = System.Drawing.Color.Transparent;
            this.imageList.Images.SetKeyName(0, "Circle");
            this.imageList.Images.SetKeyName(1, "Block");
            this.imageList.Images.SetKeyName(2, "Line");
            // 
            // SelectObjectPanel
            // 
            this.Controls.Add(this.DisplayOptionGroupBox);
            this.Controls.Add(this.previewGroupBox);
            this.Controls.Add(this.ObjectGroupBox);
            this.Controls.Add(this.label1);
            this.Name = "SelectObjectPanel";
            resources.ApplyResources(this, "$this");
            this.EnableDefaultAutoScale(System.Windows.Forms.AutoScaleMode.Dpi);
            ((System.ComponentModel.ISupportInitialize)(this.dataGridView)).EndInit();
            this.contextMenuStrip.ResumeLayout(false);
            this.ObjectGroupBox.ResumeLayout(false);
            this.DisplayOptionGroupBox.ResumeLayout(false);
            this.DisplayOptionGroupBox.PerformLayout();
            this.previewGroupBox.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.previewPictureBox)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
