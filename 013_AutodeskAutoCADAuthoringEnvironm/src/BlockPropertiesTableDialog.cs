/*
 * Shows a BlockPropertiesTable in a grid in one of two modes, chosen when the dialog is built. In
 * block-editor mode, mMainGrid is an editable copy of the table. Each edit, paste, row operation
 * or column operation writes into mTable first and then repaints the affected grid rows from it.
 * mCustomGrid holds one row of per-column unmatched values. In the other mode the grid is
 * read-only with whole-row selection, and the selected row's table index is exposed through
 * ActiveRowIndex. Values travel between grid text and table ResultBuffers through
 * ResultBufferToString and StringToResultBuffer, and the last displayed column is widened so the
 * columns fill the grid.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using Autodesk.AutoCAD.ApplicationServices ;
using Autodesk.AutoCAD.Internal.Forms;
using Autodesk.AutoCAD.Internal;
using Autodesk.AutoCAD.Internal.DatabaseServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry ;
using RuntimeException = Autodesk.AutoCAD.Runtime.Exception;
using Autodesk.AutoCAD.Runtime;
using Autodesk.Internal.Windows;
using Autodesk.Windows;
using Application = Autodesk.AutoCAD.ApplicationServices.Application;
using TaskDialog = Autodesk.Windows.TaskDialog;
using HelpProvider = Autodesk.AutoCAD.Internal.Forms.HelpProvider;
using DataTable = System.Data.DataTable;
using DataColumn = System.Data.DataColumn;

namespace Autodesk.AutoCAD.AuthoringEnvironment
{
    /// <summary>
    /// The constructor takes the table, the mode flag, the row to preselect and whether the
    /// new-parameter button shows. ActiveRowIndex reports the table index of the single selected
    /// row, or -1.
    /// </summary>
    public class BlockPropertiesTableDialog : Form
    {
        /// <summary>
        /// Static, so it is shared by every instance. ScaleControl overwrites it. Column widths and
        /// the one-pixel offsets in painting and width fitting are multiplied by it; it stays One
        /// until a scale happens.
        /// </summary>
        static ScaleFactor2D mFactor = ScaleFactor2D.One;
        private Label label1;
        private ToolStrip toolStrip1;
        private ToolStripButton mAddPropBtn;
        private ToolStripButton mNewPropBtn;
        private ToolStripSeparator toolStripSeparator1;
        private ToolStripButton mAuditBtn;
        private DataGridView mMainGrid;
        private CheckBox mMustMatch;
        private Label mCustomGridLabel;
        private DataGridView mCustomGrid;
        private Button mOkBtn;
        private FocusableButton mCancelBtn;
        private Button mHelpBtn;
        private System.ComponentModel.IContainer components;
        private ContextMenuStrip mColumnHeaderMenu;
        private ToolStripMenuItem sortColumnToolStripMenuItem;
        private ToolStripSeparator toolStripSeparator2;
        private ToolStripMenuItem maximumAllHeadingsToolStripMenuItem;
        private ToolStripMenuItem maximizeAllToolStripMenuItem;
        private ToolStripMenuItem sizeColumnsEqualllyToolStripMenuItem;
        private ToolStripSeparator toolStripSeparator3;
        private ToolStripMenuItem deleteColumnsToolStripMenuItem;
        private ContextMenuStrip mCellMenu;

        /// <summary>
        /// The table being shown. Every editing handler writes here before refreshing grid cells
        /// from it, so the table, not the grid, holds the values.
        /// </summary>
        private readonly BlockPropertiesTable mTable ;
        private readonly bool mbInBlockEditor ;
        private readonly bool mbNewButton;
        /// <summary>
        /// Table index of the single selected row in picker mode, or -1 when zero or several rows
        /// are selected.
        /// </summary>
        private int mActiveRowIndex = -1 ;
        /// <summary>
        /// Flipped when the same column is sorted again and reset to ascending when a different
        /// column is sorted.
        /// </summary>
        private bool mbSortAscending = false ;
        /// <summary>
        /// Raised only while WndProc passes the message it checks to the base form, so
        /// CellValidating raised during that time cancels the edit instead of rejecting it.
        /// </summary>
        private bool mbClosing = false ;
        /// <summary>
        /// The column that holds the sort glyph, so the glyph can be cleared when another column is
        /// sorted.
        /// </summary>
        private DataGridViewColumn mSortColumn = null ;
        /// <summary>
        /// Used both as the form's Name and as the help topic.
        /// </summary>
        private const string msRegistryKeyName = "BlockPropertiesTableDialog" ;
        private HelpProvider mHelpProvider = new HelpProvider();

        /// <summary>
        /// Help identifiers attached to controls through mHelpProvider.Add.
        /// </summary>
        private static string HIDC_BTABLEDIALOG_LABEL = "HIDC_BTABLEDIALOG_LABEL";
        private static string HIDC_BTABLEDIALOG_ALLOWCUSTOM = "HIDC_BTABLEDIALOG_ALLOWCUSTOM";
        private static string HIDC_BTABLEDIALOG_CUSTOMGRID = "HIDC_BTABLEDIALOG_CUSTOMGRID";
        private static string HIDC_BTABLEDIALOG_MAINGRID = "HIDC_BTABLEDIALOG_MAINGRID";
        private ToolStripMenuItem insertRowToolStripMenuItem;
        private ToolStripMenuItem deleteRowToolStripMenuItem;
        private ToolStripMenuItem clearRowToolStripMenuItem;
        private ToolStripSeparator toolStripSeparator4;
        private ToolStripMenuItem moveDownToolStripMenuItem;
        private ToolStripMenuItem moveUpToolStripMenuItem;
        private ToolStripMenuItem undoToolStripMenuItem;
        private ToolStripSeparator toolStripSeparator6;
        private ToolStripMenuItem cutToolStripMenuItem;
        private ToolStripMenuItem pasteToolStripMenuItem;
        private ToolStripMenuItem copyToolStripMenuItem;
        private ToolStripSeparator toolStripSeparator5;
        private ToolStripMenuItem deleteToolStripMenuItem;
        private ToolStripSeparator toolStripSeparator7;
        /// <summary>
        /// Row to select when the picker-mode dialog loads. Out-of-range values, including -1,
        /// leave nothing selected.
        /// </summary>
        private readonly int mInitialActiveRowIndex = -1;
        /// <summary>
        /// Topmost and bottommost selected cells, captured when the cell menu opens; the row items
        /// act between them. A header click or the header menu sets both to a header cell, and the
        /// last-value menu sets the first to a custom-grid cell.
        /// </summary>
        private DataGridViewCell mFirstContextMenuSource = null;
        private DataGridViewCell mLastContextMenuSource = null;
        /// <summary>
        /// The column with the highest DisplayIndex. It is padded so the columns fill the grid's
        /// client width.
        /// </summary>
        private DataGridViewColumn mLastColumn = null ;
        /// <summary>
        /// Width of mLastColumn before padding. UpdateLastColumnWidth never shrinks the column
        /// below it, and UpdateLastColumn restores it when another column becomes last.
        /// </summary>
        private int mLastColumnWidth = 0 ;
        /// <summary>
        /// Re-entrancy guard. It is raised while widths are being set by this code, so the
        /// ColumnWidthChanged events that follow neither record a padded width as the user's width
        /// nor start another fit.
        /// </summary>
        private bool mbDisableComputingColumnWidth = false ;
        private bool mbDataErrorDisplayed = false ;
        /// <summary>
        /// The editing control whose PreviewPaste event is subscribed. The grid reuses editing
        /// controls, so the subscription is moved instead of added again.
        /// </summary>
        private IPasteText mCurrentPasteControl = null;
        /// <summary>
        /// Formatted value of the current cell when it became current. Undo writes it back;
        /// mbUndoable says whether a snapshot exists.
        /// </summary>
        private object mUndoValue;
        private ContextMenuStrip mLastValueMenu;
        private ToolStripMenuItem lastValueToolStripMenuItem;
        private bool mbUndoable;

        /// <summary>
        /// All event wiring depends on the mode, and LoadData runs last so the handlers,
        /// ColumnAdded in particular, see the columns being created.
        /// </summary>
        public BlockPropertiesTableDialog(BlockPropertiesTable table, bool inBlockEditor, int activeRow, bool bNewButton)
        {
            InitializeComponent();

            mTable = table ;
            mbInBlockEditor = inBlockEditor ;
            mInitialActiveRowIndex = activeRow;
            mbNewButton = bNewButton;
            // Block-editor mode: editing, clipboard, column sync and closing handlers are attached
            // only here.
            if (InBlockEditor)
            {
                mCellMenu.Opening += new System.ComponentModel.CancelEventHandler(CellContextMenu_Opening);
                mColumnHeaderMenu.Opening += new System.ComponentModel.CancelEventHandler(HeaderContextMenu_Opening);
                mLastValueMenu.Opening += new System.ComponentModel.CancelEventHandler(LastValueMenu_Opening);
                mCustomGrid.Scroll += new ScrollEventHandler(mCustomGrid_Scroll);
                mCustomGrid.CellFormatting += new DataGridViewCellFormattingEventHandler(mCustomGrid_CellFormatting);
                mCustomGrid.CellParsing += new DataGridViewCellParsingEventHandler(mCustomGrid_CellParsing);
                mCustomGrid.ColumnWidthChanged += new DataGridViewColumnEventHandler(mCustomGrid_ColumnWidthChanged);
                mMainGrid.Scroll += new ScrollEventHandler(mMainGrid_Scroll);
                mMainGrid.KeyDown += new KeyEventHandler(mMainGrid_KeyDown);
                mMainGrid.CellValidating += new DataGridViewCellValidatingEventHandler(mMainGrid_CellValidating);
                mMainGrid.CellParsing += new DataGridViewCellParsingEventHandler(mMainGrid_CellParsing);
                // Mono's grid raises no CellParsing: the edited value goes to the table when its edit has ended.
                mMainGrid.CellEndEdit += (s, e) => { if (e.RowIndex < mTable.Rows.Count) mMainGrid_CellParsing(s, new DataGridViewCellParsingEventArgs(e.RowIndex, e.ColumnIndex, mMainGrid[e.ColumnIndex, e.RowIndex].Value ?? "", typeof(string), null)); };
                mMainGrid.ColumnAdded += new DataGridViewColumnEventHandler(mMainGrid_ColumnAdded);
                mMainGrid.ColumnRemoved += new DataGridViewColumnEventHandler(mMainGrid_ColumnRemoved);
                mMainGrid.ColumnHeaderMouseClick += new DataGridViewCellMouseEventHandler(mMainGrid_ColumnHeaderMouseClick);
                mMainGrid.ColumnDisplayIndexChanged += new DataGridViewColumnEventHandler(mMainGrid_ColumnDisplayIndexChanged);
                mMainGrid.DataError += new DataGridViewDataErrorEventHandler(mMainGrid_DataError);
                mMainGrid.EditingControlShowing += new DataGridViewEditingControlShowingEventHandler(mMainGrid_EditingControlShowing);
                mMainGrid.CellPainting += new DataGridViewCellPaintingEventHandler(mMainGrid_CellPainting);
                mMainGrid.CurrentCellChanged += new EventHandler(mMainGrid_CurrentCellChanged);
                // With no CancelButton, Escape does not close the form on its own. The form's
                // KeyDown, which gets keys first because KeyPreview is set, closes only when no
                // cell is in edit mode. Otherwise Escape only ends the edit.
                CancelButton = null;
                KeyDown += new KeyEventHandler(BlockPropertiesTableDialog_KeyDown);
                FormClosing += new FormClosingEventHandler(BlockPropertiesTableDialog_FormClosing);
                // The cell menu is the grid's menu. Header cells get mColumnHeaderMenu in
                // mMainGrid_ColumnAdded, and editable custom columns get mLastValueMenu.
                mMainGrid.ContextMenuStrip = mCellMenu;
                // Turns on the trailing new row. From here on the grid has one row more than the
                // table, and RowsAdded and RowsRemoved keep the two counts in step.
                mMainGrid.AllowUserToAddRows = true;
                // Equal row header widths make mCustomGrid's columns line up under mMainGrid's,
                // since both grids share column widths and horizontal scroll offset.
                mMainGrid.RowHeadersWidth = mCustomGrid.RowHeadersWidth;
                mHelpProvider.SetToolTip(mMainGrid);
                mHelpProvider.SetToolTip(mAddPropBtn);
                mHelpProvider.SetToolTip(mAuditBtn);
                mHelpProvider.Add(mMustMatch, HIDC_BTABLEDIALOG_ALLOWCUSTOM);
                mHelpProvider.Add(mCustomGridLabel, HIDC_BTABLEDIALOG_LABEL);
                mHelpProvider.Add(mCustomGrid, HIDC_BTABLEDIALOG_CUSTOMGRID);
                // Builds header tooltips on demand from each column's parameter name and
                // description.
                mHelpProvider.ToolTip.NeedToolTip += new EventHandler<Autodesk.Internal.Windows.NeedToolTipEventArgs>(mHelpProvider_NeedToolTip);
                if (HasNewButton)
                    mHelpProvider.SetToolTip(mNewPropBtn);
                else
                {
                    // Hiding a button does not re-lay out the strip by itself; PerformLayout
                    // closes the gap.
                    mNewPropBtn.Visible = false;
                    toolStrip1.PerformLayout();
                }
            }
            else
            {
                // Picker mode: the grid is a read-only list of whole rows, and the editing widgets
                // are hidden.
                mMainGrid.ReadOnly = true;
                mMainGrid.MultiSelect = false;
                mMainGrid.RowHeadersVisible = false;
                mMainGrid.SelectionMode = DataGridViewSelectionMode.FullRowSelect;
                // The hidden custom grid's space goes to the main grid by stretching it down to
                // the custom grid's bottom edge.
                mMainGrid.Height += mCustomGrid.Bottom - mMainGrid.Bottom;
                // Double-clicking the selected row accepts the dialog through the OK button.
                mMainGrid.MouseDoubleClick += new MouseEventHandler(mMainGrid_DoubleClick);
                mMainGrid.SelectionChanged += new EventHandler(mMainGrid_SelectionChanged);
                // Columns in this mode keep the grid's own sorting. SortCompare orders them by the
                // ResultBuffers stored in each cell's Tag.
                mMainGrid.SortCompare += new DataGridViewSortCompareEventHandler(mMainGrid_SortCompare);
                mMainGrid.ColumnDisplayIndexChanged += new DataGridViewColumnEventHandler(mMainGrid_ColumnDisplayIndexChanged);
                Load += new EventHandler(BlockPropertiesTableDialog_Load);
                label1.Visible = true;
                mCustomGridLabel.Visible = false;
                mMustMatch.Visible = false;
                toolStrip1.Visible = false;
                mCustomGrid.Visible = false;
                // OK stays disabled until mMainGrid_SelectionChanged sees exactly one selected
                // row.
                mOkBtn.Enabled = false;
                mHelpProvider.Add(mMainGrid, HIDC_BTABLEDIALOG_MAINGRID);
            }
            mHelpProvider.HelpTopic = msRegistryKeyName;

            // Builds all grid columns and rows from mTable. In editor mode, adding each column
            // also creates its custom-grid column.
            LoadData();
        }

        /// <summary>
        /// Because a handler is attached, the grid shows no error dialog of its own. The method
        /// only raises mbDataErrorDisplayed, once.
        /// </summary>
        void mMainGrid_DataError(object sender, DataGridViewDataErrorEventArgs e)
        {
            if (mbDataErrorDisplayed)
                return;

            mbDataErrorDisplayed = true;
        }

        /// <summary>
        /// Picker mode only. Selecting the row raises SelectionChanged, which enables OK and sets
        /// ActiveRowIndex. Otherwise the grid's default selection is cleared, which leaves OK
        /// disabled.
        /// </summary>
        void BlockPropertiesTableDialog_Load(object sender, EventArgs e)
        {
            if (mInitialActiveRowIndex >= 0 && mInitialActiveRowIndex < mMainGrid.Rows.Count)
            {
                mMainGrid.Rows[mInitialActiveRowIndex].Selected = true;
            }
            else
            {
                mMainGrid.ClearSelection();
            }
        }

        /// <summary>
        /// Form-level key handling in editor mode. Escape closes with Cancel only when no cell is
        /// being edited.
        /// </summary>
        void BlockPropertiesTableDialog_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Escape)
            {
                if (mMainGrid.CurrentCell == null || (mMainGrid.CurrentCell != null && !mMainGrid.CurrentCell.IsInEditMode))
                {
                    DialogResult = DialogResult.Cancel;
                    Close();
                }
            }
        }

        /// <summary>
        /// Rebuilds both axes from scratch. Grid rows can only be added once a column exists, so
        /// all rows are added right after the first column. Each later column then fills its cells.
        /// For example, 3 columns and 4 rows: column 0 is added, then 4 rows, then 4 cells per
        /// column. In editor mode the trailing new row is kept, so the grid ends with 5 rows.
        /// </summary>
        private void LoadData()
        {
            mMainGrid.Rows.Clear();
            mMainGrid.Columns.Clear();
            int rows = mTable.Rows.Count;
            for (int j = 0; j < mTable.Columns.Count; j++)
            {
                mMainGrid.Columns.Add(CreateDataGridViewColumn(mTable.Columns[j]));
                // Adding rows raises RowsAdded. Grid count then equals table count plus one, so
                // that handler only tags rows and adds no table row.
                if (j == 0 && rows > 0)
                    mMainGrid.Rows.Add(rows);
                for (int i = 0; i < rows; i++)
                {
                    // Parameters are IDisposable and are fetched and disposed per cell.
                    using (IParameter parameter = mTable.Columns[j].Parameter)
                    {
                        mMainGrid[j, i].Value = ResultBufferToString(mTable.Rows[i][j], parameter);
                        // Picker mode keeps the raw ResultBuffer in Tag for mMainGrid_SortCompare,
                        // because the displayed text would not sort by value.
                        if (!InBlockEditor)
                            mMainGrid[j, i].Tag = mTable.Rows[i][j];
                    }
                }
            }
            // Setting Checked raises mAllowCustom_CheckedChanged, which resizes the form to show
            // or hide the custom section. In picker mode no ColumnAdded handler runs, so the
            // last-column fit is started here.
            if (InBlockEditor)
                mMustMatch.Checked = mTable.MustMatch;
            else
                UpdateLastColumn();
        }

        /// <summary>
        /// Picker mode gets a plain read-only wrapping text column. Editor mode picks the column
        /// type from the parameter's value set. A list gives a drop-down of its values, an
        /// increment set gives an increment column, and anything else gives a paste-aware text box.
        /// Every column carries its BlockPropertiesTableColumn in Tag, which the handlers use to
        /// find the parameter.
        /// </summary>
        private DataGridViewColumn CreateDataGridViewColumn(BlockPropertiesTableColumn column)
        {
            if (!InBlockEditor)
            {
                DataGridViewColumn result = new DataGridViewTextBoxColumn();
                result.Tag = column;
                result.ReadOnly = true;
                result.DefaultCellStyle.WrapMode = DataGridViewTriState.True;
                using (IParameter parameter = column.Parameter)
                    result.HeaderText = parameter.Name;
                // Scales the default width by the X factor. For example, a width of 100 at factor
                // 1.5 becomes 150.
                result.Width = (int)(mFactor.X.ToDouble() * result.Width);
                return result;
            }
            using (IParameter parameter = column.Parameter)
            {
                DataGridViewColumn result = null;
                ParameterValueSet pvSet = parameter.ValueSet;
                ParameterValueSetList listSet = pvSet as ParameterValueSetList;
                ParameterValueSetIncrement incrementSet = pvSet as ParameterValueSetIncrement;
                if (listSet != null)
                {
                    ListValueSetColumn column1 = new ListValueSetColumn();
                    List<ResultBuffer> list = new List<ResultBuffer>(listSet.Values);
                    // The column's default value joins the list when it is not already in it, so a
                    // cell holding the default can still appear in the drop-down.
                    if (!list.Contains(column.DefaultValue))
                        list.Add(column.DefaultValue);
                    // Sorted by CompareResultBuffer: strings in ordinal order, doubles by number,
                    // and any other pair treated as equal.
                    list.Sort(CompareResultBuffer);
                    foreach (ResultBuffer buf in list)
                        column1.Items.Add(ResultBufferToString(buf, parameter));
                    result = column1;
                }
                else if (incrementSet != null)
                {
                    result = new IncrementValueSetColumn() { Increment = incrementSet.Increment };
                }
                else
                {
                    DataGridViewPasteTextBoxColumn stringColumn = new DataGridViewPasteTextBoxColumn();
                    if (DwgDataType.DwgText == parameter.DataType)
                    {
                        using (DBObject obj = parameter.ParameterObject)
                        {
                            AttributeDefinition def = obj as AttributeDefinition;
                            // Only a text parameter backed by a multiline attribute definition
                            // gets a multiline editor. Its values can contain line breaks, which
                            // mMainGrid_CellPainting draws itself.
                            if (def != null && def.IsMTextAttributeDefinition)
                                stringColumn.Multiline = true;
                        }
                    }
                    result = stringColumn;
                }
                result.Tag = column;
                result.HeaderText = parameter.Name;
                // Columns the table marks as not editable are read-only and gray. The delete,
                // paste and clear handlers also skip them.
                if (!column.Editable)
                {
                    result.ReadOnly = true;
                    DataGridViewCellStyle style = result.DefaultCellStyle;
                    style.ForeColor = style.SelectionForeColor = Color.Gray;
                    result.DefaultCellStyle = style;
                }
                // Programmatic, so a header click does not reorder grid rows by itself.
                // mMainGrid_ColumnHeaderMouseClick sorts the table and then the grid.
                result.SortMode = DataGridViewColumnSortMode.Programmatic;
                result.Width = (int)(mFactor.X.ToDouble() * result.Width);
                return result;
            }
        }
    
        /// <summary>
        /// Repaints every table row's cells from mTable.
        /// </summary>
        private void mMainGrid_Refresh()
        {
            mMainGrid_Refresh(0, mTable.Rows.Count);
        }

        /// <summary>
        /// Repaints only one row.
        /// </summary>
        private void mMainGrid_Refresh(int rowIndex)
        {
            mMainGrid_Refresh(rowIndex, 1);
        }

        /// <summary>
        /// Rewrites grid text from the table for a row range, after clamping the range to the
        /// table. For example, rowBegin -1 becomes 0, and rowBegin 3 with count 5 on a 6-row table
        /// becomes count 3. Table cells are looked up by column object, so grid column order does
        /// not matter here. Grid row i is assumed to show table row i.
        /// </summary>
        private void mMainGrid_Refresh(int rowBegin, int count)
        {
            if (rowBegin < 0)
                rowBegin = 0;
            if (rowBegin + count > mTable.Rows.Count)
                count = mTable.Rows.Count - rowBegin;
            for (int j = 0; j < mMainGrid.Columns.Count; j++)
            {
                BlockPropertiesTableColumn column = (BlockPropertiesTableColumn)mMainGrid.Columns[j].Tag;
                using (IParameter parameter = column.Parameter)
                {
                    for (int i = rowBegin; i < rowBegin + count; i++)
                    {
                        mMainGrid[j, i].Value = ResultBufferToString(mTable.Rows[i][column], parameter);
                    }
                }
            }
        }

        private void mMainGrid_CellFormatting(object sender, DataGridViewCellFormattingEventArgs e)
        { }

        /// <summary>
        /// Checks an edited cell before it is committed. A value that cannot be converted is
        /// rejected with a dialog, and focus stays in the cell. A value outside the value set only
        /// draws a warning, because mMainGrid_CellParsing replaces it with the closest legal value.
        /// </summary>
        private void mMainGrid_CellValidating(object sender, DataGridViewCellValidatingEventArgs e)
        {
            // Skips the trailing new row, which has no table row yet.
            if (e.RowIndex >= mTable.Rows.Count) 
                return;
            // When the form is closing or the Cancel button is taking focus, the edit is dropped
            // so validation cannot keep the dialog open.
            if (mbClosing || mCancelBtn.BecomingActiveButton)
            {
                mMainGrid.CancelEdit();
                return;
            }
            // Mono's grid marks no cell dirty: an edited text that differs from the cell's is checked too.
            if (!mMainGrid.IsCurrentCellDirty && Convert.ToString(e.FormattedValue) == Convert.ToString(mMainGrid[e.ColumnIndex, e.RowIndex].FormattedValue))
                return ;
            BlockPropertiesTableColumn column = (BlockPropertiesTableColumn)mMainGrid.Columns[e.ColumnIndex].Tag;
            using (IParameter parameter=column.Parameter)
            {
                // StringToResultBuffer returns null only for text it cannot convert. Empty text
                // becomes an empty buffer, which is accepted as a cleared cell.
                string value = e.FormattedValue == null ? string.Empty : e.FormattedValue.ToString();
                ResultBuffer resBuf = StringToResultBuffer(value, parameter);
                if (resBuf == null)
                {
                    TaskDialog.CreateFromFile(AcadTaskDialogs.Source(),AcadTaskDialogs.AcAuthEnvironBTableInvalidCharacter, null).Show(this);
                    e.Cancel = true ;
                    return;
                }
                ParameterValueSet pvSet = parameter.ValueSet; 
                // Empty input is exempt from the value-set check.
                if (value != string.Empty && pvSet != null && !pvSet.ValueIsLegal(resBuf))
                {
                    string newValue = ResultBufferToString(pvSet.GetClosestLegalValue(resBuf), parameter);
                    value = ResultBufferToString(resBuf, parameter);
                    // When the entered value and its closest legal value format to the same text
                    // under the current units, no warning appears. For example, both may show as
                    // 2.0000.
                    if (string.Compare(value, newValue, StringComparison.Ordinal) == 0)
                        return;
                    TaskDialog.CreateFromFile(AcadTaskDialogs.Source(),AcadTaskDialogs.AcAuthEnvironBTableOutofValueSet, null).Show(this);
                }
            }
        }

        /// <summary>
        /// Converts the committed text and stores it in mTable, moving a non-empty value that is
        /// out of the value set to its closest legal value. The grid then shows the stored value
        /// read back as text, and the row is refreshed.
        /// </summary>
        private void mMainGrid_CellParsing(object sender, DataGridViewCellParsingEventArgs e)
        {
            string value = e.Value.ToString();
            BlockPropertiesTableColumn column = (BlockPropertiesTableColumn)mMainGrid.Columns[e.ColumnIndex].Tag;
            using (IParameter parameter=column.Parameter)
            {
                ParameterValueSet pvSet = parameter.ValueSet;
                ResultBuffer resBuf = StringToResultBuffer(value, parameter);
                if (!string.IsNullOrEmpty(value) && pvSet != null && !pvSet.ValueIsLegal(resBuf))
                    resBuf = pvSet.GetClosestLegalValue(resBuf);
                // The table column is addressed by DisplayIndex.
                // mMainGrid_ColumnDisplayIndexChanged keeps table column order equal to display
                // order, so the two match.
                mTable.Rows[e.RowIndex][mMainGrid.Columns[e.ColumnIndex].DisplayIndex] = resBuf;
                e.Value = ResultBufferToString(mTable.Rows[e.RowIndex][mMainGrid.Columns[e.ColumnIndex].DisplayIndex], parameter);
                e.ParsingApplied = true;
                mMainGrid_Refresh(e.RowIndex);
            }
        }
    
        /// <summary>
        /// Keeps mTable in step with rows the grid creates. In editor mode, typing into the
        /// trailing new row makes the grid add another one. For example, a table of 3 rows with a
        /// grid of 4 becomes a grid of 5. Since 5 &gt; 3 + 1, a table row is added and grid row 3
        /// is tagged with it. All other additions only refresh Tags, so each grid row points at its
        /// table row.
        /// </summary>
        private void mMainGrid_RowsAdded(object sender, DataGridViewRowsAddedEventArgs e)
        {
            if (mMainGrid.AllowUserToAddRows && mMainGrid.RowCount > mTable.Rows.Count + 1)
            {
                // Adds the table row for the row the user just started. Grid rows inserted by this
                // code arrive after their table rows, so they never reach this branch.
                mTable.Rows.AddItem();
                int i = e.RowIndex - 1;
                mMainGrid.Rows[i].Tag = mTable.Rows[i];
            }
            else
                if (InBlockEditor)
                    for (int i = e.RowIndex - 1 < 0 ? 0 : e.RowIndex - 1; i < mMainGrid.Rows.Count - 1; i++)
                        mMainGrid.Rows[i].Tag = mTable.Rows[i];
                else
                    for (int i = e.RowIndex; i < e.RowIndex + e.RowCount; i++)
                        mMainGrid.Rows[i].Tag = mTable.Rows[i];
        }

        /// <summary>
        /// Runs when grid rows are removed. When a single row is removed as the user's cancel of a
        /// row being edited, the matching table row is dropped as well.
        /// </summary>
        private void mMainGrid_RowsRemoved(object sender, DataGridViewRowsRemovedEventArgs e)
        {
            // The grid should always hold one more row than the table, the trailing new-row
            // placeholder. When a single trailing row is removed and the two counts become equal,
            // the table row at i has no grid row left. It is dropped, and the grid row that is the
            // placeholder again is blanked.
            // Mono also takes the new row out, and puts it back, when the grid is bound, shown or gets
            // a column: only the removal of a row being edited is the user's cancel.
            if (mMainGrid.IsCurrentRowDirty && e.RowCount == 1 && e.RowIndex == mMainGrid.Rows.Count && e.RowIndex == mTable.Rows .Count)
            {
                int i = e.RowIndex - 1;
                if (i < 0)
                    return;
                mTable.Rows .Remove (i);
                foreach (DataGridViewCell cell in mMainGrid.Rows[i].Cells)
                    cell.Value = string.Empty;
            }
        }
    
        /// <summary>
        /// Editor mode only. Each main-grid column gets a twin text column in mCustomGrid with the
        /// same Tag, added in the same order, so column Index values match across the two grids.
        /// The custom grid's one row is created with its first column.
        /// </summary>
        private void mMainGrid_ColumnAdded(object sender, DataGridViewColumnEventArgs e)
        {
            e.Column.HeaderCell.ContextMenuStrip = mColumnHeaderMenu;
            DataGridViewColumn customColumn = new DataGridViewTextBoxColumn();
            customColumn.Tag = e.Column.Tag;
            mCustomGrid.Columns.Add(customColumn);
            if (mCustomGrid.Rows.Count == 0)
                mCustomGrid.Rows.Add(1);
            BlockPropertiesTableColumn column = (BlockPropertiesTableColumn)e.Column.Tag;
            using (IParameter parameter = column.Parameter)
            {
                ResultBuffer resBuf = column.UnmatchedValue;
                // Only the first item of the unmatched value is shown. Type code -9999 shows the
                // localized "**Last**" text, anything else shows the value as text, and an empty
                // buffer leaves the cell blank.
                ResultBufferEnumerator e1 = resBuf.GetEnumerator();
                while (e1.MoveNext())
                {
                    if (e1.Current.TypeCode == -9999)
                        mCustomGrid[customColumn.Index, 0].Value = LocalResources.GetString("**Last**");
                    else
                        mCustomGrid[customColumn.Index, 0].Value = ResultBufferToString(resBuf, parameter);
                    break;
                }
                // Only text parameters without a value set accept a custom value. All other custom
                // columns are gray and read-only and get no last-value menu.
                if (DwgDataType.DwgText != parameter.DataType || parameter.ValueSet != null)
                {
                    customColumn.ReadOnly = true;
                    customColumn.DefaultCellStyle.ForeColor = customColumn.DefaultCellStyle.SelectionForeColor = Color.Gray;
                }
                else
                {
                    customColumn.ContextMenuStrip = mLastValueMenu;
                }
            }
            UpdateLastColumn();
        }

        /// <summary>
        /// Removes the custom twin at the same index, so the two grids keep equal column counts.
        /// </summary>
        private void mMainGrid_ColumnRemoved(object sender, DataGridViewColumnEventArgs e)
        {
            mCustomGrid.Columns.Remove(mCustomGrid.Columns[e.Column.Index]);
            UpdateLastColumn();
        }

        /// <summary>
        /// Runs for both grids' shared widths in either mode. In editor mode the width is mirrored
        /// to the custom column. A user resize of the last column also becomes its new unpadded
        /// width, unless the change came from this code's own fitting.
        /// </summary>
        private void mMainGrid_ColumnWidthChanged(object sender, DataGridViewColumnEventArgs e)
        {
            if (InBlockEditor)
            {
                mCustomGrid.Columns[e.Column.Index].Width = e.Column.Width;
                if (!mbDisableComputingColumnWidth && e.Column == mLastColumn)
                    mLastColumnWidth = mLastColumn.Width;
            }
            UpdateLastColumnWidth();
        }

        /// <summary>
        /// Fires when a column is dragged to a new position or when columns are added or removed.
        /// </summary>
        private void mMainGrid_ColumnDisplayIndexChanged(object sender, DataGridViewColumnEventArgs e)
        {
            if (InBlockEditor)
            {
                // Index-matched custom columns cannot be looked up while mCustomGrid has more
                // columns than mMainGrid, so the method returns early until the counts agree.
                if (mCustomGrid.Columns.Count > mMainGrid.Columns.Count)
                    return ;
                BlockPropertiesTableColumn column = (BlockPropertiesTableColumn)e.Column.Tag;
                // Moves the table column to the column's new display position. This keeps the rule
                // that a table column's index equals its grid DisplayIndex, which CellParsing,
                // paste, delete and audit rely on.
                if (mTable.Columns.GetIndex(column) != e.Column.DisplayIndex)
                    mTable.Columns.Move(column, e.Column.DisplayIndex);
                mCustomGrid.Columns[e.Column.Index].DisplayIndex = e.Column.DisplayIndex;
            }
            // When a move changes which column is last, the padding moves to the new last column.
            if (mLastColumn == null || mLastColumn.DisplayIndex != mMainGrid.Columns.Count - 1 )
                UpdateLastColumn();
        }

        private void mMainGrid_ClientSizeChanged(object sender, EventArgs e)
        {
            UpdateLastColumnWidth();
        }

        /// <summary>
        /// Finds the column with the highest DisplayIndex and makes it the fill column. If the
        /// current one is still last, it only refits. Otherwise the old last column goes back to
        /// its unpadded width. That change raises ColumnWidthChanged, which refits the new one. For
        /// example, C is padded from 100 to 180 and is then dragged to the front. B becomes last
        /// with base width 100, and C returns to 100.
        /// </summary>
        private void UpdateLastColumn()
        {
            if (mLastColumn != null && mLastColumn.DisplayIndex == mMainGrid.Columns.Count - 1)
            {
                UpdateLastColumnWidth() ;
                return ;
            }
            DataGridViewColumn oldColumn = mLastColumn ;
            int oldColumnWidth = mLastColumnWidth ;
            mLastColumn = null ;
            mLastColumnWidth = 0 ;
            foreach (DataGridViewColumn col in mMainGrid.Columns)
            {
                if (mLastColumn == null || mLastColumn.DisplayIndex < col.DisplayIndex)
                {
                    mLastColumn = col;
                    mLastColumnWidth = col.Width ;
                }
            }
            // A removed column has no DataGridView and needs no restore, so the refit is called
            // directly.
            if (oldColumn != null && oldColumn.DataGridView != null)
            {
                oldColumn.Width = oldColumnWidth ;
            }
            else
                UpdateLastColumnWidth() ;
        }

        /// <summary>
        /// Grows or shrinks mLastColumn so the total of all column widths, plus row headers and a
        /// scaled border allowance, equals the grid's client width. It never shrinks the column
        /// below its unpadded width. For example, client 500, row headers 40 + 2, columns 100, 100
        /// and 150: the total is 392, so the last column grows by 108 to 258.
        /// </summary>
        private void UpdateLastColumnWidth()
        {
            if (mbDisableComputingColumnWidth || mLastColumn == null)
                return ;
            mbDisableComputingColumnWidth = true ;
            // Editor mode adds the row header width plus 2 scaled pixels. Picker mode has no row
            // headers and allows 3 scaled pixels.
            int width = InBlockEditor ? mMainGrid.RowHeadersWidth + (int)(mFactor.X.ToDouble() * 2) : (int)(mFactor.X.ToDouble() * 3);
            foreach (DataGridViewColumn col in mMainGrid.Columns)
            {
                width += col.Width;
            }
            int diff = mMainGrid.ClientSize.Width - width ;
            if (diff > 0)
            {
                mLastColumn.Width += diff;
            }
            else if (diff < 0)
            {
                // Continuing the example, if the client narrows to 450, the total is 500 and diff
                // is -50. The column shrinks by min(50, 258 - 150) = 50, to 208. It never shrinks
                // below 150, so a horizontal scroll bar appears instead.
                mLastColumn.Width -= Math.Min(-diff, mLastColumn.Width - mLastColumnWidth);
            }
            mbDisableComputingColumnWidth = false ;
        }
        /// <summary>
        /// Editor mode. A left click on a header sorts by that column through the same path as the
        /// header menu's sort item. Right clicks open mColumnHeaderMenu instead.
        /// </summary>
        private void mMainGrid_ColumnHeaderMouseClick(object sender, DataGridViewCellMouseEventArgs e)
        {
            if (e.Button != MouseButtons.Left)
                return;
            mFirstContextMenuSource = mLastContextMenuSource = mMainGrid.Columns[e.ColumnIndex].HeaderCell;
            sortColumnToolStripMenuItem_Click(null, null);
        }

        /// <summary>
        /// A click outside any cell, row or header clears the selection.
        /// </summary>
        void mMainGrid_Click(object sender, EventArgs e)
        {
            Point p = mMainGrid.PointToClient(Cursor.Position);
            if (mMainGrid.HitTest(p.X, p.Y).Type == DataGridViewHitTestType.None)
            {
                mMainGrid.ClearSelection();
            }
        }

        /// <summary>
        /// Keeps the custom grid scrolled with the main grid so the columns stay aligned.
        /// mCustomGrid_Scroll does the reverse.
        /// </summary>
        void mMainGrid_Scroll(object sender, ScrollEventArgs e)
        {
            if (e.ScrollOrientation == ScrollOrientation.HorizontalScroll)
                mCustomGrid.HorizontalScrollingOffset = mMainGrid.HorizontalScrollingOffset;
        }

        /// <summary>
        /// Keyboard shortcuts for the cell-menu actions. Plain Delete clears selected cells without
        /// removing rows, and Ctrl+C is left to the grid's built-in copy.
        /// </summary>
        void mMainGrid_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.Control && !e.Alt && !e.Shift)
            {
                if (e.KeyCode == Keys.X)
                {
                    cutToolStripMenuItem_Click(null, null);
                }
                else if (e.KeyCode == Keys.V)
                {
                    pasteToolStripMenuItem_Click(null, null);
                }
            }
            else
            {
                if (!e.Control && !e.Alt && !e.Shift && e.KeyCode == Keys.Delete)
                {
                    deleteToolStripMenuItem_Click(null, null);
                }
                else if (e.KeyCode == Keys.Escape)
                {
                    mMainGrid.CancelEdit();
                }
            }
        }
    
        /// <summary>
        /// Picker mode. The row's Tag is mapped back to a table index, so the index stays right
        /// after grid sorting has reordered the rows without changing mTable.
        /// </summary>
        private void mMainGrid_SelectionChanged(object sender, EventArgs e)
        {
            if (mMainGrid.SelectedRows.Count == 1)
            {
                mOkBtn.Enabled = true;
                mActiveRowIndex = mTable.Rows.GetIndex((BlockPropertiesTableRow)mMainGrid.SelectedRows[0].Tag);
            }
            else
            {
                mOkBtn.Enabled = false;
                mActiveRowIndex = -1;
            }
        }
    
        /// <summary>
        /// Only a double-click that lands on the single selected row counts as OK.
        /// </summary>
        private void mMainGrid_DoubleClick(object sender, MouseEventArgs e)
        {
            if (e.Button != MouseButtons.Left)
                return;
            if (mMainGrid.SelectedRows.Count == 1 &&
                 mMainGrid.HitTest(e.X, e.Y).RowIndex == mMainGrid.SelectedRows[0].Index)
                mOkBtn.PerformClick();
        }

        /// <summary>
        /// Compares the cells' Tag ResultBuffers, so numbers sort by value. For example, 9 comes
        /// before 10, whereas the text "10" would sort before "9".
        /// </summary>
        private void mMainGrid_SortCompare(object sender, DataGridViewSortCompareEventArgs e)
        {
            ResultBuffer cellValue1 = mMainGrid[e.Column.Index, e.RowIndex1].Tag as ResultBuffer;
            ResultBuffer cellValue2 = mMainGrid[e.Column.Index, e.RowIndex2].Tag as ResultBuffer;
            e.SortResult = CompareResultBuffer(cellValue1, cellValue2);
            e.Handled = true;
        }

        /// <summary>
        /// Only values containing a line break are drawn here, as a single block of text,
        /// vertically centered and cut with an ellipsis. All other cells use the grid's normal
        /// painting.
        /// </summary>
        private void mMainGrid_CellPainting(object sender, DataGridViewCellPaintingEventArgs e)
        {
            if (e.Value != null && e.Value.ToString().IndexOf("\n", StringComparison.Ordinal) != -1)
            {
                e.Handled = true;
                bool isselected = (e.State& DataGridViewElementStates.Selected) == 
                                   DataGridViewElementStates.Selected ;
                Color tobackcolor = isselected ? e.CellStyle.SelectionBackColor : e.CellStyle.BackColor;
                Color toforecolor = isselected ? e.CellStyle.SelectionForeColor : e.CellStyle.ForeColor;
                // The text and background area is the cell bounds minus one scaled pixel on the
                // right and bottom. The border rectangle is drawn one scaled pixel up and left, so
                // it matches the grid lines.
                Rectangle targetrect = new Rectangle(e.CellBounds.X, e.CellBounds.Y, e.CellBounds.Width - (int)(mFactor.X.ToDouble() * 1), e.CellBounds.Height - (int)(mFactor.Y.ToDouble() * 1));
                using (Brush tobackbrush = new SolidBrush(tobackcolor))
                {
                    e.Graphics.FillRectangle(tobackbrush, targetrect);
                }
                using (Pen oldgridpen = new Pen(mMainGrid.GridColor))
                {
                    e.Graphics.DrawRectangle(oldgridpen, e.CellBounds.X - (int)(mFactor.X.ToDouble() * 1), e.CellBounds.Y - (int)(mFactor.Y.ToDouble() * 1), e.CellBounds.Width, e.CellBounds.Height);
                }
                TextRenderer.DrawText(e.Graphics, e.Value.ToString(), e.CellStyle.Font, targetrect, toforecolor,
                    TextFormatFlags.Left | TextFormatFlags.VerticalCenter | TextFormatFlags.WordEllipsis | TextFormatFlags.PreserveGraphicsClipping);
            }
        }
    
        private void mCustomGrid_CellFormatting(object sender, DataGridViewCellFormattingEventArgs e)
        { }

        /// <summary>
        /// Stores a custom-grid edit as the column's UnmatchedValue. The column is looked up in
        /// mMainGrid by the same index, which the parallel column order makes valid.
        /// </summary>
        private void mCustomGrid_CellParsing(object sender, DataGridViewCellParsingEventArgs e)
        {
            string value = e.Value.ToString();
            string lastValue = LocalResources.GetString("**Last**");
            BlockPropertiesTableColumn column = (BlockPropertiesTableColumn)mMainGrid.Columns[e.ColumnIndex].Tag;
            using (IParameter parameter = column.Parameter)
            {
                ResultBuffer resBuf;
                // Empty input becomes a text item with an empty string, not an empty buffer,
                // because an empty buffer is what the "**Last**" choice stores.
                if (string.IsNullOrEmpty(value))
                {
                    resBuf = new ResultBuffer(new TypedValue((short)DxfCode.Text, value));
                    e.Value = ResultBufferToString(resBuf, parameter);
                }
                else if (string.Compare(value, lastValue, StringComparison.OrdinalIgnoreCase) == 0)
                {
                    resBuf = new ResultBuffer();
                    e.Value = lastValue ;
                }
                else
                {
                    resBuf = StringToResultBuffer(value, parameter);
                    e.Value = ResultBufferToString(resBuf, parameter);
                }
                column.UnmatchedValue = resBuf;
                e.ParsingApplied = true;
            }
        }
    
        /// <summary>
        /// Mirrors a custom-grid width change back to the main grid. The inequality check stops the
        /// two width handlers from echoing each other forever.
        /// </summary>
        private void mCustomGrid_ColumnWidthChanged(object sender, DataGridViewColumnEventArgs e)
        {
            if (mMainGrid.Columns[e.Column.Index].Width != e.Column.Width)
            {
                mMainGrid.Columns[e.Column.Index].Width = e.Column.Width;
            }
        }

        /// <summary>
        /// The offset check stops the two scroll handlers from setting each other in a loop.
        /// </summary>
        private void mCustomGrid_Scroll(object sender, ScrollEventArgs e)
        {
            if (e.ScrollOrientation == ScrollOrientation.HorizontalScroll &&
                mCustomGrid.HorizontalScrollingOffset != mMainGrid.HorizontalScrollingOffset)
            {
                mMainGrid.HorizontalScrollingOffset = mCustomGrid.HorizontalScrollingOffset;
            }
        }

        /// <summary>
        /// Copies the checkbox to the table's MustMatch and shows the custom section when unchecked
        /// or hides it when checked. The form height changes by the distance between the section
        /// label's top and the OK button's top.
        /// </summary>
        private void mAllowCustom_CheckedChanged(object sender, EventArgs e)
        {
            if (mTable.MustMatch != mMustMatch.Checked)
            {
                mTable.MustMatch = mMustMatch.Checked;
            }
            // While the height changes, the grid and checkbox are anchored to the top only, so
            // resizing the form does not stretch or move them. The normal anchors are set again at
            // the end.
            mMainGrid.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            mMustMatch.Anchor = AnchorStyles.Top | AnchorStyles.Left;
            if (!mMustMatch.Checked)
            {
                Height += (mOkBtn.Top - mCustomGridLabel .Top) ;
                mCustomGridLabel.Visible = mCustomGrid.Visible = true;
            }
            else
            {
                mCustomGridLabel.Visible = mCustomGrid.Visible = false;
                // If the form cannot reach the requested height, the shortfall is given to the
                // grid and checkbox by hand. For example, a height of 600 minus 80 requests 520;
                // if the form clamps to 540, diff is 20.
                int newHeight = Height + (mCustomGridLabel.Top - mOkBtn.Top);
                Height = newHeight;
                int diff = Height - newHeight;
                if (diff != 0)
                {
                    mMustMatch.Top += diff ;
                    mMainGrid.Height += diff;
                }
            }
            mMainGrid.Anchor |= AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right | AnchorStyles.Bottom;
            mMustMatch.Anchor = AnchorStyles.Left | AnchorStyles.Bottom;
        }
    
        /// <summary>
        /// Appends a table column for the parameter and then its grid column, built from the table
        /// column at index. The index must be the column count from before the append.
        /// </summary>
        private void AddColumn(ObjectId objId, string paramName, int index)
        {
            mTable.Columns.AddItem(objId, paramName);
            mMainGrid.Columns.Add(CreateDataGridViewColumn(mTable.Columns[index]));
            // Grid rows need a column, so when the first column arrives and the grid holds at most
            // its new row, grid rows are added for every existing table row.
            if (mMainGrid.Columns.Count == 1 && mMainGrid.Rows.Count<=1 && mTable.Rows.Count > 0)
                mMainGrid.Rows.Add(mTable.Rows.Count);
        }

        /// <summary>
        /// Appends one column per chosen parameter at consecutive indexes, then refreshes every row
        /// so the new cells show their table values.
        /// </summary>
        private void mAddPropBtn_Click(object sender, EventArgs e)
        {
            AddParameterDialog addParamDlg = new AddParameterDialog(mTable);
            if (DialogResult.OK != Application.ShowModalDialog(addParamDlg))
                return;
            int columnIndex = mTable.Columns.Count;
            foreach (AddParameterDialog.ItemDescription itemDescription in addParamDlg.ItemDescriptions)
            {
                AddColumn(itemDescription.mObjId, itemDescription.msParamName, columnIndex);
                columnIndex++;
            }
            mMainGrid_Refresh();
        }

        private void mNewPropBtn_Click(object sender, EventArgs e)
        {
            NewParameterDialog addParamDlg = new NewParameterDialog();
            if (DialogResult.OK == Application.ShowModalDialog(addParamDlg))
            {
                int columnIndex = mTable.Columns.Count;
                // The new column is added with an empty parameter name.
                string paramName = "";
                AddColumn(addParamDlg.ParameterId, paramName, columnIndex);
            }
            mMainGrid_Refresh() ;
        }

        /// <summary>
        /// Audits the table and acts on the first error only. Validate runs first to commit or
        /// reject any pending cell edit; if validation fails, no audit runs. Error row and column
        /// indexes are table indexes, and columns are mapped to grid columns through their
        /// DisplayIndex.
        /// </summary>
        private void mAuditBtn_Click(object sender, EventArgs e)
        {
            if (!Validate())
                return;

            mMainGrid.Focus();
            BlockPropertiesTable.AuditError[] errors = mTable.Audit();
            if (errors.Length == 0)
            {
                TaskDialog.CreateFromFile(AcadTaskDialogs.Source(), 
                    AcadTaskDialogs.AcAuthEnvironBTableNoErrorsFound, null).Show(this);
                return;
            }
            mMainGrid.ClearSelection();
            mCustomGrid.ClearSelection();
            BlockPropertiesTable.AuditError error = errors[0];
            switch (error.Type)
            {
                default:
                    break;
                    case BlockPropertiesTable.AuditErrorType.MissingValue:
                    mMainGrid.CurrentCell = mMainGrid[GetColumnIndexFromDisplayIndex(error.ColumnIndex),
                                                      error.RowIndex];
                    mMainGrid.CurrentCell.Selected = true;
                    TaskDialog.CreateFromFile(AcadTaskDialogs.Source(), 
                        AcadTaskDialogs.AcAuthEnvironBTableAuditCellNotMatchConstant, null).Show(this);
                    break;
                    case BlockPropertiesTable.AuditErrorType.DuplicateRow:
                    // Selects every duplicate. If the user picks delete, the first duplicate is
                    // deselected, the others are removed, and the first is selected again. For
                    // example, for duplicates 2, 5 and 7, rows 7 and 5 are removed and row 2 stays
                    // selected.
                    foreach (int index in error.RowIndices)
                        mMainGrid.Rows[index].Selected = true;
                    TaskDialog taskDialog =
                        TaskDialog.CreateFromFile(AcadTaskDialogs.Source(),
                                                  AcadTaskDialogs.AcAuthEnvironBTableAuditDunplicateRow, null);
                    if (taskDialog.Show(this) ==
                        AcadTaskDialogs.AcAuthEnvironBTableAuditDunplicateRow_DeleteRowButon)
                    {
                        mMainGrid.Rows[error.RowIndices[0]].Selected = false ;
                        deleteRowToolStripMenuItem_Click(null, null);
                        mMainGrid.ClearSelection() ;
                        mMainGrid.Rows[error.RowIndices[0]].Selected = true ;
                    }
                    break;
                    case BlockPropertiesTable.AuditErrorType.ReferenceNotFound:
                    TaskDialog.CreateFromFile(AcadTaskDialogs.Source(), 
                        AcadTaskDialogs.AcAuthEnvironBTableAuditReferenceNotFound, null).Show(this);
                    break;
                    case BlockPropertiesTable.AuditErrorType.EmptyCell:
                    mMainGrid.CurrentCell = mMainGrid[GetColumnIndexFromDisplayIndex(error.ColumnIndex),
                                                      error.RowIndex];
                    mMainGrid.CurrentCell.Selected = true;
                    TaskDialog.CreateFromFile(AcadTaskDialogs.Source(), 
                        AcadTaskDialogs.AcAuthEnvironBTableAuditEmptyCell, null).Show(this);
                    break;
                    case BlockPropertiesTable.AuditErrorType.DefinitionNotMatch:
                    TaskDialog taskDialog2 =
                        TaskDialog.CreateFromFile(AcadTaskDialogs.Source(),
                                                  AcadTaskDialogs.AcAuthEnvironBTableAuditDefinitionNotMatch, null);
                    if (taskDialog2.Show(this) ==
                        AcadTaskDialogs.AcAuthEnvironBTableAuditDefinitionNotMatch_AddRowButon)
                    {
                        // With no menu source, insertRowToolStripMenuItem_Click appends at the end
                        // of the table. The new row's editable cells then get their columns'
                        // default values.
                        mFirstContextMenuSource = null;
                        insertRowToolStripMenuItem_Click(null, null);
                        int newRow = mTable.Rows.Count - 1;
                        foreach (DataGridViewColumn column in mMainGrid.Columns)
                        {
                            BlockPropertiesTableColumn tableColumn = (BlockPropertiesTableColumn)column.Tag;
                            using (tableColumn.Parameter)
                            {
                                // A cell's ReadOnly follows its column, which is read-only when
                                // the table column is not editable.
                                if (!mMainGrid[column.Index, newRow].ReadOnly)
                                {
                                    mTable.Rows[newRow][tableColumn] = tableColumn.DefaultValue;
                                }
                            }
                        }
                        mMainGrid_Refresh(newRow);
                    }
                    break;
                    case BlockPropertiesTable.AuditErrorType.NotInValueSet:
                    mMainGrid.CurrentCell = mMainGrid[GetColumnIndexFromDisplayIndex(error.ColumnIndex),
                                                      error.RowIndex];
                    mMainGrid.CurrentCell.Selected = true;
                    // An editable cell may be moved to its closest legal value. A read-only one is
                    // only reported.
                    if (mTable.Columns[error.ColumnIndex].Editable)
                    {
                        TaskDialog taskDialog3 =
                            TaskDialog.CreateFromFile(AcadTaskDialogs.Source(),
                                                      AcadTaskDialogs.AcAuthEnvironBTableAuditNotInValueSet, null);
                        if (taskDialog3.Show(this) ==
                            AcadTaskDialogs.AcAuthEnvironBTableAuditNotInValueSet_UpdateValueButon)
                        {
                            ResultBuffer resBuf = mTable.Rows[error.RowIndex][error.ColumnIndex];
                            using (IParameter parameter = mTable.Columns[error.ColumnIndex].Parameter)
                            {
                                if (parameter.ValueSet != null)
                                {
                                    ResultBuffer newResBuf = parameter.ValueSet.GetClosestLegalValue(resBuf);
                                    mTable.Rows[error.RowIndex][error.ColumnIndex] = newResBuf;
                                    mMainGrid_Refresh(error.RowIndex);
                                }
                            }
                        }
                    }
                    else
                    {
                        TaskDialog.CreateFromFile(AcadTaskDialogs.Source(), 
                            AcadTaskDialogs.AcAuthEnvironBTableAuditNotInValueSetAndReadOnly, null).Show(this);
                    }
                    break;
                case BlockPropertiesTable.AuditErrorType.EvalError:
                    mMainGrid.CurrentCell = mMainGrid[GetColumnIndexFromDisplayIndex(error.ColumnIndex),
                                                      error.RowIndex];
                    mMainGrid.CurrentCell.Selected = true;
                    TaskDialog.CreateFromFile(AcadTaskDialogs.Source(), 
                        AcadTaskDialogs.AcAuthEnvironBTableAuditCellEvalError, null).Show(this);
                    break;
            }
        }

        /// <summary>
        /// F1 anywhere in the form opens the same help as the Help button.
        /// </summary>
        private void BlockPropertiesTableDialog_HelpRequested(object sender, HelpEventArgs hlpevent)
        {
            mHelpBtn_Click(this, EventArgs.Empty);
            hlpevent.Handled = true;
        }

        private void mHelpBtn_Click(object sender, EventArgs e)
        {
            mHelpProvider.InvokeHelp();
        }

        /// <summary>
        /// Only an OK close is checked. If the table still fails its audit, the close goes ahead
        /// only when the user picks the save button in the warning. A Cancel close is never
        /// blocked.
        /// </summary>
        private void BlockPropertiesTableDialog_FormClosing(object sender, FormClosingEventArgs e)
        {
            if (DialogResult != DialogResult.OK)
                return;
            BlockPropertiesTable.AuditError[] errors = mTable.Audit();
            if (errors.Length == 0)
                return;
            if (TaskDialog.CreateFromFile(AcadTaskDialogs.Source(), 
                AcadTaskDialogs.AcAuthEnvironBTableErrorClosing, null).Show(this) != 
                AcadTaskDialogs.AcAuthEnvironBTableErrorClosing_SaveTheBTableButon)
                e.Cancel = true;
        }

        /// <summary>
        /// Opens only over a column header. It records that header cell as the source for the sort
        /// and delete-column items; anywhere else the menu is cancelled.
        /// </summary>
        private void HeaderContextMenu_Opening(object sender, System.ComponentModel.CancelEventArgs e)
        {
            if (mMainGrid.Columns.Count == 0)
            {
                e.Cancel = true;
                return;
            }
            mLastContextMenuSource = mFirstContextMenuSource = null;
            Point p = mMainGrid.PointToClient(Cursor.Position);
            DataGridView.HitTestInfo hitTestInfo = mMainGrid.HitTest(p.X, p.Y);
            if (hitTestInfo.Type == DataGridViewHitTestType.ColumnHeader)
            {
                mFirstContextMenuSource = mLastContextMenuSource = mMainGrid.Columns[hitTestInfo.ColumnIndex].HeaderCell;
            }
            e.Cancel = mFirstContextMenuSource == null;
        }

        /// <summary>
        /// Enables cell-menu items for the current selection. While a cell is being edited, only
        /// Undo is enabled, and it cancels the edit.
        /// </summary>
        private void CellContextMenu_Opening(object sender, System.ComponentModel.CancelEventArgs e)
        {
            if (mMainGrid.Columns.Count == 0)
            {
                e.Cancel = true;
                return;
            }
            if (mMainGrid.IsCurrentCellInEditMode)
            {
                undoToolStripMenuItem.Enabled = true;
                cutToolStripMenuItem.Enabled = false;
                pasteToolStripMenuItem.Enabled = false;
                copyToolStripMenuItem.Enabled = false;
                deleteToolStripMenuItem.Enabled = false;
                insertRowToolStripMenuItem.Enabled = false;
                deleteRowToolStripMenuItem.Enabled = false;
                clearRowToolStripMenuItem.Enabled = false;
                moveUpToolStripMenuItem.Enabled = false;
                moveDownToolStripMenuItem.Enabled = false;
                return;
            }
            bool isReadOnly = true;
            mFirstContextMenuSource = mLastContextMenuSource = null ;
            // Finds the topmost and bottommost selected cells and whether any selected cell is
            // editable. Cut and Delete need an editable cell.
            foreach (DataGridViewCell cell in mMainGrid.SelectedCells)
            {
                if (!cell.ReadOnly)
                    isReadOnly = false ;
                if (mFirstContextMenuSource == null || mFirstContextMenuSource.RowIndex > cell.RowIndex)
                        mFirstContextMenuSource = cell;
                if (mLastContextMenuSource == null || mLastContextMenuSource.RowIndex < cell.RowIndex)
                        mLastContextMenuSource = cell;
            }
            // A selection that reaches the trailing new row counts as no selection for the row
            // items, since that row has no table row.
            bool hasSelection = mFirstContextMenuSource != null && !(mLastContextMenuSource.RowIndex == mMainGrid.Rows.Count - 1);
            // Undo is offered only when the current cell's text differs from the snapshot taken
            // when it became current.
            undoToolStripMenuItem.Enabled = mbUndoable && (mUndoValue is String) && (mMainGrid.CurrentCell != null) &&
                (mMainGrid.CurrentCell.FormattedValue as string != mUndoValue as string);
            cutToolStripMenuItem.Enabled = isReadOnly ? false : hasSelection;
            pasteToolStripMenuItem.Enabled = mFirstContextMenuSource != null;
            copyToolStripMenuItem.Enabled = hasSelection;
            deleteToolStripMenuItem.Enabled = isReadOnly ? false : hasSelection;
            insertRowToolStripMenuItem.Enabled = true;
            deleteRowToolStripMenuItem.Enabled = hasSelection;
            clearRowToolStripMenuItem.Enabled = hasSelection;
            moveUpToolStripMenuItem.Enabled = hasSelection ? mFirstContextMenuSource.RowIndex > 0 : false;
            // Move down needs the bottom row to be above the last table row. For example, with 5
            // table rows the grid has 6, and a bottom row of 4 cannot move down.
            moveDownToolStripMenuItem.Enabled = hasSelection ? mLastContextMenuSource.RowIndex < mMainGrid.Rows.Count - 2 : false;
        }

        /// <summary>
        /// Sets the last-value item's target only when the click is on an editable custom cell.
        /// Elsewhere the menu still opens, but its item does nothing.
        /// </summary>
        private void LastValueMenu_Opening(object sender, System.ComponentModel.CancelEventArgs e)
        {
            mLastContextMenuSource = mFirstContextMenuSource = null;
            Point p = mCustomGrid.PointToClient(Cursor.Position);
            DataGridView.HitTestInfo hitTestInfo = mCustomGrid.HitTest(p.X, p.Y);
            if (hitTestInfo.Type == DataGridViewHitTestType.Cell && !mCustomGrid.Columns[hitTestInfo.ColumnIndex].ReadOnly)
            {
                mFirstContextMenuSource = mCustomGrid[hitTestInfo.ColumnIndex, hitTestInfo.RowIndex];
            }
        }

        /// <summary>
        /// Sorts the table by the source column and then reorders grid rows to match with a
        /// RowsSorter over mTable. Validate commits any pending edit first. Sorting one column
        /// toggles its direction, and switching columns starts ascending: A gives ascending, A
        /// again gives descending, and B gives ascending.
        /// </summary>
        private void sortColumnToolStripMenuItem_Click(object sender, EventArgs e)
        {
            if (mFirstContextMenuSource == null)
                return ;
            if (!Validate())
                return ;
            DataGridViewColumn column = mMainGrid.Columns[mFirstContextMenuSource.ColumnIndex];
            mbSortAscending = column != mSortColumn || !mbSortAscending ;
            BlockPropertiesTableColumn myColumn = (BlockPropertiesTableColumn)column.Tag;
            mTable.Rows.Sort(myColumn, mbSortAscending);
            mMainGrid.Sort(new RowsSorter(mTable));
            if (mSortColumn != null && mSortColumn != column)
                mSortColumn.HeaderCell.SortGlyphDirection = SortOrder.None ;
            column.HeaderCell.SortGlyphDirection = mbSortAscending ? SortOrder.Ascending : SortOrder.Descending;
            mSortColumn = column;
        }
    
        /// <summary>
        /// Auto-sizes every column to its header text. Widths change with the guard raised, so none
        /// of them is recorded as a user width. mLastColumn is then reset, so the fill column's
        /// current width becomes its new unpadded width.
        /// </summary>
        private void maximumAllHeadingsToolStripMenuItem_Click(object sender, EventArgs e)
        {
            mbDisableComputingColumnWidth = true ;
            mMainGrid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.ColumnHeader);
            mbDisableComputingColumnWidth = false ;
            mLastColumn = null ;
            UpdateLastColumn();
        }
    
        /// <summary>
        /// Same as the headings variant, but sized to cell contents without headers.
        /// </summary>
        private void maximizeAllToolStripMenuItem_Click(object sender, EventArgs e)
        {
            mbDisableComputingColumnWidth = true;
            mMainGrid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCellsExceptHeader);
            mbDisableComputingColumnWidth = false;
            mLastColumn = null;
            UpdateLastColumn();
        }
        
        /// <summary>
        /// Switching to Fill shares the client width among the columns by their fill weights.
        /// Switching back to None keeps those widths as fixed widths.
        /// </summary>
        private void sizeColumnsEqualllyToolStripMenuItem_Click(object sender, EventArgs e)
        {
            mbDisableComputingColumnWidth = true;
            mMainGrid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill ;
            mMainGrid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None;
            mbDisableComputingColumnWidth = false;
            mLastColumn = null;
            UpdateLastColumn();
        }
    
        /// <summary>
        /// Removes the source column from the table and the grid. An edit in that same column is
        /// cancelled, and any other edit must validate first, or nothing is removed. Removing the
        /// grid column also removes its custom twin through mMainGrid_ColumnRemoved.
        /// </summary>
        private void deleteColumnsToolStripMenuItem_Click(object sender, EventArgs e)
        {
            if (mFirstContextMenuSource == null)
                return;
            if (mMainGrid.IsCurrentCellInEditMode && mMainGrid.CurrentCell.ColumnIndex == mFirstContextMenuSource.ColumnIndex)
            {
                mMainGrid.CancelEdit();
            }
            else if (!Validate())
            {
                return;
            }
            DataGridViewColumn column = mMainGrid.Columns[mFirstContextMenuSource.ColumnIndex];
            mTable.Columns.Remove((BlockPropertiesTableColumn)column.Tag);
            mMainGrid.Columns.Remove(column);
            mMainGrid_Refresh(); 
        }

        /// <summary>
        /// Resets the clicked custom cell to the "**Last**" choice by storing an empty buffer as
        /// the column's UnmatchedValue.
        /// </summary>
        private void lastValueToolStripMenuItem_Click(object sender, EventArgs e)
        {
            if (mFirstContextMenuSource != null && mFirstContextMenuSource.DataGridView == mCustomGrid)
            {
                ((BlockPropertiesTableColumn)mCustomGrid.Columns[mFirstContextMenuSource.ColumnIndex].Tag).UnmatchedValue =
                    new ResultBuffer();
                mFirstContextMenuSource.Value = LocalResources.GetString("**Last**");
                mFirstContextMenuSource = null;
            }
        }

        /// <summary>
        /// In edit mode, drops the edit. Otherwise it re-enters edit, puts the snapshot value into
        /// the editor and ends the edit. The restored value then goes through the normal validating
        /// and parsing handlers into mTable.
        /// </summary>
        private void undoToolStripMenuItem_Click(object sender, EventArgs e)
        {
            if (mMainGrid.CurrentCell != null && mMainGrid.CurrentCell.IsInEditMode)
            {
                mMainGrid.CancelEdit();
            }
            else if (mbUndoable)
            {
                mMainGrid.BeginEdit(true);
                IDataGridViewEditingControl editingControl = mMainGrid.EditingControl as IDataGridViewEditingControl;
                if (editingControl != null)
                {
                    editingControl.EditingControlFormattedValue = mUndoValue;
                }
                mMainGrid.EndEdit();
            }
        }

        /// <summary>
        /// Takes the undo snapshot whenever the current cell changes. No current cell means nothing
        /// to undo.
        /// </summary>
        private void mMainGrid_CurrentCellChanged(object sender, EventArgs e)
        {
            if (mMainGrid.CurrentCell != null)
            {
                mbUndoable = true;
                mUndoValue = mMainGrid.CurrentCell.FormattedValue; 
            }
            else
            {
                mbUndoable = false;
                mUndoValue = null;
            }
        }

        /// <summary>
        /// Copy runs before delete, so the clipboard gets the values before they are cleared.
        /// </summary>
        private void cutToolStripMenuItem_Click(object sender, EventArgs e)
        {
            copyToolStripMenuItem_Click(sender, e);
            deleteToolStripMenuItem_Click(sender, e);
        }

        private void copyToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // GetClipboardContent covers the selected cells without header text, as
            // ClipboardCopyMode is set. It returns null when nothing is selected.
            DataObject dataObj  = mMainGrid.GetClipboardContent();
            if (dataObj != null)
                Clipboard.SetDataObject(dataObj);
        }

        /// <summary>
        /// Moves the PreviewPaste subscription to whichever editing control the grid is now
        /// showing. Controls that are not IPasteText end up with none.
        /// </summary>
        private void mMainGrid_EditingControlShowing(object sender, DataGridViewEditingControlShowingEventArgs e)
        {
            IPasteText control = e.Control as IPasteText;
            if (mCurrentPasteControl == control)
                return;
            if (mCurrentPasteControl != null)
                mCurrentPasteControl.PreviewPaste -= new System.ComponentModel.HandledEventHandler(PasteTextBox_PreviewPaste);
            mCurrentPasteControl = control;
            if (mCurrentPasteControl != null)
                mCurrentPasteControl.PreviewPaste += new System.ComponentModel.HandledEventHandler(PasteTextBox_PreviewPaste);
        }

        /// <summary>
        /// Intercepts pastes into a cell editor only when the clipboard text has a tab or line
        /// break, meaning several cells. For example, for "10\t20\n30\t40", "10" goes into the
        /// editor. The edit is validated and committed, the whole block is pasted through
        /// pasteToolStripMenuItem_Click, and editing resumes. Single-value text is left to the
        /// editor's normal paste.
        /// </summary>
        private void PasteTextBox_PreviewPaste(object sender, System.ComponentModel.HandledEventArgs e)
        {
            if (e.Handled)
                return;
            IDataObject dataObject = Clipboard.GetDataObject();
            if (dataObject == null)
                return;
            string text = (string)dataObject.GetData(DataFormats.Text);
            if (String.IsNullOrEmpty(text))
                return;
            int i;
            if ((i = text.IndexOfAny(new char[] { '\t', '\n', '\r' })) == -1)
                return;
            string sub = text.Substring(0, i);
            IPasteText edit = mMainGrid.EditingControl as IPasteText;
            if (edit == null)
                return;
            edit.PasteText(sub);
            e.Handled = true;
            // If the first fragment does not validate, only that fragment is pasted and the block
            // paste is skipped.
            if (!Validate())
                return;
            pasteToolStripMenuItem_Click(null, null);
            mMainGrid.BeginEdit(false);
        }

        /// <summary>
        /// Pastes clipboard cells into the table, starting at the top-left selected cell. Rows
        /// reaching the end of the table are appended, and columns past the last table column are
        /// dropped. Read-only columns and cells whose conversion failed keep their old values. The
        /// pasted row range is refreshed afterwards.
        /// </summary>
        private void pasteToolStripMenuItem_Click(object sender, EventArgs e)
        {
            int rowOrigin;
            int columnOrigin;
            GetTopLeftSelectedCell(out rowOrigin, out columnOrigin);
            DataTable dataTable = ValidateClipboardContent(columnOrigin);
            if (dataTable == null)
                return;
            for (int row = 0; row < dataTable.Rows.Count; row++)
            {
                int rowIndex = rowOrigin + row;
                // Reaching the table's end appends a row. The menu source is cleared so the insert
                // goes at the end rather than at the selection.
                if (rowIndex == mTable.Rows.Count)
                {
                    mFirstContextMenuSource = null ;
                    insertRowToolStripMenuItem_Click(null, null);
                }
                else if (rowIndex > mTable.Rows.Count)
                {
                    break;
                }
                for (int column = 0; column < dataTable.Columns.Count; column++)
                {
                    int columnIndex = columnOrigin + column;
                    if (columnIndex >= mTable.Columns.Count)
                        break;
                    // The column origin is a DisplayIndex. It addresses table columns directly
                    // because table order follows display order.
                    if (mTable.Columns[columnIndex].Editable)
                    {
                        // Cells in read-only or out-of-range columns were left as strings by
                        // ValidateClipboardContent. For them, and for failed conversions, the as
                        // cast yields null and nothing is written.
                        ResultBuffer resBuf = dataTable.Rows[row][column] as ResultBuffer;
                        if (resBuf != null)
                            mTable.Rows[rowIndex][columnIndex] = resBuf;
                    }
                }
            }
            mMainGrid_Refresh(rowOrigin, dataTable.Rows.Count);
        }

        /// <summary>
        /// Turns clipboard text into a DataTable of ResultBuffers converted for the target columns.
        /// It returns null when there is nothing to paste or the user stops after a conversion
        /// error.
        /// </summary>
        private DataTable ValidateClipboardContent(int beginColumnIndex)
        {
            IDataObject dataObject = Clipboard.GetDataObject();
            if (dataObject == null)
                return null;
            string text = (string)dataObject.GetData(DataFormats.Text);
            if (String.IsNullOrEmpty(text))
                return null;
            DataTable dt = new DataTable();
    
            // Splitting on both CR and LF with empty entries removed means a CRLF line end makes
            // no blank row.
            char[] rowDelimiter = new char[] { '\r', '\n' };
            char[] colDelimiter = new char[] { '\t' };
            foreach (string line in text.Split(rowDelimiter, StringSplitOptions.RemoveEmptyEntries))
            {
                if (string.IsNullOrEmpty(line))
                    continue;
                string[] col = line.Split(colDelimiter);
                // Columns grow to the widest line, and shorter lines are padded with the
                // empty-string default. For example, "a\tb\r\nc" gives 2 columns, with rows [a, b]
                // and [c, ""].
                while (dt.Columns.Count < col.Length)
                {
                    DataColumn column = new DataColumn(null, typeof(object));
                    column.DefaultValue = string.Empty;
                    dt.Columns.Add(column);
                }
                dt.Rows.Add(col);
            }
            if (dt.Columns.Count == 0 || dt.Rows.Count == 0)
                return null;
            bool bContinuePaste = false;
            for (int column = 0; column < dt.Columns.Count; column++)
            {
                int columnIndex = column + beginColumnIndex;
                if (columnIndex >= mTable.Columns.Count)
                    continue;
                if (!mTable.Columns[columnIndex].Editable)
                    continue;
                using (IParameter parameter=mTable.Columns[columnIndex].Parameter)
                {
                    for (int row = 0; row < dt.Rows.Count; row++)
                    {
                        ResultBuffer resBuf = StringToResultBuffer(dt.Rows[row][column].ToString(), parameter);
                        // Only the first failed conversion asks the user. After Continue, later
                        // failures stay null silently. Any other answer cancels the whole paste.
                        if (resBuf == null && !bContinuePaste)
                        {
                            if (TaskDialog.CreateFromFile(AcadTaskDialogs.Source(), AcadTaskDialogs.AcAuthEnvironBTablePasteError, null).Show(this) !=
                                AcadTaskDialogs.AcAuthEnvironBTablePasteError_ContinuePasteButon)
                                return null;
                            bContinuePaste = true;
                        }
                        ParameterValueSet pvSet = parameter.ValueSet; 
                        // Empty and failed values have no first item, so they skip the value-set
                        // check. A non-empty illegal value is moved to its closest legal value, as
                        // with typing.
                        if (GetResultBufferValue(resBuf) != null && pvSet != null && !pvSet.ValueIsLegal(resBuf))
                            resBuf = pvSet.GetClosestLegalValue(resBuf);
                        dt.Rows[row][column] = resBuf;
                    }
                }
            }
            return dt;
        }
    
        /// <summary>
        /// Takes the lowest selected row and the lowest selected display index independently, so
        /// the origin may not itself be a selected cell. With no selection it is 0, 0.
        /// </summary>
        private void GetTopLeftSelectedCell(out int rowOrigin, out int columnOrigin)
        {
            rowOrigin = -1;
            columnOrigin = -1;
            foreach (DataGridViewCell cell in mMainGrid.SelectedCells)
            {
                if (rowOrigin < 0 || rowOrigin > cell.RowIndex)
                    rowOrigin = cell.RowIndex;
                if (columnOrigin < 0 || columnOrigin > cell.OwningColumn.DisplayIndex)
                    columnOrigin = cell.OwningColumn.DisplayIndex;
            }
            if (rowOrigin < 0)
                rowOrigin = 0;
            if (columnOrigin < 0)
                columnOrigin = 0;
        }

        /// <summary>
        /// Clears each selected editable cell by storing an empty buffer at the column's
        /// DisplayIndex. It skips the trailing new row and read-only cells, and refreshes only if
        /// something changed.
        /// </summary>
        private void deleteToolStripMenuItem_Click(object sender, EventArgs e)
        {
            bool isModified = false;
            foreach (DataGridViewCell cell in mMainGrid.SelectedCells)
            {
                if (cell.RowIndex >= mTable.Rows.Count || cell.ReadOnly)
                    continue;
                int newIndex = mMainGrid.Columns[cell.ColumnIndex].DisplayIndex;
                mTable.Rows[cell.RowIndex][newIndex] = new ResultBuffer();
                cell.Value = string.Empty;
                isModified = true;
            }
            if (isModified)
                mMainGrid_Refresh();
        }

        /// <summary>
        /// Inserts an empty row above the top selected row, or before the trailing new row when
        /// there is no source. The table row is added first, so the grid's RowsAdded sees grid
        /// count equal to table count plus one and only retags rows instead of adding a second
        /// table row.
        /// </summary>
        private void insertRowToolStripMenuItem_Click(object sender, EventArgs e)
        {
            int index = mFirstContextMenuSource != null ? mFirstContextMenuSource.RowIndex : mMainGrid.Rows.Count - 1;
            mTable.Rows.AddAt(index);
            mMainGrid.Rows.Insert(index, 1);
            mMainGrid_Refresh(index);
        }

        /// <summary>
        /// Removes every row that has a selected cell from both the table and the grid. Going from
        /// the highest index down keeps the lower indexes valid while rows are removed.
        /// </summary>
        private void deleteRowToolStripMenuItem_Click(object sender, EventArgs e)
        {
            bool[] selected = new bool[mMainGrid.Rows.Count];
            foreach (DataGridViewCell cell in mMainGrid.SelectedCells)
            {
                selected[cell.RowIndex] = true;
            }
            for (int i = selected.Length - 1; i >= 0; i--)
            {
                if (selected[i])
                {
                    mTable.Rows.Remove(i);
                    mMainGrid.Rows.RemoveAt(i);
                }
            }
        }

        /// <summary>
        /// Clears every editable cell in each row that has a selected cell, then refreshes from the
        /// lowest to the highest such row. For example, rows 1 and 3 selected refreshes rows 1 to
        /// 3.
        /// </summary>
        private void clearRowToolStripMenuItem_Click(object sender, EventArgs e)
        {
            bool[] selected = new bool[mTable.Rows.Count];
            int minIndex = mTable.Columns.Count;
            int maxIndex = 0;
            
            foreach (DataGridViewCell cell in mMainGrid.SelectedCells)
            {
                int rowIndex = cell.RowIndex;
                if (selected[rowIndex] == true || rowIndex >= mTable.Rows.Count)
                    continue;
                selected[rowIndex] = true;
                if (minIndex > rowIndex)
                    minIndex = rowIndex ;
                if (maxIndex < rowIndex)
                    maxIndex = rowIndex ;
                // The read-only test uses the grid column, and the table column is addressed
                // through its DisplayIndex.
                for (int i = 0; i < mMainGrid.Columns.Count; i++)
                {
                    if (!mMainGrid.Columns[i].ReadOnly)
                    {
                        int newIndex = mMainGrid.Columns[i].DisplayIndex;
                        mTable.Rows[rowIndex][newIndex] = new ResultBuffer();
                    }
                }
            }
            if (maxIndex >= minIndex)
                mMainGrid_Refresh(minIndex, maxIndex - minIndex + 1); 
        }

        /// <summary>
        /// Moves every row with a selected cell up by one, in both the table and the grid, then
        /// selects the same cells again. If the top row is selected, nothing moves. Going upward
        /// keeps blocks together: with rows 2 and 3 selected, 2 moves to 1 and then 3 moves to 2.
        /// </summary>
        private void moveUpToolStripMenuItem_Click(object sender, EventArgs e)
        {
            DataGridViewSelectedCellCollection cells = mMainGrid.SelectedCells;
            bool[] selected = new bool[mMainGrid.Rows.Count];
            foreach (DataGridViewCell cell in cells)
            {
                selected[cell.RowIndex] = true;
            }
            if (selected[0])
                return;
            for (int i = 1; i < selected.Length; i++)
            {
                if (selected[i])
                {
                    mTable.Rows.Move(i, i - 1);
                    // The same row object is removed and inserted again, so its cells and their
                    // values move with it. The insert raises RowsAdded, which retags rows with
                    // their table rows.
                    DataGridViewRow row = mMainGrid.Rows[i];
                    mMainGrid.Rows.RemoveAt(i);
                    mMainGrid.Rows.Insert(i - 1, row);
                }
            }
            mMainGrid.ClearSelection();
            foreach (DataGridViewCell cell in cells)
            {
                cell.Selected = true;
            }
        }

        /// <summary>
        /// Mirror of moving up, going downward from the second-to-last grid row. If the last grid
        /// row is selected, nothing moves.
        /// </summary>
        private void moveDownToolStripMenuItem_Click(object sender, EventArgs e)
        {
            DataGridViewSelectedCellCollection cells = mMainGrid.SelectedCells;
            bool[] selected = new bool[mMainGrid.Rows.Count];
            foreach (DataGridViewCell cell in cells)
            {
                selected[cell.RowIndex] = true;
            }
            if (selected[selected.Length - 1])
                return;
            for (int i = selected.Length - 2; i >= 0; i--)
            {
                if (selected[i])
                {
                    mTable.Rows.Move(i, i + 1);
                    DataGridViewRow row = mMainGrid.Rows[i];
                    mMainGrid.Rows.RemoveAt(i);
                    mMainGrid.Rows.Insert(i + 1, row);
                }
            }
            mMainGrid.ClearSelection();
            foreach (DataGridViewCell cell in cells)
            {
                cell.Selected = true;
            }
        }

        /// <summary>
        /// Fills in a main-grid header tooltip only when none was set. It shows the parameter name,
        /// and the description on a second line when there is one.
        /// </summary>
        private void mHelpProvider_NeedToolTip(object sender, Autodesk.Internal.Windows.NeedToolTipEventArgs e)
        {
            if (e.Owner != mMainGrid || e.Content != null)
                return;
            DataGridViewColumn column = e.OwnerItem as DataGridViewColumn;
            if (column == null)
                return;
            BlockPropertiesTableColumn myColumn = column.Tag as BlockPropertiesTableColumn;
            if (myColumn == null)
                return;
            using (IParameter parameter=myColumn.Parameter)
            {
                string content = parameter.Name;
                string description = parameter.Description;
                if (!String.IsNullOrEmpty(description))
                    content += '\n' + description;
                e.Content = content;
            }
        }

        /// <summary>
        /// For the message with code 0x10, mbClosing is raised while the base form handles it. It
        /// is lowered after every message.
        /// </summary>
        protected override void WndProc(ref Message m)
        {
            if (m.Msg == 0x10)
                mbClosing = true;
            base.WndProc(ref m);
            mbClosing = false;
        }

        /// <summary>
        /// Linear search from a display position, such as a table column index, to the grid
        /// column's Index. It throws when no column has that position.
        /// </summary>
        private int GetColumnIndexFromDisplayIndex(int displayIndex)
        {
            foreach (DataGridViewColumn column in mMainGrid.Columns)
            {
                if (column.DisplayIndex == displayIndex)
                    return column.Index;
            }
            throw new ArgumentOutOfRangeException("displayIndex");
        }

        /// <summary>
        /// Value of the first item, or null for a null buffer or one with no items.
        /// </summary>
        private static object GetResultBufferValue(ResultBuffer buf)
        {
            if (buf == null)
                return null;
            object value = null;
            ResultBufferEnumerator e = buf.GetEnumerator();
            while (e.MoveNext())
            {
                value = e.Current.Value ;
                break;
            }
            return value;
        }

        /// <summary>
        /// Order used for list drop-downs and picker sorting. The same buffer compares equal. A
        /// null or empty buffer compares equal to anything, strings compare ordinally, doubles
        /// compare numerically, and all other pairs, including integer values, compare equal.
        /// </summary>
        private static int CompareResultBuffer(ResultBuffer x, ResultBuffer y)
        {
            if (x == y)
                return 0;
            object xValue = GetResultBufferValue(x);
            object yValue = GetResultBufferValue(y);
            if ((xValue == null) || (yValue == null))
                return 0;
            if ((xValue is string) && (yValue is string))
                return String.Compare((String)xValue, (string)yValue, StringComparison.Ordinal);
            if ((xValue is double) && (yValue is double))
                return ((double)xValue).CompareTo((double)yValue);
            return 0;
        }
    
        /// <summary>
        /// Formats a buffer's first value for display by parameter type. An empty buffer gives an
        /// empty string.
        /// </summary>
        private static String ResultBufferToString(ResultBuffer buf, IParameter parameter)
        {
            object value = GetResultBufferValue(buf);
            if (value == null)
                return String.Empty;
            switch (parameter.DataType)
            {
                case DwgDataType.DwgReal:
                    // Reads the current LUNITS system variable on every call.
                    int luValue = int.Parse(Autodesk.AutoCAD.ApplicationServices.Core .Application.GetSystemVariable("LUNITS").ToString());
                    BlockUserParameter userParameter = parameter.ParameterObject as BlockUserParameter;
                    if (userParameter != null)
                    {
                        // Under the architectural or fractional unit modes, distance, X and Y user
                        // parameters are shown as decimal distances, using -1 as the precision
                        // argument. Other reals use the current distance or angle format.
                        if ((luValue == (int)UnitMode.Architectual) || (luValue == (int)UnitMode.Fractional))
                        {
                            if ((userParameter.UserParamType == UserParameterType.Distance) ||
                                (userParameter.UserParamType == UserParameterType.X) ||
                                (userParameter.UserParamType == UserParameterType.Y))
                                return Converter.DistanceToString((double)value, DistanceUnitFormat.Decimal, -1);
                        }
                    }
                    if (!parameter.Angular)
                        return Converter.DistanceToString((double)value);
                    else
                        return Converter.AngleToString((double)value);

                case DwgDataType.DwgInt16:
                    BlockFlipParameter flipParameter = parameter.ParameterObject as BlockFlipParameter;
                    if (flipParameter != null)
                    {
                        // Flip parameters show labels instead of numbers: 1 gives the
                        // flipped-state label, and any other value gives the base-state label.
                        if ((short)value == 1)
                            return flipParameter.FlippedStateLabel ;
                        else
                            return flipParameter.BaseStateLabel ;
                    }
                    break;

                default:
                    break;
            }
            return value.ToString();
        }
    
        /// <summary>
        /// Parses display text into a buffer for the parameter's type. Empty text gives an empty
        /// buffer, meaning a cleared cell. Text that cannot be parsed, or a type not handled here,
        /// gives null, which callers treat as invalid.
        /// </summary>
        private static ResultBuffer StringToResultBuffer(String str, IParameter parameter)
        {
            if (string.IsNullOrEmpty(str))
                return new ResultBuffer();
            DwgDataType dataType = parameter.DataType;
            try
            {
                switch (dataType)
                {
                    case DwgDataType.DwgNull:
                        return new ResultBuffer();
                    case DwgDataType.DwgReal:
                        return new ResultBuffer(new TypedValue((short)DxfCode.Real,
                                                               parameter.Angular ? Converter.StringToAngle(str) : Converter.StringToDistance(str)));
                    case DwgDataType.DwgInt16:
                        short value;
                        BlockFlipParameter flipParameter = parameter.ParameterObject as BlockFlipParameter;
                        // For a flip parameter, text equal to the flipped label becomes 1 and any
                        // other text becomes 0, so this type never fails on a label mismatch.
                        if (flipParameter == null)
                            value = short.Parse(str);
                        else if (str == flipParameter.FlippedStateLabel)
                            value = 1;
                        else
                            value = 0;
                        return new ResultBuffer(new TypedValue((short)DxfCode.Int16, value));
                    case DwgDataType.DwgText:
                        return new ResultBuffer(new TypedValue((short)DxfCode.Text, str));
                    case DwgDataType.DwgInt32:
                        // Parsed as a long. Text such as "abc" fails with FormatException, and a
                        // number beyond the long range fails with OverflowException; both return
                        // null.
                        return new ResultBuffer(new TypedValue((short)DxfCode.Int32, long.Parse(str)));
                    default:
                        break;
                }
            }
            catch (RuntimeException)
            {
                return null;
            }
            catch (FormatException)
            {
                return null;
            }
            catch (OverflowException)
            {
                return null;
            }
            return null;
        }
    
        private bool InBlockEditor
        {
            get
            {
                return mbInBlockEditor ;
            }
        }

        private bool HasNewButton
        {
            get
            {
                return mbNewButton ;
            }
        }

        /// <summary>
        /// Table index of the selected row in picker mode, or -1 when zero or several rows are
        /// selected.
        /// </summary>
        public int ActiveRowIndex
        {
            get 
            { 
                return mActiveRowIndex; 
            }
        }

        /// <summary>
        /// Records the scale factor applied to the form in the static mFactor, for later width and
        /// painting calculations.
        /// </summary>
        protected override void ScaleControl(SizeF factor, BoundsSpecified specified)
        {
            base.ScaleControl(factor, specified);
            Autodesk.Windows.Forms.ContainerExtensions.OnScaleControl(this, factor);
            mFactor = Autodesk.Windows.Forms.ScaleFactorExtensions.ToScaleFactor2D(factor);
        }

        /// <summary>
        /// Builds the controls used by both modes; the constructor then adjusts them per mode. The
        /// grid's new row starts off and is turned on in editor mode, and CancelButton set here is
        /// cleared in that mode. The checkbox handler is attached here, so LoadData setting Checked
        /// resizes the form. Width and client-size handlers on the main grid apply in both modes.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(BlockPropertiesTableDialog));
            this.insertRowToolStripMenuItem = new ToolStripMenuItem();
            this.deleteRowToolStripMenuItem = new ToolStripMenuItem();
            this.clearRowToolStripMenuItem = new ToolStripMenuItem();
            this.toolStripSeparator4 = new ToolStripSeparator();
            this.moveUpToolStripMenuItem = new ToolStripMenuItem();
            this.moveDownToolStripMenuItem = new ToolStripMenuItem();
            this.label1 = new System.Windows.Forms.Label();
            this.toolStrip1 = new EventFixToolStrip();
            this.mAddPropBtn = new System.Windows.Forms.ToolStripButton();
            this.mNewPropBtn = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.mAuditBtn = new System.Windows.Forms.ToolStripButton();
            DataGridViewCellStyle dataGridViewCellStyle2 = new System.Windows.Forms.DataGridViewCellStyle();
            this.mMainGrid = new System.Windows.Forms.DataGridView();
            this.mCustomGrid = new System.Windows.Forms.DataGridView();
            this.mMustMatch = new System.Windows.Forms.CheckBox();
            this.mCustomGridLabel = new System.Windows.Forms.Label();
            this.mOkBtn = new System.Windows.Forms.Button();
            this.mCancelBtn = new FocusableButton();
            this.mHelpBtn = new System.Windows.Forms.Button();
            this.mColumnHeaderMenu = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.sortColumnToolStripMenuItem = new ToolStripMenuItem();
            this.toolStripSeparator2 = new ToolStripSeparator();
            this.maximumAllHeadingsToolStripMenuItem = new ToolStripMenuItem();
            this.maximizeAllToolStripMenuItem = new ToolStripMenuItem();
            this.sizeColumnsEqualllyToolStripMenuItem = new ToolStripMenuItem();
            this.toolStripSeparator3 = new ToolStripSeparator();
            this.deleteColumnsToolStripMenuItem = new ToolStripMenuItem();
            this.mCellMenu = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.undoToolStripMenuItem = new ToolStripMenuItem();
            this.toolStripSeparator6 = new ToolStripSeparator();
            this.cutToolStripMenuItem = new ToolStripMenuItem();
            this.copyToolStripMenuItem = new ToolStripMenuItem();
            this.pasteToolStripMenuItem = new ToolStripMenuItem();
            this.toolStripSeparator5 = new ToolStripSeparator();
            this.deleteToolStripMenuItem = new ToolStripMenuItem();
            this.toolStripSeparator7 = new ToolStripSeparator();
            this.mLastValueMenu = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.lastValueToolStripMenuItem = new ToolStripMenuItem();
            ToolStripMenuItem rowsToolStripMenuItem = new ToolStripMenuItem();
            this.toolStrip1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)this.mMainGrid).BeginInit();
            ((System.ComponentModel.ISupportInitialize)this.mCustomGrid).BeginInit();
            this.mColumnHeaderMenu.SuspendLayout();
            this.mCellMenu.SuspendLayout();
            this.mLastValueMenu.SuspendLayout();
            this.SuspendLayout();
            //
            // rowsToolStripMenuItem
            //
            rowsToolStripMenuItem.DropDownItems.AddRange(new ToolStripItem[] {
            this.insertRowToolStripMenuItem,
            this.deleteRowToolStripMenuItem,
            this.clearRowToolStripMenuItem,
            this.toolStripSeparator4,
            this.moveUpToolStripMenuItem,
            this.moveDownToolStripMenuItem});
            rowsToolStripMenuItem.Name = "rowsToolStripMenuItem";
            resources.ApplyResources(rowsToolStripMenuItem, "rowsToolStripMenuItem");
            //
            // insertRowToolStripMenuItem
            //
            this.insertRowToolStripMenuItem.Name = "insertRowToolStripMenuItem";
            resources.ApplyResources(this.insertRowToolStripMenuItem, "insertRowToolStripMenuItem");
            this.insertRowToolStripMenuItem.Click += new System.EventHandler(this.insertRowToolStripMenuItem_Click);
            //
            // deleteRowToolStripMenuItem
            //
            this.deleteRowToolStripMenuItem.Name = "deleteRowToolStripMenuItem";
            resources.ApplyResources(this.deleteRowToolStripMenuItem, "deleteRowToolStripMenuItem");
            this.deleteRowToolStripMenuItem.Click += new System.EventHandler(this.deleteRowToolStripMenuItem_Click);
            //
            // clearRowToolStripMenuItem
            //
            this.clearRowToolStripMenuItem.Name = "clearRowToolStripMenuItem";
            resources.ApplyResources(this.clearRowToolStripMenuItem, "clearRowToolStripMenuItem");
            this.clearRowToolStripMenuItem.Click += new System.EventHandler(this.clearRowToolStripMenuItem_Click);
            //
            // toolStripSeparator4
            //
            this.toolStripSeparator4.Name = "toolStripSeparator4";
            resources.ApplyResources(this.toolStripSeparator4, "toolStripSeparator4");
            //
            // moveUpToolStripMenuItem
            //
            this.moveUpToolStripMenuItem.Name = "moveUpToolStripMenuItem";
            resources.ApplyResources(this.moveUpToolStripMenuItem, "moveUpToolStripMenuItem");
            this.moveUpToolStripMenuItem.Click += new System.EventHandler(this.moveUpToolStripMenuItem_Click);
            //
            // moveDownToolStripMenuItem
            //
            this.moveDownToolStripMenuItem.Name = "moveDownToolStripMenuItem";
            resources.ApplyResources(this.moveDownToolStripMenuItem, "moveDownToolStripMenuItem");
            this.moveDownToolStripMenuItem.Click += new System.EventHandler(this.moveDownToolStripMenuItem_Click);
            //
            // label1
            //
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            //
            // toolStrip1
            //
            this.toolStrip1.Items.AddRange(new ToolStripItem[] {
            this.mAddPropBtn,
            this.mNewPropBtn,
            this.toolStripSeparator1,
            this.mAuditBtn});
            resources.ApplyResources(this.toolStrip1, "toolStrip1");
            this.toolStrip1.Name = "toolStrip1";
            this.toolStrip1.ShowItemToolTips = false;
            this.toolStrip1.TabStop = true;
            //
            // mAddPropBtn
            //
            this.mAddPropBtn.DisplayStyle = ToolStripItemDisplayStyle.Image;
            resources.ApplyResources(this.mAddPropBtn, "mAddPropBtn");
            this.mAddPropBtn.Name = "mAddPropBtn";
            this.mAddPropBtn.Image = Autodesk.Windows.Forms.AdaptiveImage.Bitmap(new Uri("pack://application:,,,/AcAeNet;component/Resources/Images/Add_Parameter.tif"));
            this.mAddPropBtn.Click += new System.EventHandler(this.mAddPropBtn_Click);
            //
            // mNewPropBtn
            //
            this.mNewPropBtn.DisplayStyle = ToolStripItemDisplayStyle.Image;
            resources.ApplyResources(this.mNewPropBtn, "mNewPropBtn");
            this.mNewPropBtn.Name = "mNewPropBtn";
            this.mNewPropBtn.Image = Autodesk.Windows.Forms.AdaptiveImage.Bitmap(new Uri("pack://application:,,,/AcAeNet;component/Resources/Images/New_Parameter.tif"));
            this.mNewPropBtn.Click += new System.EventHandler(this.mNewPropBtn_Click);
            //
            // toolStripSeparator1
            //
            this.toolStripSeparator1.Name = "toolStripSeparator1";
            resources.ApplyResources(this.toolStripSeparator1, "toolStripSeparator1");
            //
            // mAuditBtn
            //
            this.mAuditBtn.DisplayStyle = ToolStripItemDisplayStyle.Image;
            resources.ApplyResources(this.mAuditBtn, "mAuditBtn");
            this.mAuditBtn.Name = "mAuditBtn";
            this.mAuditBtn.Image = Autodesk.Windows.Forms.AdaptiveImage.Bitmap(new Uri("pack://application:,,,/AcAeNet;component/Resources/Images/Audit_Table.tif"));
            this.mAuditBtn.Click += new System.EventHandler(this.mAuditBtn_Click);
            //
            // mMainGrid
            //
            dataGridViewCellStyle2.WrapMode = DataGridViewTriState.False;
            this.mMainGrid.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCells;
            this.mMainGrid.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle2;
            this.mMainGrid.AllowUserToAddRows = false;
            this.mMainGrid.AllowUserToDeleteRows = false;
            this.mMainGrid.AllowUserToOrderColumns = true;
            this.mMainGrid.AllowUserToResizeRows = false;
            resources.ApplyResources(this.mMainGrid, "mMainGrid");
            this.mMainGrid.BackgroundColor = Color.White;
            this.mMainGrid.ClipboardCopyMode = DataGridViewClipboardCopyMode.EnableWithoutHeaderText;
            this.mMainGrid.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.mMainGrid.Name = "mMainGrid";
            this.mMainGrid.RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing;
            this.mMainGrid.CellFormatting += new System.Windows.Forms.DataGridViewCellFormattingEventHandler(this.mMainGrid_CellFormatting);
            this.mMainGrid.RowsAdded += new System.Windows.Forms.DataGridViewRowsAddedEventHandler(this.mMainGrid_RowsAdded);
            this.mMainGrid.RowsRemoved += new System.Windows.Forms.DataGridViewRowsRemovedEventHandler(this.mMainGrid_RowsRemoved);
            this.mMainGrid.Click += new EventHandler(this.mMainGrid_Click);
            this.mMainGrid.ClientSizeChanged += new EventHandler(this.mMainGrid_ClientSizeChanged);
            this.mMainGrid.ColumnWidthChanged += new System.Windows.Forms.DataGridViewColumnEventHandler(this.mMainGrid_ColumnWidthChanged);
            //
            // mCustomGrid
            //
            this.mCustomGrid.AllowUserToAddRows = false;
            this.mCustomGrid.AllowUserToDeleteRows = false;
            this.mCustomGrid.AllowUserToResizeRows = false;
            resources.ApplyResources(this.mCustomGrid, "mCustomGrid");
            this.mCustomGrid.BackgroundColor = Color.White;
            this.mCustomGrid.ClipboardCopyMode = DataGridViewClipboardCopyMode.EnableWithoutHeaderText;
            this.mCustomGrid.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.mCustomGrid.ColumnHeadersVisible = false;
            this.mCustomGrid.MultiSelect = false;
            this.mCustomGrid.Name = "mCustomGrid";
            this.mCustomGrid.RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing;
            this.mCustomGrid.SelectionMode = DataGridViewSelectionMode.CellSelect;
            this.mCustomGrid.ShowEditingIcon = false;
            //
            // mMustMatch
            //
            resources.ApplyResources(this.mMustMatch, "mMustMatch");
            this.mMustMatch.Checked = false;
            this.mMustMatch.CheckState = CheckState.Unchecked;
            this.mMustMatch.Name = "mMustMatch";
            this.mMustMatch.UseVisualStyleBackColor = true;
            this.mMustMatch.CheckedChanged += new System.EventHandler(this.mAllowCustom_CheckedChanged);
            //
            // label2
            //
            resources.ApplyResources(this.mCustomGridLabel, "label2");
            this.mCustomGridLabel.Name = "label2";
            //
            // mOkBtn
            //
            resources.ApplyResources(this.mOkBtn, "mOkBtn");
            this.mOkBtn.DialogResult = DialogResult.OK;
            this.mOkBtn.Name = "mOkBtn";
            this.mOkBtn.UseVisualStyleBackColor = true;
            //
            // mCancelBtn
            //
            resources.ApplyResources(this.mCancelBtn, "mCancelBtn");
            this.mCancelBtn.BecomingActiveButton = false;
            this.mCancelBtn.DialogResult = DialogResult.Cancel;
            this.mCancelBtn.Name = "mCancelBtn";
            this.mCancelBtn.UseVisualStyleBackColor = true;
            //
            // mHelpBtn
            //
            resources.ApplyResources(this.mHelpBtn, "mHelpBtn");
            this.mHelpBtn.Name = "mHelpBtn";
            this.mHelpBtn.UseVisualStyleBackColor = true;
            this.mHelpBtn.Click += new System.EventHandler(this.mHelpBtn_Click);
            //
            // mColumnHeaderMenu
            //
            this.mColumnHeaderMenu.Items.AddRange(new ToolStripItem[] {
            this.sortColumnToolStripMenuItem,
            this.toolStripSeparator2,
            this.maximumAllHeadingsToolStripMenuItem,
            this.maximizeAllToolStripMenuItem,
            this.sizeColumnsEqualllyToolStripMenuItem,
            this.toolStripSeparator3,
            this.deleteColumnsToolStripMenuItem});
            this.mColumnHeaderMenu.Name = "mColumnHeaderMenu";
            resources.ApplyResources(this.mColumnHeaderMenu, "mColumnHeaderMenu");
            //
            // sortColumnToolStripMenuItem
            //
            this.sortColumnToolStripMenuItem.Name = "sortColumnToolStripMenuItem";
            resources.ApplyResources(this.sortColumnToolStripMenuItem, "sortColumnToolStripMenuItem");
            this.sortColumnToolStripMenuItem.Click += new System.EventHandler(this.sortColumnToolStripMenuItem_Click);
            //
            // toolStripSeparator2
            //
            this.toolStripSeparator2.Name = "toolStripSeparator2";
            resources.ApplyResources(this.toolStripSeparator2, "toolStripSeparator2");
            //
            // maximumAllHeadingsToolStripMenuItem
            //
            this.maximumAllHeadingsToolStripMenuItem.Name = "maximumAllHeadingsToolStripMenuItem";
            resources.ApplyResources(this.maximumAllHeadingsToolStripMenuItem, "maximumAllHeadingsToolStripMenuItem");
            this.maximumAllHeadingsToolStripMenuItem.Click += new System.EventHandler(this.maximumAllHeadingsToolStripMenuItem_Click);
            //
            // maximizeAllToolStripMenuItem
            //
            this.maximizeAllToolStripMenuItem.Name = "maximizeAllToolStripMenuItem";
            resources.ApplyResources(this.maximizeAllToolStripMenuItem, "maximizeAllToolStripMenuItem");
            this.maximizeAllToolStripMenuItem.Click += new System.EventHandler(this.maximizeAllToolStripMenuItem_Click);
            //
            // sizeColumnsEqualllyToolStripMenuItem
            //
            this.sizeColumnsEqualllyToolStripMenuItem.Name = "sizeColumnsEqualllyToolStripMenuItem";
            resources.ApplyResources(this.sizeColumnsEqualllyToolStripMenuItem, "sizeColumnsEqualllyToolStripMenuItem");
            this.sizeColumnsEqualllyToolStripMenuItem.Click += new System.EventHandler(this.sizeColumnsEqualllyToolStripMenuItem_Click);
            //
            // toolStripSeparator3
            //
            this.toolStripSeparator3.Name = "toolStripSeparator3";
            resources.ApplyResources(this.toolStripSeparator3, "toolStripSeparator3");
            //
            // deleteColumnsToolStripMenuItem
            //
            this.deleteColumnsToolStripMenuItem.Name = "deleteColumnsToolStripMenuItem";
            resources.ApplyResources(this.deleteColumnsToolStripMenuItem, "deleteColumnsToolStripMenuItem");
            this.deleteColumnsToolStripMenuItem.Click += new System.EventHandler(this.deleteColumnsToolStripMenuItem_Click);
            //
            // mCellMenu
            //
            this.mCellMenu.Items.AddRange(new ToolStripItem[] {
            this.undoToolStripMenuItem,
            this.toolStripSeparator6,
            this.cutToolStripMenuItem,
            this.copyToolStripMenuItem,
            this.pasteToolStripMenuItem,
            this.toolStripSeparator5,
            this.deleteToolStripMenuItem,
            this.toolStripSeparator7,
            rowsToolStripMenuItem});
            this.mCellMenu.Name = "mCellMenu";
            resources.ApplyResources(this.mCellMenu, "mCellMenu");
            //
            // undoToolStripMenuItem
            //
            this.undoToolStripMenuItem.Name = "undoToolStripMenuItem";
            resources.ApplyResources(this.undoToolStripMenuItem, "undoToolStripMenuItem");
            this.undoToolStripMenuItem.Click += new System.EventHandler(this.undoToolStripMenuItem_Click);
            //
            // toolStripSeparator6
            //
            this.toolStripSeparator6.Name = "toolStripSeparator6";
            resources.ApplyResources(this.toolStripSeparator6, "toolStripSeparator6");
            //
            // cutToolStripMenuItem
            //
            this.cutToolStripMenuItem.Name = "cutToolStripMenuItem";
            resources.ApplyResources(this.cutToolStripMenuItem, "cutToolStripMenuItem");
            this.cutToolStripMenuItem.Click += new System.EventHandler(this.cutToolStripMenuItem_Click);
            //
            // copyToolStripMenuItem
            //
            this.copyToolStripMenuItem.Name = "copyToolStripMenuItem";
            resources.ApplyResources(this.copyToolStripMenuItem, "copyToolStripMenuItem");
            this.copyToolStripMenuItem.Click += new System.EventHandler(this.copyToolStripMenuItem_Click);
            //
            // pasteToolStripMenuItem
            //
            this.pasteToolStripMenuItem.Name = "pasteToolStripMenuItem";
            resources.ApplyResources(this.pasteToolStripMenuItem, "pasteToolStripMenuItem");
            this.pasteToolStripMenuItem.Click += new System.EventHandler(this.pasteToolStripMenuItem_Click);
            //
            // toolStripSeparator5
            //
            this.toolStripSeparator5.Name = "toolStripSeparator5";
            resources.ApplyResources(this.toolStripSeparator5, "toolStripSeparator5");
            //
            // deleteToolStripMenuItem
            //
            this.deleteToolStripMenuItem.Name = "deleteToolStripMenuItem";
            resources.ApplyResources(this.deleteToolStripMenuItem, "deleteToolStripMenuItem");
            this.deleteToolStripMenuItem.Click += new System.EventHandler(this.deleteToolStripMenuItem_Click);
            //
            // toolStripSeparator7
            //
            this.toolStripSeparator7.Name = "toolStripSeparator7";
            resources.ApplyResources(this.toolStripSeparator7, "toolStripSeparator7");
            //
            // mLastValueMenu
            //
            this.mLastValueMenu.Items.AddRange(new ToolStripItem[] {
            this.lastValueToolStripMenuItem});
            this.mLastValueMenu.Name = "mLastValueMenu";
            resources.ApplyResources(this.mLastValueMenu, "mLastValueMenu");
            //
            // lastValueToolStripMenuItem
            //
            this.lastValueToolStripMenuItem.Name = "lastValueToolStripMenuItem";
            resources.ApplyResources(this.lastValueToolStripMenuItem, "lastValueToolStripMenuItem");
            this.lastValueToolStripMenuItem.Click += new System.EventHandler(this.lastValueToolStripMenuItem_Click);
            //
            // BlockPropertiesTableDialog
            //
            this.AcceptButton = this.mOkBtn;
            this.CancelButton = this.mCancelBtn;
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.mHelpBtn);
            this.Controls.Add(this.mCancelBtn);
            this.Controls.Add(this.mOkBtn);
            this.Controls.Add(this.mCustomGrid);
            this.Controls.Add(this.mCustomGridLabel);
            this.Controls.Add(this.mMustMatch);
            this.Controls.Add(this.mMainGrid);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.toolStrip1);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.KeyPreview = true;
            this.Name = msRegistryKeyName ;
            this.ShowInTaskbar = false;
            this.SizeGripStyle = SizeGripStyle.Show;
            this.HelpRequested += new System.Windows.Forms.HelpEventHandler(this.BlockPropertiesTableDialog_HelpRequested);
            this.toolStrip1.ResumeLayout(false);
            this.toolStrip1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)this.mMainGrid).EndInit();
            ((System.ComponentModel.ISupportInitialize)this.mCustomGrid).EndInit();
            this.mColumnHeaderMenu.ResumeLayout(false);
            this.mCellMenu.ResumeLayout(false);
            this.mLastValueMenu.ResumeLayout(false);
            Autodesk.Windows.Forms.FormExtensions.EnableDefaultAutoScale(this, AutoScaleMode.Dpi, true);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #region Dispose

        /// <summary>
        /// The components container owns the three context menus and disposes them with the form.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #endregion
    }
}
