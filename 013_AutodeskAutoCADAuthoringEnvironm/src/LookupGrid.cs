/*
 * Shows a LookupTable in an editable grid and lets two grids act as one table: with Output false a
 * grid takes the table's input columns, with Output true its output columns. Rows come from the
 * table's DataView, sorted by row weight, and every row index in the class indexes that view. A
 * BuddyGrid receives row heights, row selection, vertical scroll position, edit cancellation,
 * horizontal scrollbar visibility and Tab moves, and flags such as mbSynchronizingRowHeight,
 * mbUpdatingScrollbars, isCanellingEditing and IgnoreScroll stop the echo from bouncing back. The
 * last column is stretched to fill the width and its natural width is kept so it can be restored
 * before widths are measured or changed. Output must be set before LookupTable, because column
 * creation filters on it.
 */
namespace Autodesk.AutoCAD.AuthoringEnvironment
{
    using Autodesk.AutoCAD.Internal.Forms;
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Data;
    using System.Drawing;
    using System.Linq;
    using System.Windows.Forms;

    internal class LookupGrid : DataGridView
    {
        /// <summary>
        /// Created in InitializeComponent and disposed in Dispose.
        /// </summary>
        private Container components;
        /// <summary>
        /// Supplies the columns and rows. It stays null until the LookupTable setter runs, and most
        /// methods dereference it without a check.
        /// </summary>
        private LookupTable mLookupTable;
        /// <summary>
        /// Partner grid with the same rows. Most of the syncing code checks it for null, so a grid
        /// with no buddy works on its own.
        /// </summary>
        private LookupGrid mBuddyGrid;
        /// <summary>
        /// Picks which LookupColumns become grid columns and switches the painting, formatting and
        /// Delete Column rules for the output side.
        /// </summary>
        private bool mbOutput = false;
        private ContextMenuStrip mContextMenu;
        private ToolStripMenuItem mMenuItemDeleteColumn;
        private ToolStripMenuItem mMenuItemSizeColumnsEqually;
        private ToolStripMenuItem mMenuItemDeleteRow;
        private ToolStripMenuItem mMenuItemClearCellContents;
        private ToolStripMenuItem mMenuItemInsertRow;
        private ToolStripMenuItem mMenuItemMoveRowUp;
        private ToolStripMenuItem mMenuItemMoveRowDown;
        /// <summary>
        /// Two sets of items built once by CreateMenuItems; ContextMenu_Popup swaps one of them
        /// into the single menu on each opening.
        /// </summary>
        private ToolStripItem[] mColumnHeaderMenuItems;
        private ToolStripItem[] mCellMenuItems;
        /// <summary>
        /// Row and column under the cursor when the menu last opened, or -1 when none. Each opening
        /// resets them, and the menu handlers read them.
        /// </summary>
        private int mnContextMenuRow = -1;
        private int mnContextMenuColumn = -1;
        /// <summary>
        /// Column and direction of the last Sort. Sorting the same column again flips the
        /// direction.
        /// </summary>
        private string msSortColumn = "";
        private bool mbSortAscending = true;
        /// <summary>
        /// Set while a height is being copied to the buddy, so the buddy's own RowHeightChanged
        /// cannot set this grid's height again.
        /// </summary>
        private bool mbSynchronizingRowHeight = false;
        /// <summary>
        /// Set when the context menu opens or a header drag moves. The next OnClick clears it and
        /// skips column selection.
        /// </summary>
        private bool mbIgnoreClick = false;
        /// <summary>
        /// Drag state: set in OnMouseDown and cleared in the finally block of OnMouseUp.
        /// mMouseDownPos is non-null only during a left-button header press.
        /// </summary>
        private bool mbDraggingColumn = false;
        private bool mbDraggingRow = false;
        private Tuple<int, int> mMouseDownPos = null;
        /// <summary>
        /// The column stretched by ExpandLastColumnWidth and its width before stretching; null and
        /// -1 when no column is stretched.
        /// </summary>
        private DataGridViewColumn mLastColumn = null;
        private int mnLastColumnWidth = -1;
        /// <summary>
        /// Nesting counter behind IgnoreLayout; any value above zero suppresses the width and
        /// layout handlers.
        /// </summary>
        private int mnIgnoreLayout = 0;
        /// <summary>
        /// Window message ids that ProcessCmdKey compares against to react to a Delete key press.
        /// </summary>
        private const int WM_KEYDOWN = 0x100;
        private const int WM_SYSKEYDOWN = 0x104;

        /// <summary>
        /// When true, LookupGrid_Scroll does nothing, so scrolls made in code are neither echoed to
        /// the buddy nor cancel editing.
        /// </summary>
        private bool mbIgnoreScroll = false;
        /// <summary>
        /// Reentrancy guard for UpdateScrollbars, since showing or hiding a bar raises
        /// VisibleChanged again.
        /// </summary>
        private bool mbUpdatingScrollbars = false;
        private static int mnInvertibleRowHeight;
        private Autodesk.AutoCAD.Internal.Forms.HelpProvider mHelpProvider = null;
        private const int ColumnHeaderHeightOffset = 8;
        private const int BORDERWIDTH = 2;
        private const int INVALID_INDEX = -1;
        /// <summary>
        /// Cell accepted for editing by CellBeginEdit and its value at that moment. They are reset
        /// to INVALID_INDEX and null when the edit ends or is refused.
        /// </summary>
        private int mCellEditingColumnIndex = INVALID_INDEX;
        private int mCellEditingRowIndex = INVALID_INDEX;
        private object mSavedCellContext = null;
        /// <summary>
        /// Guard for CancelEditing, which calls the buddy's CancelEditing, which calls back into
        /// this grid.
        /// </summary>
        private bool isCanellingEditing;

        #region Properties

        internal Font ColumnHeaderFont { get; set; }
        internal Color ColumnHeaderForeColor { get; set; }

        public int ColumnHeaderHeight
        {
            // Height of the control's Name measured in the header font, plus
            // ColumnHeaderHeightOffset; e.g. a measured height of 13 gives 21.
            get { return Graphics.FromHwnd(Handle).MeasureString(Name, this.ColumnHeaderFont).ToSize().Height + ColumnHeaderHeightOffset; }
        }

        public bool HorizScrollBarVisible
        {
            get { return this.HorizontalScrollBar.Visible; }
            set
            {
                // Returning early when nothing changes avoids moving the bar and raising
                // VisibleChanged again, which UpdateScrollbars relies on to end its back-and-forth
                // with the buddy.
                if (value == this.HorizontalScrollBar.Visible)
                    return;
                if (value)
                {
                    int height = this.HorizontalScrollBar.Height;
                    // Places the bar along the bottom, 2 pixels inside the client area; e.g.
                    // client height 200 and bar height 17 give y = 181.
                    this.HorizontalScrollBar.Location = new Point(0, (this.ClientRectangle.Height - height) - 2);
                    int width = 0;
                    if (this.VerticalScrollBar.Visible)
                        width = this.VerticalScrollBar.Width;
                    // Leaves room for a visible vertical bar; e.g. client width 300 and vertical
                    // bar 17 give a width of 281.
                    this.HorizontalScrollBar.Size = new Size((this.ClientRectangle.Width - width) - 2, height);
                    this.HorizontalScrollBar.Show();
                }
                else
                {
                    this.HorizontalScrollBar.Hide();
                }
            }
        }

        public bool IgnoreScroll
        {
            get { return mbIgnoreScroll; }
            set { mbIgnoreScroll = value; }
        }

        public bool Output
        {
            get { return mbOutput; }
            set { mbOutput = value; }
        }

        public LookupTable LookupTable
        {
            get { return mLookupTable; }
            set {
                mLookupTable = value;
                // Setting null only clears the field; existing columns and DataSource are left as
                // they were.
                if (mLookupTable == null)
                    return;
                // Columns are created before binding because AutoGenerateColumns is off and each
                // column binds through its DataPropertyName.
                UpdateColumns();
                this.DataSource = value;
                // The currency manager's list is the DataView the grid displays; its positions are
                // the row indices used everywhere in this class.
                DataView dv = (DataView)((CurrencyManager)BindingContext[this.DataSource, this.DataMember]).List;
                // Users cannot add rows through the view; new rows appear only through LookupTable
                // calls such as AddNewRow and InsertNewRow.
                dv.AllowNew = false;
                // Sorting by the row-weight column fixes the display order of rows.
                dv.Sort = string.Format("{0}", ColumnName.RowWeight);
            }
        }

        public LookupGrid BuddyGrid
        {
            get { return mBuddyGrid; }
            set { mBuddyGrid = value; }
        }

        protected DataGridViewColumn LastColumnStyle
        {
            get {
                // Null when the grid has no columns; otherwise the last column in the Columns
                // collection.
                if (ColumnCount <= 0)
                    return null;
                return Columns[(ColumnCount - 1)];
            }
        }

        public bool IgnoreLayout
        {
            get { return mnIgnoreLayout > 0; }
            set {
                // Each true adds one and each false takes one away, so nested suppressions unwind
                // correctly: true, true gives 2, one false leaves 1 (still suppressed), a second
                // false gives 0. The clamp keeps an extra false from cancelling a later true.
                mnIgnoreLayout += value ? 1 : -1;
                if (mnIgnoreLayout < 0)
                    mnIgnoreLayout = 0;
            }
        }

        #endregion

        #region Constructors

        static LookupGrid()
        {
            // Runs once per process and stores the height of a default CheckBox plus one pixel.
            mnInvertibleRowHeight = new CheckBox().Height + 1;
        }

        public LookupGrid() : base()
        {
            // Columns come only from CreateColumnsFromTable, and full-row selection makes
            // SelectedRows the source for every selection helper below.
            this.AllowUserToOrderColumns = true;
            this.AllowUserToAddRows = false;
            this.AllowUserToDeleteRows = false;
            this.AutoGenerateColumns = false;
            this.ShowCellToolTips = false;
            this.SelectionMode = DataGridViewSelectionMode.FullRowSelect;
            // Alignment follows RightToLeft as it stands at construction time.
            if (RightToLeft == RightToLeft.Yes)
            {
                DefaultCellStyle.Alignment = DataGridViewContentAlignment.TopRight;
            }
            else
            {
                DefaultCellStyle.Alignment = DataGridViewContentAlignment.TopLeft;
            }
            InitializeComponent();

            HorizontalScrollBar.VisibleChanged += new EventHandler(this.HorizScrollBar_VisibleChanged);
            this.Layout += new LayoutEventHandler(this.LookupGrid_Layout);
            this.Scroll += new ScrollEventHandler(this.LookupGrid_Scroll);

            // One menu is reused. Its item list is replaced on every opening, and the placeholder
            // separator gives it an item before the first opening.
            mContextMenu = new ContextMenuStrip();
            mContextMenu.Opening += new System.ComponentModel.CancelEventHandler(this.ContextMenu_Popup);
            mContextMenu.Items.Add(new System.Windows.Forms.ToolStripSeparator());
            ContextMenuStrip = mContextMenu;

            mHelpProvider = new Autodesk.AutoCAD.Internal.Forms.HelpProvider();

            this.CellFormatting += new DataGridViewCellFormattingEventHandler(this.LookupGrid_CellFormatting);
            this.CellParsing += new DataGridViewCellParsingEventHandler(this.LookupGrid_CellParsing);
            this.CellBeginEdit += new DataGridViewCellCancelEventHandler(this.LookupGrid_CellBeginEdit);
            this.CellEndEdit += new DataGridViewCellEventHandler(this.LookupGrid_CellEndEdit);
            this.CellValueChanged += new DataGridViewCellEventHandler(this.LookupGrid_CellValueChanged);
            this.ColumnWidthChanged += new DataGridViewColumnEventHandler(this.LookupGrid_ColumnWidthChanged);
            this.DataBindingComplete += new DataGridViewBindingCompleteEventHandler(this.LookupGrid_DataBindingComplete);
            this.EditingControlShowing += new DataGridViewEditingControlShowingEventHandler(LookupGrid_EditingControlShowing);
            this.EnabledChanged += new EventHandler(this.LookupGrid_EnabledChanged);
            this.RowHeightChanged += new DataGridViewRowEventHandler(LookupGrid_RowHeightChanged);
            this.CellClick += new DataGridViewCellEventHandler(dataGridView_CellClick);

            CreateMenuItems();
        }

        private void LookupGrid_EnabledChanged(object sender, EventArgs e)
        {
            // A disabled grid gets the system control and gray-text colors; an enabled one gets
            // window and control-text colors.
            this.DefaultCellStyle.BackColor = this.Enabled ? SystemColors.Window : SystemColors.Control;
            this.DefaultCellStyle.ForeColor = this.Enabled ? SystemColors.ControlText : SystemColors.GrayText;
        }

        private void LookupGrid_RowHeightChanged(object sender, DataGridViewRowEventArgs e)
        {
            // Copies a changed row height to the buddy row at the same position, so rows in the
            // two grids keep lining up.
            if (e.Row == null || this.RowCount <= 0)
                return;
            // Only mutually synchronized grids (which always have the same number of rows) have buddies
            if (mBuddyGrid == null || this.RowCount != mBuddyGrid.RowCount)
                return;
            if (mbSynchronizingRowHeight)
                return;

            // Set before the buddy is touched: if the buddy's handler then sets this grid's
            // height, this handler returns at the guard above.
            mbSynchronizingRowHeight = true;
            try
            {
                DataView dv = (DataView) ((CurrencyManager)BindingContext[this.DataSource, this.DataMember]).List;

                int nRow = 0;
                // Finds the changed row's position by reference, then sets that same position in
                // the buddy.
                for( nRow=0; nRow<this.RowCount; nRow++)
                {
                    if (e.Row == this.Rows[nRow])
                    {
                        mBuddyGrid.SetRowHeight(nRow, e.Row.Height);
                        break;
                    }
                }
            }
            finally
            {
                // Cleared in finally so an exception cannot leave height syncing switched off.
                mbSynchronizingRowHeight = false;
            }
        }

        private void LookupGrid_ColumnWidthChanged(object sender, DataGridViewColumnEventArgs e)
        {
            // Skipped while widths are changed in code; ExpandLastColumnWidth changes widths under
            // IgnoreLayout so it does not call itself again.
            if (IgnoreLayout)
                return;
            ExpandLastColumnWidth();
        }

        protected override void OnCellPainting(DataGridViewCellPaintingEventArgs e)
        {
            // Negative indices are header cells, which are painted by the base class unchanged.
            if (e.ColumnIndex >= 0 && e.RowIndex >= 0)
            {
                DataView dv = (DataView) ((CurrencyManager)BindingContext[this.DataSource, this.DataMember]).List;
                DataRow dr = dv[e.RowIndex].Row;
                LookupGridColumn column = (this.Columns[e.ColumnIndex]) as LookupGridColumn;
                // A column selected by header click is painted with the selection colors in every
                // cell, because full-row selection cannot show it.
                if (column.SelectedOnHeader)
                {
                    e.CellStyle.ForeColor = this.DefaultCellStyle.SelectionForeColor;
                    e.CellStyle.BackColor = this.DefaultCellStyle.SelectionBackColor;
                }
                else if (Output)
                {
                    // In the output grid, an invertible row is grayed in each column whose
                    // LookupColumn does not have InvertibleEnabled.
                    if (!column.LookupColumn.InvertibleEnabled && LookupTable.IsInvertibleRow(dr))
                        e.CellStyle.ForeColor = SystemColors.GrayText;
                }
            }
            base.OnCellPainting(e);
        }

        private void LookupGrid_DataBindingComplete(object sender, DataGridViewBindingCompleteEventArgs e)
        {
            // Binding, which also happens after Sort and after a new row is added, would otherwise
            // leave a default selection.
            this.ClearSelection();
        }

        void LookupGrid_EditingControlShowing(object sender, System.Windows.Forms.DataGridViewEditingControlShowingEventArgs e)
        {
            // Only an edit that CellBeginEdit accepted has its indices set; otherwise they are
            // INVALID_INDEX and nothing is set up.
            if (mCellEditingColumnIndex < 0 || mCellEditingRowIndex < 0)
                return;
            CurrencyManager cm = (CurrencyManager) BindingContext[this.DataSource, this.DataMember];
            DataView dv = (DataView)cm.List;
            DataRow dr = dv[mCellEditingRowIndex].Row;
            LookupGridColumn column = (this.Columns[mCellEditingColumnIndex]) as LookupGridColumn;
            // The column gets the view row, data row, currency manager and editing control so it
            // can fill in a combo box for this cell.
            column.ShowComboBoxForEditing(mCellEditingRowIndex, mCellEditingColumnIndex, dr, this, cm, e.Control);
        }

        private void LookupGrid_CellBeginEdit(object sender, DataGridViewCellCancelEventArgs e)
        {
            // Ends any edit in the buddy first, so only one grid of the pair has a cell in edit
            // mode.
            if (mBuddyGrid != null)
                mBuddyGrid.EndEdit();

            if (e.RowIndex < 0 || e.ColumnIndex < 0)
                return;
            DataView dv = (DataView) ((CurrencyManager)BindingContext[this.DataSource, this.DataMember]).List;
            DataRow dr = dv[e.RowIndex].Row;
            LookupGridColumn column = (this.Columns[e.ColumnIndex]) as LookupGridColumn;
            // LookupColumn.CanEdit decides per row. A refusal cancels the edit and clears the
            // saved state, so later handlers cannot use a stale cell.
            if (!column.LookupColumn.CanEdit(dr))
            {
                e.Cancel = true;
                mCellEditingColumnIndex = INVALID_INDEX;
                mCellEditingRowIndex = INVALID_INDEX;
                mSavedCellContext = null;
                return;
            }
            mCellEditingColumnIndex = e.ColumnIndex;
            mCellEditingRowIndex = e.RowIndex;
            // Value at the start of the edit; CellValueChanged compares against it to drop edits
            // that change nothing.
            mSavedCellContext = this.Rows[mCellEditingRowIndex].Cells[mCellEditingColumnIndex].Value;
        }

        private void LookupGrid_CellEndEdit(object sender, DataGridViewCellEventArgs e)
        {
            // Reset after every edit, so a change made outside an edit is compared against null.
            mCellEditingColumnIndex = INVALID_INDEX;
            mCellEditingRowIndex = INVALID_INDEX;
            mSavedCellContext = null;
        }

        private void LookupGrid_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            // Reacts only when the text form of the value differs from the saved one; e.g. "5"
            // edited back to "5" calls nothing, while null changed to "" counts as a change.
            object value = Rows[e.RowIndex].Cells[e.ColumnIndex].Value;
            if (value == null && mSavedCellContext == null)
                return;
            if ((value == null && mSavedCellContext != null) || (value != null && mSavedCellContext == null) || value.ToString() != mSavedCellContext.ToString())
                OnCellValueChanged(e.RowIndex);
        }

        internal void OnCellValueChanged(int rowIndex)
        {
            // Applies the row-type effects of a committed change. Both grids ignore scroll events
            // meanwhile, so rebinding does not cancel editing or resync scroll positions.
            try
            {
                IgnoreScroll = true;
                if (mBuddyGrid != null)
                    mBuddyGrid.IgnoreScroll = true;
                LookupTable lookupTable = (LookupTable) DataSource;
                DataView dv = (DataView)((CurrencyManager)BindingContext[this.DataSource, this.DataMember]).List;
                DataRow dr = dv[rowIndex].Row;
                // Editing the default new row leads to AddNewRow, so a fresh default row is
                // provided.
                if (LookupTable.IsDefaultNewRow(dr))
                {
                    // Adding a row while the grid is bound would change the list it is editing. It
                    // is unbound for the call to AddNewRow and then rebound; while a cell's edit is
                    // still ending, once it has ended (unbinding ends the edit again, which Mono's
                    // grid does without end).
                    Action addRow = () => { this.DataSource = null; lookupTable.AddNewRow(); this.DataSource = lookupTable; };
                    if (IsCurrentCellInEditMode)
                        BeginInvoke(addRow);
                    else
                        addRow();
                }
                else if (LookupTable.IsNewRow(dr))
                {
                    // A New row that receives a value becomes an ordinary Data row, which changes
                    // how the menus and row moves treat it.
                    dr[ColumnName.RowType] = RowType.Data;
                }

                // The output grid does not force the input grid to repaint, but an input change
                // makes the output buddy repaint.
                if (!Output && mBuddyGrid != null)
                    mBuddyGrid.Invalidate();

                IgnoreScroll = false;
                if (mBuddyGrid != null)
                    mBuddyGrid.IgnoreScroll = false;
            }
            catch (Exception)
            {
                throw;
            }
        }

        private void LookupGrid_CellFormatting(object sender, DataGridViewCellFormattingEventArgs e)
        {
            // Header cells have no data row and keep their default formatting.
            if (e.RowIndex < 0 || e.ColumnIndex < 0)
                return;

            object obVal = e.Value;
            try
            {
                DataView dv = (DataView) ((CurrencyManager)BindingContext[this.DataSource, this.DataMember]).List;
                DataRow dr = dv[e.RowIndex].Row;

                LookupGridColumn column = (this.Columns[e.ColumnIndex]) as LookupGridColumn;
                // The LookupColumn turns the stored value into display text using the whole data
                // row.
                obVal = column.LookupColumn.ValueToDisplayValue(obVal, dr);

                // In the input grid an unmatched row shows blank in every column except the first.
                if (e.ColumnIndex != 0 && !Output)
                {
                    if (LookupTable.IsUnmatchedRow(dr))
                        obVal = "";
                }

                // Reference comparison: the grid's own formatting is left in place only when the
                // converter returned the same object; e.g. stored 5 becoming "5" is a new object
                // and is applied.
                if (e.Value == obVal)
                    return;

                e.Value = obVal;
                e.FormattingApplied = true;
            }
            catch (Exception)
            {
                throw;
            }
        }

        private void LookupGrid_CellParsing(object sender, DataGridViewCellParsingEventArgs e)
        {
            if (e.RowIndex < 0 || e.ColumnIndex < 0)
                return;
            DataView dv = (DataView) ((CurrencyManager)BindingContext[this.DataSource, this.DataMember]).List;
            DataRow dr = dv[e.RowIndex].Row;

            LookupGridColumn column = (this.Columns[e.ColumnIndex]) as LookupGridColumn;

            object obValue = e.Value;
            // For a combo box cell the chosen display item is first mapped to its underlying
            // value.
            if (column.IsComboBoxCell(this))
                obValue = column.GetComboBoxValue(e.Value);

            object obParsed = column.LookupColumn.DisplayValueToValue(obValue);
            // A null result leaves e.Value as typed and lets the grid parse it normally.
            if (obParsed == null)
                return;

            e.Value = obParsed;
            e.ParsingApplied = true;
        }

        private void dataGridView_CellClick(object sender, DataGridViewCellEventArgs e)
        {
            // A single click on a data cell selects it and starts editing at once, with the
            // existing text selected.
            if (e.RowIndex >= 0 && e.ColumnIndex >= 0)
            {
                DataGridView dataGridView = (DataGridView)sender;
                dataGridView.Rows[e.RowIndex].Cells[e.ColumnIndex].Selected = true;
                dataGridView.BeginEdit(true);
            }
        }
            #endregion

        #region Public methods

        protected override void Dispose(bool disposing)
        {
            // Closes the designer container and detaches the cell, width, binding, enabled and
            // row-height handlers attached in the constructor.
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
                this.CellFormatting -= new DataGridViewCellFormattingEventHandler(this.LookupGrid_CellFormatting);
                this.CellParsing -= new DataGridViewCellParsingEventHandler(this.LookupGrid_CellParsing);
                this.CellBeginEdit -= new DataGridViewCellCancelEventHandler(this.LookupGrid_CellBeginEdit);
                this.CellEndEdit -= new DataGridViewCellEventHandler(this.LookupGrid_CellEndEdit);
                this.CellValueChanged -= new DataGridViewCellEventHandler(this.LookupGrid_CellValueChanged);
                this.ColumnWidthChanged -= new DataGridViewColumnEventHandler(this.LookupGrid_ColumnWidthChanged);
                this.DataBindingComplete -= new DataGridViewBindingCompleteEventHandler(this.LookupGrid_DataBindingComplete);
                this.EditingControlShowing -= new DataGridViewEditingControlShowingEventHandler(LookupGrid_EditingControlShowing);
                this.EnabledChanged -= new EventHandler(this.LookupGrid_EnabledChanged);
                this.RowHeightChanged -= new DataGridViewRowEventHandler(LookupGrid_RowHeightChanged);
                this.CellClick -= new DataGridViewCellEventHandler(dataGridView_CellClick);
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Adds grid columns for table columns not yet shown and then restretches the last column
        /// unless layout is suppressed; existing columns are kept.
        /// </summary>
        public void UpdateColumns()
        {
            CreateColumnsFromTable();
            if (!IgnoreLayout)
                ExpandLastColumnWidth();
        }

        protected virtual void CreateColumnsFromTable()
        {
            // Takes only visible LookupColumns whose output flag matches this grid's Output, so
            // the input and output grids share out the table's columns.
            foreach (LookupColumn lookupColumn in mLookupTable.LookupColumns)
            {
                if (!lookupColumn.Visible)
                    continue;
                if (Output && !lookupColumn.LookupColumnDescriptor.IsOutputColumn)
                    // Output Grid: Non-Output Column
                    continue;
                if (!Output && lookupColumn.LookupColumnDescriptor.IsOutputColumn)
                    // Non-Output Grid: Output Column
                    continue;

                // The column name is the key, so calling this again after the table gains columns
                // adds only the new ones.
                if (!this.Columns.Contains(lookupColumn.ColumnName))
                {
                    LookupGridColumn gridColumn = new LookupGridColumn(lookupColumn);

                    // Name is what Contains checks above; DataPropertyName binds the cell to the
                    // DataTable column of the same name.
                    gridColumn.Name = lookupColumn.ColumnName;
                    gridColumn.HeaderText = lookupColumn.ColumnDisplayName;
                    gridColumn.DataPropertyName = lookupColumn.ColumnName;

                    // This is required to circumvent a bug whereby DefaultCellStyle.NullValue
                    // is set to "null" (not null) by the DataGridView?
                    gridColumn.DefaultCellStyle.NullValue = "";

                    // Header style and sort mode are set before Add, so the column shows the
                    // header font from the start.
                    UpdateColumnStyle(gridColumn);
                    this.Columns.Add(gridColumn);
                }
            }
        }

        protected void DeleteColumn(int nCol)
        {
            // Out-of-range indices are ignored.
            if (nCol < 0 || nCol >= ColumnCount)
                return;
            // Restores the stretched column first, so its extra width is not left on a surviving
            // column. The delete then runs with layout suppressed, and a single stretch follows at
            // the end.
            ResetLastColumnWidth();
            IgnoreLayout = true;
            DoDeleteColumn(nCol);
            IgnoreLayout = false;
            ExpandLastColumnWidth();
        }

        protected virtual void DoDeleteColumn(int nCol)
        {
            LookupGridColumn column = (LookupGridColumn) this.Columns[nCol];
            // The view is left unsorted while the table drops the column and is re-sorted by row
            // weight afterwards, so rows come back in row-weight order.
            column.Reset();
            DataView dv = (DataView) ((CurrencyManager)BindingContext[this.DataSource, this.DataMember]).List;
            dv.Sort = "";
            mLookupTable.DeleteColumn(column.DataPropertyName);
            dv.Sort = string.Format("{0}", ColumnName.RowWeight);
            this.Columns.Remove(column);
            ResetSelection();
        }

        public int GetTotalColumnWidth()
        {
            return GetTotalColumnWidth(false);
        }

        public int GetTotalColumnWidth(bool bUnexpandedLastColumn)
        {
            // Zero with no columns, which ExpandLastColumnWidth and IsHorizScrollRequired treat as
            // a grid still being set up.
            if (this.Columns.Count < 1)
                return 0;
            int nWidth = 0;
            foreach (LookupGridColumn style in this.Columns)
            {
                // With bUnexpandedLastColumn the stretched column counts at its natural width;
                // e.g. columns 100 and 220, where 220 was stretched from 80, give 180 instead of
                // 320.
                if (bUnexpandedLastColumn && mnLastColumnWidth >= 0 && mLastColumn != null && mLastColumn == style)
                    nWidth += mnLastColumnWidth;
                else
                    nWidth += style.Width;
            }
            return nWidth;
        }

        public int GetLastColumnWidth()
        {
            // Natural width when the last column is stretched, otherwise its current width, or 0
            // with no columns.
            if (mnLastColumnWidth >= 0 && mLastColumn != null)
                return mnLastColumnWidth;
            DataGridViewColumn style = LastColumnStyle;
            if (style != null)
                return style.Width;
            return 0;
        }

        /// <summary>
        /// Comma-separated widths in Columns order, with the stretched column at its natural width,
        /// e.g. "100,80", so a saved layout holds no fill width.
        /// </summary>
        public string GetColumnWidths()
        {
            string sWidths = "";
            foreach (LookupGridColumn style in this.Columns)
            {
                if (sWidths.Length > 0)
                    sWidths += ",";
                if (mnLastColumnWidth >= 0 && style == mLastColumn)
                    sWidths += mnLastColumnWidth.ToString();
                else
                    sWidths += style.Width.ToString();
            }
            return sWidths;
        }

        public void SetColumnWidths(string sWidths)
        {
            // An empty string changes nothing.
            if (this.Columns == null || sWidths.Length < 1)
                return;
            string[] widths = sWidths.Split(',');
            int nIndex = 0;
            foreach (LookupGridColumn style in this.Columns)
            {
                // Widths are matched to columns by position: extra entries are ignored, and an
                // empty entry skips its column; e.g. "120,,90" sets the first and third columns. A
                // non-numeric entry makes Convert.ToInt32 throw.
                if (nIndex >= widths.Length)
                    break;
                string sWidth = widths[nIndex++];
                if (sWidth.Length < 1)
                    continue;
                style.Width = Convert.ToInt32(sWidth);
            }
            ExpandLastColumnWidth();
        }

        /// <summary>
        /// LookupColumns in Columns order; ApplyColumnOrder keeps that order equal to the display
        /// order after a header drag.
        /// </summary>
        public ArrayList GetColumnOrder()
        {
            ArrayList columnOrder = new ArrayList();
            if (this.Columns == null)
                return columnOrder;
            foreach (LookupGridColumn style in this.Columns)
                columnOrder.Add(mLookupTable.LookupColumns[style.DataPropertyName]);
            return columnOrder;
        }

        /// <summary>
        /// Data rows in view order, which is row-weight order.
        /// </summary>
        public ArrayList GetRowOrder()
        {
            ArrayList rowOrder = new ArrayList();
            if (this.Columns == null)
                return rowOrder;
            foreach (DataRowView rowView in (DataView)((CurrencyManager)BindingContext[this.DataSource, this.DataMember]).List)
                rowOrder.Add(rowView.Row);
            return rowOrder;
        }

        public void SetCurrentCell(int nRow, int nCol)
        {
            // Column indices past the end are ignored; the indexer takes the column first, then
            // the row.
            if (nCol >= ColumnCount)
                return;
            this.CurrentCell = this[nCol, nRow];
        }

        public void SetCurrentCell(DataRow dr, LookupColumn dc)
        {
            // Both are looked up in this grid, so a LookupColumn shown only in the buddy or a row
            // missing from the view throws ArgumentException.
            int nRow = GetIndex(dr);
            int nCol = GetIndex(dc);
            if (nRow < 0 || nCol < 0)
                throw new System.ArgumentException("Invalid row or column");

            SetCurrentCell(nRow, nCol);
        }

        #endregion

        #region Selection

        public void SelectRows(IEnumerable<DataRow> rows)
        {
            // Clears this grid and then picks rows by DataRow identity. Null or an empty set
            // leaves both this grid and the buddy with no selection.
            ResetSelection();
            if (rows == null || rows.Count() <= 0)
            {
                SynchronizeSelection();
                return;
            }
            DataView dv = (DataView)((CurrencyManager)BindingContext[this.DataSource, this.DataMember]).List;
            int count = dv.Count;
            // Contains is checked once per view row, so the work grows with view size times the
            // number of given rows.
            for (int nIndex = 0; nIndex < count; nIndex++)
            {
                if (rows.Contains(dv[nIndex].Row))
                    SelectRow(nIndex);
            }
            SynchronizeSelection();
        }

        void SelectColumn(int nColIndex, bool bSelect)
        {
            // Selects one column by header: row and column selection are cleared in both grids
            // first, and bSelect false only clears.
            if (ColumnCount <= 0 || nColIndex < 0 || nColIndex >= ColumnCount)
                return;

            ResetRowAndColumnSelection();

            if (nColIndex >= 0 & bSelect)
                ((this.Columns[nColIndex]) as LookupGridColumn).SelectedOnHeader = bSelect;

            this.Invalidate();
        }

        void ResetColumnSelection()
        {
            ResetColumnSelection(true);
        }

        /// <summary>
        /// Passing false to the buddy stops it from calling back into this grid.
        /// </summary>
        void ResetColumnSelection(bool bResetInBuddy)
        {
            if (ColumnCount <= 0)
                return;
            foreach (LookupGridColumn column in this.Columns)
                column.SelectedOnHeader = false;
            if (bResetInBuddy && mBuddyGrid != null)
                mBuddyGrid.ResetColumnSelection(false);

            this.Invalidate();
        }

        /// <summary>
        /// Positions of the columns marked SelectedOnHeader, in Columns order.
        /// </summary>
        ArrayList GetSelectedColumnIndices()
        {
            ArrayList arrColIndices = new ArrayList();
            if (ColumnCount <= 0)
                return arrColIndices;

            for (int nIndex = 0; nIndex < ColumnCount; nIndex++)
            {
                LookupGridColumn column = (this.Columns[nIndex]) as LookupGridColumn;
                if (column.SelectedOnHeader)
                    arrColIndices.Add(nIndex);
            }
            return arrColIndices;
        }

        void ResetSelection()
        {
            this.ClearSelection();
        }

        /// <summary>
        /// Clears header selection in both grids and row selection in both.
        /// </summary>
        void ResetRowAndColumnSelection()
        {
            ResetColumnSelection();
            ResetSelection();
            if (mBuddyGrid != null)
                mBuddyGrid.ResetSelection();
        }

        /// <summary>
        /// Maps each selected grid row to its data row through the view position; the order follows
        /// the SelectedRows collection.
        /// </summary>
        List<DataRow> GetSelectedRows()
        {
            List<DataRow> rows = new List<DataRow>();
            DataView dv = (DataView)((CurrencyManager)BindingContext[this.DataSource, this.DataMember]).List;
            ArrayList arrRowIndices = GetSelectedRowIndices();
            foreach (int rowIndex in arrRowIndices)
                rows.Add(dv[rowIndex].Row);

            return rows;
        }

        /// <summary>
        /// First entry of SelectedRows mapped to its data row, or null when nothing is selected.
        /// </summary>
        DataRow GetFirstSelectedRow()
        {
            DataView dv = (DataView)((CurrencyManager)BindingContext[this.DataSource, this.DataMember]).List;

            DataGridViewSelectedRowCollection dgvRows = this.SelectedRows;
            if (dgvRows == null || dgvRows.Count <= 0)
                return null;
            int nRowIndex = this.Rows.IndexOf(dgvRows[0]);
            return dv[nRowIndex].Row;
        }

        /// <summary>
        /// Last entry of SelectedRows mapped to its data row, or null when nothing is selected.
        /// </summary>
        DataRow GetLastSelectedRow()
        {
            DataView dv = (DataView)((CurrencyManager)BindingContext[this.DataSource, this.DataMember]).List;
            DataGridViewSelectedRowCollection dgvRows = this.SelectedRows;
            if (dgvRows == null || dgvRows.Count <= 0)
                return null;
            int nRowIndex = this.Rows.IndexOf(dgvRows[dgvRows.Count - 1]);
            return dv[nRowIndex].Row;
        }

        /// <summary>
        /// View positions of the selected rows, in SelectedRows order; empty when nothing is
        /// selected.
        /// </summary>
        ArrayList GetSelectedRowIndices()
        {
            ArrayList rowIndices = new ArrayList();

            DataGridViewSelectedRowCollection dgvRows = this.SelectedRows;
            if (dgvRows != null)
            {
                foreach (DataGridViewRow row in dgvRows)
                {
                    int nRowIndex = this.Rows.IndexOf(row);
                    rowIndices.Add(nRowIndex);
                }
            }
            return rowIndices;
        }

        /// <summary>
        /// Linear scan of the selected rows for the given position.
        /// </summary>
        bool IsRowSelected(int rowIndex)
        {
            DataGridViewSelectedRowCollection dgvRows = this.SelectedRows;
            if (dgvRows == null)
                return false;
            foreach (DataGridViewRow row in SelectedRows)
            {
                int nRowIndex = this.Rows.IndexOf(row);
                if (nRowIndex == rowIndex)
                    return true;
            }
            return false;
        }

        /// <summary>
        /// Out-of-range positions are ignored, which lets SynchronizeSelection pass indices the
        /// buddy may not have.
        /// </summary>
        void SelectRow(int rowIndex)
        {
            if (this.Rows.Count <= 0)
                return;
            if (rowIndex < 0 || rowIndex >= this.Rows.Count)
                return;
            this.Rows[rowIndex].Selected = true;
        }

        void UnSelectRow(int rowIndex)
        {
            if (this.Rows.Count <= 0)
                return;
            if (rowIndex < 0 || rowIndex >= this.Rows.Count)
                return;
            this.Rows[rowIndex].Selected = false;
        }

        /// <summary>
        /// Called when Delete is pressed, before the base grid handles the key: the default new,
        /// unmatched and invertible rows leave the selection, then the change is copied to the
        /// buddy.
        /// </summary>
        void DeselectDefaultRows()
        {
            // GetIndex returns only the first row of each type, so a second row of the same type
            // stays selected.
            int defaultIndex = GetIndex(RowType.DefaultNew);
            int unmatchedIndex = GetIndex(RowType.Unmatched);
            int invertibleIndex = GetIndex(RowType.Invertible);
            if (defaultIndex >= 0 && IsRowSelected(defaultIndex))
                UnSelectRow(defaultIndex);
            if (unmatchedIndex >= 0 && IsRowSelected(unmatchedIndex))
                UnSelectRow(unmatchedIndex);
            if (invertibleIndex >= 0 && IsRowSelected(invertibleIndex))
                UnSelectRow(invertibleIndex);
            SynchronizeSelection();
        }

        int GetIndex(RowType rowType)
        {
            // -1 when unbound or when no row has the type; otherwise the first match in view
            // order.
            if (this.DataSource == null)
                return -1;
            DataView dv = (DataView)((CurrencyManager)BindingContext[this.DataSource, this.DataMember]).List;
            int nIndex = 0;
            foreach (DataRowView drView in dv)
            {
                if ((RowType)drView.Row[ColumnName.RowType] == rowType)
                    return nIndex;
                nIndex++;
            }
            return -1;
        }

        int GetIndex(DataRow dr)
        {
            // Compares DataRow references; -1 when the row is not in the view.
            DataView dv = (DataView)((CurrencyManager)BindingContext[this.DataSource, this.DataMember]).List;
            int nIndex = 0;
            foreach (DataRowView drView in dv)
            {
                if (drView.Row == dr)
                    return nIndex;
                nIndex++;
            }
            return -1;
        }

        /// <summary>
        /// Position in the Columns collection of the grid column bound to this LookupColumn, or -1
        /// when this grid does not show it.
        /// </summary>
        int GetIndex(LookupColumn lc)
        {
            if (this.Columns == null)
                return -1;
            int nIndex = 0;
            foreach (LookupGridColumn column in this.Columns)
            {
                if (column.LookupColumn == lc)
                    return nIndex;
                nIndex++;
            }
            return -1;
        }

        /// <summary>
        /// Same as above, matched through the DataTable column named by each grid column's
        /// DataPropertyName.
        /// </summary>
        int GetIndex(DataColumn dc)
        {
            if (this.Columns == null)
                return -1;
            int nIndex = 0;
            foreach (LookupGridColumn column in this.Columns)
            {
                if (mLookupTable.Columns[column.DataPropertyName] == dc)
                    return nIndex;
                nIndex++;
            }
            return -1;
        }

        DataRow GetRow(int nIndex)
        {
            DataView dv = (DataView)((CurrencyManager)BindingContext[this.DataSource, this.DataMember]).List;
            // Null for positions outside the view, e.g. one past the last row when a move runs off
            // the end.
            if (nIndex < 0 || nIndex >= dv.Count)
                return null;
            return dv[nIndex].Row;
        }

        RowType GetRowType(int nRow)
        {
            // Callers must pass a valid view position; the RowType field is cast directly to the
            // enum.
            DataView dv = (DataView)((CurrencyManager)BindingContext[this.DataSource, this.DataMember]).List;
            return (RowType)dv[nRow].Row[ColumnName.RowType];
        }

        #endregion

        #region Style stuff
        protected void UpdateColumnStyle(DataGridViewColumn column)
        {
            // Header font and color come from the properties, so they must be set before columns
            // are created. NotSortable leaves header clicks free for column selection, and sorting
            // goes through the menu's Sort on the table.
            column.HeaderCell.Style.Font = ColumnHeaderFont;
            column.HeaderCell.Style.ForeColor = ColumnHeaderForeColor;
            column.SortMode = DataGridViewColumnSortMode.NotSortable;
        }

        private void CreateMenuItems()
        {
            // Delete Column and Size Columns Equally are kept as fields so ContextMenu_Popup can
            // enable or disable them; the same holds for the row items below.
            mMenuItemDeleteColumn = new ToolStripMenuItem(LocalResources.GetString("MenuItemDeleteColumn"), null, this.MenuItem_DeleteColumn);
            mMenuItemSizeColumnsEqually = new ToolStripMenuItem(LocalResources.GetString("MenuItemSizeColumnsEqually"), null, this.MenuItem_SizeColumnsEqually);

            mColumnHeaderMenuItems = new ToolStripItem[]
                {
                    new ToolStripMenuItem(LocalResources.GetString("MenuItemSort"), null, this.MenuItem_Sort),
                    new System.Windows.Forms.ToolStripSeparator(),
                    new ToolStripMenuItem(LocalResources.GetString("MenuItemMaximizeHeadings"), null, this.MenuItem_MaximizeHeadings),
                    new ToolStripMenuItem(LocalResources.GetString("MenuItemMaximizeCells"), null, this.MenuItem_MaximizeCells),
                    mMenuItemSizeColumnsEqually,
                    new System.Windows.Forms.ToolStripSeparator(),
                    mMenuItemDeleteColumn,
                    new System.Windows.Forms.ToolStripSeparator(),
                    new ToolStripMenuItem(LocalResources.GetString("MenuItemDeleteColumnContents"), null, this.MenuItem_DeleteColumnContents),
                };

            mMenuItemDeleteRow = new ToolStripMenuItem(LocalResources.GetString("MenuItemDeleteRow"), null, this.MenuItem_DeleteRow);
            mMenuItemClearCellContents = new ToolStripMenuItem(LocalResources.GetString("MenuItemDeleteCellContents"), null, this.MenuItem_DeleteCellContents);
            mMenuItemInsertRow = new ToolStripMenuItem(LocalResources.GetString("MenuItemInsertRow"), null, this.MenuItem_InsertRow);
            mMenuItemMoveRowUp = new ToolStripMenuItem(LocalResources.GetString("MenuItemMoveRowUp"), null, this.MenuItem_MoveRowUp);
            mMenuItemMoveRowDown = new ToolStripMenuItem(LocalResources.GetString("MenuItemMoveRowDown"), null, this.MenuItem_MoveRowDown);

            mCellMenuItems = new ToolStripItem[]
                {
                    mMenuItemInsertRow,
                    mMenuItemDeleteRow,
                    mMenuItemClearCellContents,
                    new System.Windows.Forms.ToolStripSeparator(),
                    mMenuItemMoveRowUp,
                    mMenuItemMoveRowDown,
                    new System.Windows.Forms.ToolStripSeparator(),
                    new ToolStripMenuItem(LocalResources.GetString("MenuItemRangeSyntax"), null, this.MenuItem_RangeSyntax),
                };
        }
        #endregion

        #region Scrolling and Syncronization

        public void ScrollToRow(int theRow)
        {
            // Does nothing while unbound. Own scroll handling is suppressed so the move is not
            // cancelled or echoed back to the buddy that asked for it.
            if (this.DataSource == null)
                return;
            mbIgnoreScroll = true;
            this.FirstDisplayedScrollingRowIndex = theRow; 
            mbIgnoreScroll = false;
        }

        void SynchronizeSelection()
        {
            // Copies this grid's row selection to the buddy by position, one way only, which
            // relies on both grids having the same rows in the same order.
            if (mBuddyGrid == null)
                return;

            mBuddyGrid.ResetSelection();

            CurrencyManager cm = (CurrencyManager)this.BindingContext[this.DataSource, this.DataMember];
            for (int nIndex = 0; nIndex < cm.Count; nIndex++)
            {
                if (IsRowSelected(nIndex))
                    mBuddyGrid.SelectRow(nIndex);
            }
        }

        void SetRowHeight(int nRow, int nRowHeight)
        {
            // Out-of-range rows are ignored.
            if (nRow < 0 || nRow >= this.RowCount)
                return;
            this.Rows[nRow].Height = nRowHeight;
        }


        // NOTE To execute DataGridView.EndEdit() and hence to forcibly raise CellValueChanged, if necessary
        // Reference http://social.msdn.microsoft.com/Forums/en-US/winforms/thread/d7838b09-fca9-4356-bd6e-3c6b42c899b3/
        protected void CancelEditing()
        {
            // When the buddy calls back into this grid, the flag is already set and the call
            // returns, which ends the recursion between the pair.
            if (isCanellingEditing)
                return;
            isCanellingEditing = true;
            try
            {
                // The pending edit is cancelled first; if the cell is still in edit mode, EndEdit
                // forces it out.
                this.CancelEdit();
                if (this.CurrentCell != null && this.CurrentCell.IsInEditMode)
                    this.EndEdit();
                if (mBuddyGrid != null)
                    mBuddyGrid.CancelEditing();
            }
            finally
            {
                isCanellingEditing = false;
            }
        }

        protected void LookupGrid_Scroll(object sender, ScrollEventArgs e)
        {
            // Scrolls made in code are skipped entirely.
            if (mbIgnoreScroll)
                return;

            // Any user scroll ends editing in both grids, so an editing control is not left behind
            // while the grid moves.
            CancelEditing();

            if (mBuddyGrid == null || mBuddyGrid.RowCount <= 0)
                return;

            // Only vertical position is shared; each grid scrolls horizontally on its own because
            // their columns differ.
            if (e.ScrollOrientation != ScrollOrientation.VerticalScroll)
                return;

            mBuddyGrid.ScrollToRow(this.FirstDisplayedScrollingRowIndex);
        }

        #endregion

        #region Grid Handlers

        /// <summary>
        /// Subclasses can return false to suppress the column header menu; the opening is then
        /// cancelled.
        /// </summary>
        protected virtual bool AllowColumnHeaderContextMenu()
        {
            return true;
        }

        private void ContextMenu_Popup(object sender, CancelEventArgs e)
        {
            // Rebuilds the menu on each opening from what lies under the cursor, after any open
            // edit has been ended.
            CancelEditing();

            mContextMenu.Items.Clear();
            mnContextMenuRow = -1;
            mnContextMenuColumn = -1;

            // Open Menu eats up the click, so it needs to be ignored
            mbIgnoreClick = true;

            // Hit-tests the cursor position at the moment of opening, in client coordinates.
            HitTestInfo hitInfo = this.HitTest(PointToClient(Cursor.Position).X, PointToClient(Cursor.Position).Y);
            if (hitInfo.Type == DataGridViewHitTestType.ColumnHeader)
            {
                mnContextMenuRow = hitInfo.RowIndex;
                mnContextMenuColumn = hitInfo.ColumnIndex;

                // In the output grid Delete Column is enabled only while more than one output
                // column remains; in the input grid its state is left as it is.
                if (Output)
                    mMenuItemDeleteColumn.Enabled = (mLookupTable.GetOutputColumnCount() > 1);
                mMenuItemSizeColumnsEqually.Enabled = (ColumnCount > 1);

                if (AllowColumnHeaderContextMenu())
                    mContextMenu.Items.AddRange(mColumnHeaderMenuItems);
                else
                    e.Cancel = true;
            }
            else if (hitInfo.Type == DataGridViewHitTestType.RowHeader || hitInfo.Type == DataGridViewHitTestType.Cell)
            {
                mnContextMenuRow = hitInfo.RowIndex;
                mnContextMenuColumn = hitInfo.ColumnIndex;

                // bHasNonTemplate means some affected row is Data or New and enables Delete Row.
                // bHasNonUnmatched also counts unmatched rows and enables Clear Cell Contents.
                bool bHasNonUnmatched = false;
                bool bHasNonTemplate = false;

                ArrayList rowIndexes = GetSelectedRowIndices();
                // Selected rows take priority; the clicked row is used only when no rows and no
                // header columns are selected.
                if (rowIndexes.Count > 0)
                {
                    foreach (int rowIndex in rowIndexes)
                    {
                        bool bIsDefaulRow = IsDefaultNewRow(rowIndex);
                        bool bIsUnmatchedRow = IsUnmatchedRow(rowIndex);
                        bool bIsInvertRow = IsInvertibleRow(rowIndex);
                        if (!bIsDefaulRow && !bIsInvertRow)
                            bHasNonUnmatched = true;
                        if (!bIsDefaulRow && !bIsUnmatchedRow && !bIsInvertRow)
                            bHasNonTemplate = true;
                    }
                }
                else if (GetSelectedColumnIndices().Count < 1)
                {
                    bool bIsDefaulRow = IsDefaultNewRow(hitInfo.RowIndex);
                    bool bIsUnmatchedRow = IsUnmatchedRow(hitInfo.RowIndex);
                    bool bIsInvertRow = IsInvertibleRow(hitInfo.RowIndex);
                    if (!bIsDefaulRow && !bIsInvertRow)
                    {
                        // For the single clicked row, an unmatched row counts toward clearing
                        // contents only in the output grid, where its cells are not blanked.
                        if (Output || !bIsUnmatchedRow)
                            bHasNonUnmatched = true;
                    }
                    if (!bIsDefaulRow && !bIsUnmatchedRow && !bIsInvertRow)
                        bHasNonTemplate = true;
                }

                mMenuItemDeleteRow.Enabled = bHasNonTemplate;
                // Flags 1 and 2 mean up and down, matching MoveOrDeleteRows.
                mMenuItemInsertRow.Enabled = CanInsertRow();
                mMenuItemMoveRowUp.Enabled = CanMoveRows(1);
                mMenuItemMoveRowDown.Enabled = CanMoveRows(2);
                mMenuItemClearCellContents.Enabled = bHasNonUnmatched;

                mContextMenu.Items.AddRange(mCellMenuItems);
            }
            else
                e.Cancel = true;
        }

        private void HorizScrollBar_VisibleChanged(object sender, EventArgs e)
        {
            // Either grid's bar changing visibility makes the pair recheck which bars they need.
            UpdateScrollbars();
        }

        private void UpdateScrollbars()
        {
            // The pair shows or hides the horizontal bar together: if either grid's unstretched
            // columns are wider than it, both show the bar.
            if (mBuddyGrid == null || mbUpdatingScrollbars)
                return;
            mbUpdatingScrollbars = true;
            if (!IsHorizScrollRequired() && !mBuddyGrid.IsHorizScrollRequired())
            {
                // The setter returns early when visibility is unchanged, which together with the
                // flag stops the two grids from toggling each other.
                HorizScrollBarVisible = false;
                mBuddyGrid.HorizScrollBarVisible = false;
                mbUpdatingScrollbars = false;
                return;
            }
            HorizScrollBarVisible = true;
            mBuddyGrid.HorizScrollBarVisible = true;
            mbUpdatingScrollbars = false;
        }

        private void Sort(string sSortColumn)
        {
            // The first sort of a column is ascending and repeating it alternates; e.g. A gives
            // ascending, A again descending, then B ascending.
            if (sSortColumn.Length < 0)
                return;

            bool bAscending = true;
            if (msSortColumn != null && msSortColumn == sSortColumn)
                bAscending = !mbSortAscending;

            // The grid is unbound while the table reorders and rebound after, and the rebinding
            // clears the selection through DataBindingComplete.
            this.DataSource = null;
            mLookupTable.Sort(sSortColumn, bAscending);
            this.DataSource = mLookupTable;

            msSortColumn = sSortColumn;
            mbSortAscending = bAscending;
        }

        private int GetMaximumWidth(int nColIndex, bool bCellText)
        {
            // Start of the width search in cell mode, so values narrower than 10 pixels still get
            // 10.
            int nMaxWidth = 10;
            // Make sure numbers greater than 9 display in full
            string sMaxText = "";
            Graphics g = CreateGraphics();

            DataGridViewColumn column = this.Columns[nColIndex];
            string sPropertyName = column.DataPropertyName;

            // Added to the measured width in both modes; e.g. header text measuring 57.2 pixels
            // rounds up to 58 and gives 78.
            int nInvertibleAdjustmentWidth = 20;

            DataView dv = (DataView)((CurrencyManager)BindingContext[this.DataSource, this.DataMember]).List;

            // Cell mode measures the display text of every row in the header font and keeps the
            // widest; header mode measures only the header text.
            if (bCellText)
            {
                for (int nRowIndex = 0; nRowIndex < mLookupTable.Rows.Count; nRowIndex++)
                {
                    sMaxText = mLookupTable.Rows[nRowIndex][sPropertyName].ToString();
                    DataRow dr = dv[nRowIndex].Row;
                    // Stored values go through the same display conversion as CellFormatting, and
                    // only string results replace the raw text.
                    object oValue = (this.Columns[nColIndex] as LookupGridColumn).LookupColumn.ValueToDisplayValue(sMaxText, dr);
                    if (oValue is string)
                        sMaxText = oValue as string;

                    int nWidth = Convert.ToInt32(System.Math.Ceiling(g.MeasureString(sMaxText, this.ColumnHeaderFont).Width));
                    if (nWidth > nMaxWidth)
                        nMaxWidth = nWidth;
                }
            }
            else
                nMaxWidth = Convert.ToInt32(System.Math.Ceiling(g.MeasureString(column.HeaderText, this.ColumnHeaderFont).Width));

            return nMaxWidth + nInvertibleAdjustmentWidth;
        }

        protected void SizeColumnToFit(bool bCellText)
        {
            // Sizes every column, not just the one under the menu.
            for (int nIndex = 0; nIndex < ColumnCount; nIndex++)
                SizeColumnToFit(nIndex, bCellText);
        }

        protected void SizeColumnToFit(int nColIndex, bool bCellText)
        {
            Columns[nColIndex].Width = GetMaximumWidth(nColIndex, bCellText);
        }

        protected override void OnClick(EventArgs e)
        {
            base.OnClick(e);

            // A click consumed by opening the menu, or one ending a header drag, selects nothing.
            if (mbIgnoreClick)
            {
                mbIgnoreClick = false;
                return;
            }

            HitTestInfo hitInfo = this.HitTest(PointToClient(Cursor.Position).X, PointToClient(Cursor.Position).Y);
            // A plain click on a column header selects that whole column.
            if (hitInfo.Type == DataGridViewHitTestType.ColumnHeader && hitInfo.ColumnIndex >= 0)
                SelectColumn(hitInfo.ColumnIndex, true);
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            // Double clicks leave the drag state alone.
            if (e.Clicks > 1)
                return;

            mbDraggingRow = false;
            mbDraggingColumn = false;
            mMouseDownPos = null;

            // The base class has already updated the selection, and it is copied to the buddy
            // here.
            SynchronizeSelection();

            HitTestInfo hitInfo = HitTest(e.X, e.Y);
            // A left press on a row header starts a row drag, whose growing selection is copied to
            // the buddy on every move and on release.
            if (hitInfo.Type == DataGridViewHitTestType.RowHeader && e.Button == System.Windows.Forms.MouseButtons.Left)
            {
                ResetColumnSelection();
                mbDraggingRow = true;
            }
            else if (hitInfo.Type == DataGridViewHitTestType.ColumnHeader && e.Button == System.Windows.Forms.MouseButtons.Left)
            {
                ResetColumnSelection();
                mbDraggingColumn = true;
                // The press point is kept so OnMouseMove can tell a header drag from a plain
                // click.
                mMouseDownPos = new Tuple<int, int>(e.X, e.Y);
            }
            else if (e.Button == System.Windows.Forms.MouseButtons.Left)
                ResetColumnSelection();
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            // Copies the selection while rows are being dragged over with the left button down.
            if (mbDraggingRow && (e.Button & System.Windows.Forms.MouseButtons.Left) == System.Windows.Forms.MouseButtons.Left)
                SynchronizeSelection();

            if (mbDraggingColumn)
            {
                HitTest(e.X, e.Y);
                // Any movement from the press point marks the coming click as a drag, so OnClick
                // will not select the column.
                mbIgnoreClick = mMouseDownPos.Item1 != e.X || mMouseDownPos.Item2 != e.Y;
            }

            base.OnMouseMove(e);
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            try
            {
                // The base class finishes any column reorder first, which updates DisplayIndex
                // values that ApplyColumnOrder reads.
                base.OnMouseUp(e);

                if (mbDraggingRow && (e.Button & System.Windows.Forms.MouseButtons.Left) == System.Windows.Forms.MouseButtons.Left)
                    SynchronizeSelection();
                if (mbDraggingColumn && (e.Button & System.Windows.Forms.MouseButtons.Left) == System.Windows.Forms.MouseButtons.Left)
                {
                    HitTestInfo hitInfo = HitTest(e.X, e.Y);
                    // The new order is applied only when the button is released over a column.
                    if (hitInfo.ColumnIndex >= 0)
                        ApplyColumnOrder();
                }
            }
            finally
            {
                // Cleared in finally so a failing handler cannot leave a drag active.
                mbDraggingRow = false;
                mbDraggingColumn = false;
                mMouseDownPos = null;
            }
        }

        void ApplyColumnOrder()
        {
            // Rebuilds the Columns collection in display order, so collection positions match what
            // the user sees; GetColumnOrder, GetIndex, GetColumnWidths and Tab handling all use
            // collection positions.
            if (ColumnCount <= 0)
                return;
            Dictionary<int, LookupGridColumn> columns = new Dictionary<int, LookupGridColumn>();
            bool bNoChange = true;
            for (int nIndex = 0; nIndex < ColumnCount; nIndex++)
            {
                LookupGridColumn column = (this.Columns[nIndex]) as LookupGridColumn;
                columns.Add(column.DisplayIndex, column);
                if (column.DisplayIndex != nIndex)
                    bNoChange = false;
            }
            // Nothing is done when every column's DisplayIndex already equals its position.
            if (bNoChange)
                return;

            // Sort the dictionary by key
            IOrderedEnumerable<KeyValuePair<int, LookupGridColumn>> sorted = columns.OrderBy(pair => pair.Key);

            // E.g. A, B, C dragged so that C is first: DisplayIndex A=1, B=2, C=0 sorts to C, A,
            // B, which is re-added in that order.
            this.Columns.Clear();
            foreach (KeyValuePair<int, LookupGridColumn> pair in sorted)
                this.Columns.Add(pair.Value);

            ResetRowAndColumnSelection();

            ExpandLastColumnWidth();
        }

        protected void MenuItem_Sort(System.Object sender, EventArgs e)
        {
            // Sorts by the column under the menu, if IsColumnFromTable accepts it.
            if (mnContextMenuColumn >= 0 && mnContextMenuColumn < this.Columns.Count)
            {
                DataGridViewColumn column = this.Columns[mnContextMenuColumn];
                if (IsColumnFromTable(column))
                    Sort(column.DataPropertyName);
            }
        }

        #endregion

        #region Utilities

        private void ResetLastColumnWidth()
        {
            // Shrinks the stretched column back to its natural width with layout handling
            // suppressed, then forgets the stretch, so widths can be measured or changed from
            // natural values.
            if (mnLastColumnWidth >= 0 && mLastColumn != null)
            {
                IgnoreLayout = true;
                mLastColumn.Width = mnLastColumnWidth;
                IgnoreLayout = false;
            }
            mLastColumn = null;
            mnLastColumnWidth = -1;
        }

        protected void ExpandLastColumnWidth()
        {
            if (this.ColumnCount <= 0)
                return;

            // Always undoes the previous stretch first, so repeated calls never add to one
            // another.
            ResetLastColumnWidth();

            int nColumnWidth = GetTotalColumnWidth();
            // disregard cases when grid is being initialized.
            if (nColumnWidth == 0)
                return;

            // Suppressed while widths change, so ColumnWidthChanged and Layout do not call back
            // in.
            IgnoreLayout = true;
            if (RowHeadersVisible)
                nColumnWidth += RowHeadersWidth;
            if (VerticalScrollBar.Visible)
                nColumnWidth += VerticalScrollBar.Width;

            // E.g. Width 400, columns 100 and 80, row headers 41 and no vertical bar: 221 < 400,
            // so the last column becomes max(400 - 221 + 80 - 4, 80) = 255.
            if (nColumnWidth < this.Width)
            {
                // Use the last existing column to create new one since the style might be specified manually.
                DataGridViewColumn lastColumn = LastColumnStyle;
                int nLastColumnWidth = lastColumn.Width;

                int extraPadding = 4;
                // The Max keeps a tiny gap from shrinking the column; e.g. a gap of 2 gives 80 + 2
                // - 4 = 78, so the width stays 80.
                int newLastColumnWidth = Math.Max(this.Width - nColumnWidth + nLastColumnWidth - extraPadding, nLastColumnWidth);
                // Adds 10 more pixels when the buddy needs a horizontal scrollbar.
                if (mBuddyGrid != null && mBuddyGrid.IsHorizScrollRequired())
                    newLastColumnWidth += 10;

                if (lastColumn.Width != newLastColumnWidth)
                {
                    lastColumn.Width = newLastColumnWidth;
                }

                // Records the natural width so GetColumnWidths, GetLastColumnWidth and the next
                // reset can use it; if the grid is already full, nothing is recorded.
                if (mnLastColumnWidth < 0)
                {
                    mLastColumn = lastColumn;
                    mnLastColumnWidth = nLastColumnWidth;
                }
            }
            IgnoreLayout = false;
        }

        private bool IsHorizScrollRequired()
        {
            // Natural widths are used so the fill stretch cannot by itself make scrolling look
            // necessary; e.g. 100 + 80 + 41 row headers = 221 against Width 200 is true.
            int nTotalWidth = GetTotalColumnWidth(true);
            // disregard cases when grid is being initialized.
            if (nTotalWidth == 0)
                return false;
            if (RowHeadersVisible)
                nTotalWidth += RowHeadersWidth;
            if (VerticalScrollBar.Visible)
                nTotalWidth += VerticalScrollBar.Width;
            if (nTotalWidth > this.Width)
                return true;

            return false;
        }

        protected void MenuItem_MaximizeHeadings(System.Object sender, EventArgs e)
        {
            // Sizes all columns to their header text.
            if (mnContextMenuColumn >= 0)
                SizeColumnToFit(false);
        }

        protected void MenuItem_MaximizeCells(System.Object sender, EventArgs e)
        {
            // Sizes all columns to their widest cell text.
            if (mnContextMenuColumn >= 0)
                SizeColumnToFit(true);
        }

        protected void MenuItem_SizeColumnsEqually(System.Object sender, EventArgs e)
        {
            if (ColumnCount < 2)
                return;
            // Integer division over the width less row headers; e.g. 400 - 41 = 359 across 3
            // columns gives 119 each. Each assignment raises ColumnWidthChanged, which may stretch
            // the last column again.
            int nNewWidth = (Width - (RowHeadersVisible ? RowHeadersWidth : 0))/ ColumnCount;
            foreach (LookupGridColumn column in Columns)
                column.Width = nNewWidth;
        }

        protected void MenuItem_DeleteColumn(System.Object sender, EventArgs e)
        {
            // Deletes the column under the menu through DeleteColumn, which handles the
            // stretched-width bookkeeping.
            if (mnContextMenuColumn >= 0)
                DeleteColumn(mnContextMenuColumn);
        }

        protected void MenuItem_DeleteColumnContents(System.Object sender, EventArgs e)
        {
            if (mnContextMenuColumn < 0 || mnContextMenuColumn >= ColumnCount)
                return;
            LookupGridColumn column = (this.Columns[mnContextMenuColumn]) as LookupGridColumn;
            // Clears the whole column in the table, not only the rows shown here.
            if (IsColumnFromTable(column))
                mLookupTable.DeleteContents(column.DataPropertyName);
        }

        protected void MenuItem_DeleteRow(System.Object sender, EventArgs e)
        {
            // Flag 3 deletes rows.
            MoveOrDeleteRows(3);
        }

        protected virtual bool IsColumnFromTable(DataGridViewColumn column)
        {
            // Subclass hook: returning false keeps a column out of Sort and out of clearing
            // contents.
            return true;
        }

        protected void MenuItem_DeleteCellContents(System.Object sender, EventArgs e)
        {
            // Works through three cases in order: selected rows are cleared in the table, else
            // header-selected columns are cleared, else the single cell under the menu is set to
            // null.
            List<DataRow> rows = GetSelectedRows();
            if (rows.Count > 0)
            {
                mLookupTable.DeleteContents(rows);
                // Overlap of row and cell selection is not possible, 
                // so check only row selection
                if (IsRowSelected(CurrentCell.RowIndex) && ColumnCount > 0 && CurrentCell.ColumnIndex >= 0 && CurrentCell.ColumnIndex < ColumnCount)
                {
                    LookupGridColumn column = (this.Columns[CurrentCell.ColumnIndex]) as LookupGridColumn;
                }
            }
            else
            {
                bool bDone = false;
                foreach (LookupGridColumn column in Columns)
                {
                    if (column.SelectedOnHeader)
                    {
                        if (IsColumnFromTable(column))
                            mLookupTable.DeleteContents(column.DataPropertyName);
                        bDone = true;
                    }
                }
                if (bDone)
                    return;

                if (mnContextMenuColumn >= 0 && mnContextMenuRow >= 0)
                {
                    // The cell is addressed by the row and column saved when the menu opened,
                    // through the view position.
                    DataView dv = (DataView)((CurrencyManager)BindingContext[this.DataSource, this.DataMember]).List;
                    LookupGridColumn column = (this.Columns[mnContextMenuColumn]) as LookupGridColumn;
                    if (IsColumnFromTable(column))
                        dv[mnContextMenuRow].Row[column.DataPropertyName] = null;
                }
            }
        }

        protected void MenuItem_InsertRow(System.Object sender, EventArgs e)
        {
            // Inserts a row next to the row under the menu, which the table decides from pivotRow.
            if (mnContextMenuRow < 0)
                return;

            // The selection is captured first and reapplied by DataRow identity afterwards, so it
            // stays on the same rows even though their positions shift.
            List<DataRow> rows = GetSelectedRows();
            DataView dv = (DataView)((CurrencyManager)BindingContext[this.DataSource, this.DataMember]).List;
            DataRow pivotRow = dv[mnContextMenuRow].Row;
            mLookupTable.InsertNewRow(pivotRow);
            
            if (rows.Count > 0)
                SelectRows(rows);
        }

        protected void MenuItem_MoveRowUp(System.Object sender, EventArgs e)
        {
            MoveOrDeleteRows(1);
        }

        protected void MenuItem_MoveRowDown(System.Object sender, EventArgs e)
        {
            MoveOrDeleteRows(2);
        }

        protected void MenuItem_RangeSyntax(System.Object sender, EventArgs e)
        {
            // Opens the help topic about range syntax for lookup values.
            mHelpProvider.InvokeHelp("SpecifyValuesForLookupTables");
        }

        protected bool CanInsertRow()
        {
            // Rows can be inserted only at a Data or New row, not at the default new, unmatched or
            // invertible rows.
            if (mnContextMenuRow < 0)
                return false;
            return (IsDataRow(mnContextMenuRow) || IsNewRow(mnContextMenuRow));
        }

        protected bool CanMoveRows(int nFlag)
        {
            // Only Data and New rows count as moveable; without such a selection the row under the
            // menu is used.
            List<DataRow> rows = GetSelectedRows();
            RemoveNonDataRows(rows);

            if (nFlag == 1)
            {
                // Up needs the top row to be moveable and not at position 0.
                int nIndex = rows.Count > 0 ? GetIndex(rows[0]) : mnContextMenuRow;
                if (nIndex < 0)
                    return false;
                if (!IsDataRow(nIndex) && !IsNewRow(nIndex))
                    return false;
                nIndex--;
                return (nIndex >= 0);
            }
            else if (nFlag == 2)
            {
                // Down needs the row just below the last one to be Data or New; e.g. data rows 0
                // to 4 followed by the default new row at 5 cannot move down from 4.
                int nIndex = rows.Count > 0 ? GetIndex(rows[rows.Count - 1]) : mnContextMenuRow;
                if (nIndex < 0)
                    return false;
                if (!IsDataRow(nIndex) && !IsNewRow(nIndex))
                    return false;
                nIndex++;
                    return (IsDataRow(nIndex) || IsNewRow(nIndex));
            }

            return false;
        }

        protected void MoveOrDeleteRows(int nFlag)
        {
            // Flag 1 moves up, 2 moves down and 3 deletes. Special rows are dropped from the
            // selection, and the row under the menu is used when none remain.
            List<DataRow> rows = GetSelectedRows();
            RemoveNonDataRows(rows);

            bool bSelectionExists = (rows.Count > 0);
            if (rows.Count < 1 && mnContextMenuRow >= 0)
            {
                DataView dv = (DataView)((CurrencyManager)BindingContext[this.DataSource, this.DataMember]).List;
                rows.Add(dv[mnContextMenuRow].Row);
            }
            if (rows.Count < 1)
                return;

            if (nFlag == 1)
            {
                // Move up
                int nIndex = GetIndex(rows[0]);
                nIndex--;
                if (nIndex < 0)
                    return;

                DataRow destRow = GetRow(nIndex);
                mLookupTable.MoveRows(rows, destRow);

                // Maintain previous multiple row selection
                if (bSelectionExists)
                {
                    int nStartIndex = nIndex;
                    int nEndIndex = nStartIndex + rows.Count;
                    for (int nSelectIndex = nStartIndex; nSelectIndex < nEndIndex; nSelectIndex++)
                        SelectRow(nSelectIndex);
                    SynchronizeSelection();
                }
            }
            else if (nFlag == 2)
            {
                // Move down
                DataView dv = (DataView)((CurrencyManager)BindingContext[this.DataSource, this.DataMember]).List;
                // Only the last row itself is checked here; the row below is checked by
                // CanMoveRows(2), which enables the menu item.
                int nIndex = GetIndex(rows[rows.Count - 1]);
                nIndex++;
                if (!IsDataRow(nIndex - 1) && !IsNewRow(nIndex - 1))
                    return;
                nIndex++;
                // E.g. rows 3 and 4 selected: the destination is the row at 6 (null past the end),
                // and positions 5 and 4 are selected afterwards.
                DataRow destRow = GetRow(nIndex);
                mLookupTable.MoveRows(rows, destRow);

                // Maintain previous multiple row selection
                if (bSelectionExists)
                {
                    int nStartIndex = nIndex - 1;
                    int nEndIndex = nStartIndex - rows.Count;
                    for (int nSelectIndex = nStartIndex; nSelectIndex > nEndIndex; nSelectIndex--)
                        SelectRow(nSelectIndex);
                    SynchronizeSelection();
                }
            }
            else if (nFlag == 3)
            {
                // Remove
                mLookupTable.DeleteRows(rows);
            }
        }

        protected void RemoveNonDataRows(List<DataRow> rows)
        {
            // Filters in place, stepping the index back after each removal so the next element is
            // not skipped; e.g. Data, DefaultNew, Unmatched, New leaves Data, New.
            for (int nIndex = 0; nIndex < rows.Count; nIndex++)
            {
                DataRow dr = rows[nIndex];
                if (!IsDataRow(dr) && !IsNewRow(dr))
                    rows.RemoveAt(nIndex--);
            }
        }

        /// <summary>
        /// The overloads taking a position read the type through the view, and the overloads taking
        /// a DataRow read it from the row directly.
        /// </summary>
        protected bool IsDataRow(int nRow)
        {
            return (GetRowType(nRow) == RowType.Data);
        }

        protected bool IsDataRow(DataRow dr)
        {
            return ((RowType)dr[ColumnName.RowType] == RowType.Data);
        }

        protected bool IsDefaultNewRow(int nRow)
        {
            return (GetRowType(nRow) == RowType.DefaultNew);
        }

        protected bool IsDefaultNewRow(DataRow dr)
        {
            return ((RowType)dr[ColumnName.RowType] == RowType.DefaultNew);
        }

        protected bool IsNewRow(int nRow)
        {
            return (GetRowType(nRow) == RowType.New);
        }

        protected bool IsNewRow(DataRow dr)
        {
            return ((RowType)dr[ColumnName.RowType] == RowType.New);
        }

        protected bool IsUnmatchedRow(int nRow)
        {
            return (GetRowType(nRow) == RowType.Unmatched);
        }

        protected bool IsUnmatchedRow(DataRow dr)
        {
            return ((RowType)dr[ColumnName.RowType] == RowType.Unmatched);
        }

        protected bool IsInvertibleRow(int nRow)
        {
            return (GetRowType(nRow) == RowType.Invertible);
        }

        protected bool IsInvertibleRow(DataRow dr)
        {
            return ((RowType)dr[ColumnName.RowType] == RowType.Invertible);
        }

        #endregion

        protected override bool ProcessCmdKey(ref Message msg, Keys keys)
        {
            // Deselect default rows when Delete key is pressed
            if ((((int)keys) & 0xffff) == (int)Keys.Delete)
            {
                // Special rows are deselected on a plain key down, or on Alt+Delete, before the
                // base grid handles the key.
                if ((msg.Msg == WM_KEYDOWN) || (msg.Msg == WM_SYSKEYDOWN && Control.ModifierKeys == Keys.Alt))
                    DeselectDefaultRows();
            }
            else if ((((int)keys) & 0xffff) == (int)Keys.Tab && mBuddyGrid != null && this.Columns != null && ColumnCount > 0)
            {
                // Tab from the last column puts the buddy's current cell in the same row's first
                // column; the base grid still processes the Tab afterwards.
                if (CurrentCell.ColumnIndex == ColumnCount-1 && mBuddyGrid.ColumnCount > 0)
                    mBuddyGrid.SetCurrentCell(CurrentCell.RowIndex, 0);
            }

            return base.ProcessCmdKey(ref msg, keys);
        }

        private void LookupGrid_Layout(object sender, LayoutEventArgs e)
        {
            // On each layout pass, unless suppressed, the last column is refitted to the width and
            // the pair's horizontal bars are synced.
            if (IgnoreLayout)
                return;
            ExpandLastColumnWidth();
            UpdateScrollbars();
        }
        #region Component Designer generated code

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
        }

        #endregion
    }
}
