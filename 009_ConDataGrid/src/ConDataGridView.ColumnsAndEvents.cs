/*
 * Sets up the grid's columns, turns a few mouse and key actions into custom events, and handles
 * two kinds of custom painting. AddColumn creates each column and appends a matching ColumnInfo
 * record to a parallel list, which GetColumnInfo reads back by column index, so columns and
 * records must be added together and in the same order. Left double-clicks on a column header or
 * on the top-left header, and the Delete key, raise UserSortingOnColumn, Commit and
 * UserDeletingMultipleRows for handlers to act on. EditingControlShowing and CellEndEdit attach
 * and remove an Escape handler on the editor, and CellPainting draws the modified-row marker and a
 * frame around the current cell.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Resources;

namespace ConDataGrid {
	public partial class ConDataGridView {

    /// <summary>
    /// This flag is separate from DataGridView.ReadOnly. The setter only recolours the background
    /// through StyleBackColor, which also recomputes the selection colours. The editing textbox,
    /// find/replace and the Delete key check this value.
    /// </summary>
    public bool IsGridReadOnly {
      get {
        return this.isGridReadOnly;
      }
      set {
        this.isGridReadOnly = value;
        if(isGridReadOnly) {
          StyleBackColor = SystemColors.ButtonFace;
        }
        else {
          StyleBackColor = SystemColors.Window;
        }
      }
    }
    bool isGridReadOnly = false;

    /// <summary>
    /// Mirrors AllowUserToAddRows. When it is true, the last row is the new row; row counts
    /// elsewhere subtract it, and marking, printing and find/replace skip it.
    /// </summary>
    public bool IsGridCanAppend {
      get {
        return this.isGridCanAppend;
      }
      set {
        this.isGridCanAppend = value;
        this.AllowUserToAddRows = this.isGridCanAppend;
      }
    }
    bool isGridCanAppend = false;

    #region ColumnsInfo-----------------------------

    /// <summary>
    /// Every value type yields a DataGridViewTextBoxColumn holding strings; Numeric differs only in
    /// right alignment. On success the column is added to Columns and its record to columnsInfo.
    /// The record's position then equals the new column's index, as long as no column is added any
    /// other way.
    /// </summary>
    public bool AddColumn(ColumnInfo columnInfo) {
      if (columnsInfo == null) return false;

      DataGridViewColumn col = null;
      Type columnValueType = null;

      switch (columnInfo.ValueType) {
        case ColumnValueType.Text:
          col = new DataGridViewTextBoxColumn();
          columnValueType = typeof(string);
          break;
        case ColumnValueType.Numeric:
          col = new DataGridViewTextBoxColumn();
          columnValueType = typeof(string);
          DataGridViewCellStyle colStyle = col.DefaultCellStyle;
          if (colStyle != null) {
            colStyle.Alignment = DataGridViewContentAlignment.MiddleRight;
          }
          break;
        case ColumnValueType.DateTime:
          col = new DataGridViewTextBoxColumn();
          columnValueType = typeof(string);
          break;
        case ColumnValueType.Binary:
          col = new DataGridViewTextBoxColumn();
          columnValueType = typeof(string);
          break;
        default:
          col = new DataGridViewTextBoxColumn();
          columnValueType = typeof(string);
          break;
      }

      if (col == null) return false;
      if (columnValueType == null) return false;

      col.HeaderText = columnInfo.ColumnName;
      col.Name = columnInfo.ColumnName;
      col.ValueType = columnValueType;
      // Programmatic sort mode keeps header clicks from sorting on their own. Sorting is requested
      // through UserSortingOnColumn and shown with SetColumnSortState.
      col.SortMode = DataGridViewColumnSortMode.Programmatic;
      if (col is DataGridViewTextBoxColumn) {
        ((DataGridViewTextBoxColumn)col).MaxInputLength =
          columnInfo.MaxEditLength;
      }
      this.Columns.Add(col);
      columnsInfo.Add(columnInfo);
      return true;
    }
    /// <summary>
    /// Empties only the info list and leaves the grid columns in place, so GetColumnInfo fails for
    /// every column until records are added again.
    /// </summary>
    public void ClearColumnsInfo() {
      if (columnsInfo == null) return;
      columnsInfo.Clear();
    }
    /// <summary>
    /// Returns false with a freshly constructed ColumnInfo when the index is outside the grid's
    /// columns or beyond the recorded list. Callers must check the result before trusting the out
    /// value.
    /// </summary>
    public bool GetColumnInfo(int columnIndex, out ColumnInfo columnInfo) {
      columnInfo = new ColumnInfo();

      if (columnsInfo == null) return false;

      if (columnIndex < 0 || columnIndex >= this.ColumnCount) return false;
      if (columnIndex >= columnsInfo.Count) return false;

      object obj = columnsInfo[columnIndex];
      if (!(obj is ColumnInfo)) return false;

      columnInfo = (ColumnInfo)obj;
      return true;
    }
    ArrayList columnsInfo = new ArrayList();
    #endregion

    #region UserSortingOnColumn event---------------------------
    public event UserSortingOnColumnEventHandler UserSortingOnColumn;
    /// <summary>
    /// Proposes the next order from the stored state: Ascending becomes Descending, and None or
    /// Descending becomes Ascending. The stored state is not changed here. A handler has to sort
    /// and call SetColumnSortState; otherwise every double-click proposes the same order again.
    /// </summary>
    private void OnUserSortingOnColumn(int columnIndex) {
      if(columnIndex < 0 || columnIndex >= this.ColumnCount) return;

      SortOrder newOrder = GetColumnSortState(columnIndex);
      if(newOrder == SortOrder.Ascending)
        newOrder = SortOrder.Descending;
      else
        newOrder = SortOrder.Ascending;
      UserSortingOnColumnEventArgs e = new UserSortingOnColumnEventArgs(
                columnIndex, newOrder);
      if (UserSortingOnColumn != null && e != null) {
        UserSortingOnColumn(this, e);
      }
    }
    private void ConDataGridView_ColumnHeaderMouseDoubleClick(object sender,
        DataGridViewCellMouseEventArgs e) {
      if (e.Button != MouseButtons.Left) return;

      OnUserSortingOnColumn(e.ColumnIndex);
    }
    #endregion

    #region UserDeletingMultipleRows event------------------------
    public event HandledEventHandler UserDeletingMultipleRows;
    private void OnUserDeletingMultipleRows() {
      HandledEventArgs e = new HandledEventArgs();
      if (UserDeletingMultipleRows != null && e != null) {
        UserDeletingMultipleRows(this, e);
      }
    }
    /// <summary>
    /// Delete is reported only when the grid is not flagged read-only. What gets deleted is left to
    /// the handlers.
    /// </summary>
    private void ConDataGridView_KeyDown(object sender, KeyEventArgs e) {
      if (e.KeyCode != Keys.Delete) return;
      if (IsGridReadOnly) return;

      OnUserDeletingMultipleRows();
    }
    #endregion

    #region Commit event---------------------------
    public event HandledEventHandler Commit;
    private void OnCommit() {
      HandledEventArgs e = new HandledEventArgs();
      if (Commit != null && e != null) {
        Commit(this, e);
      }
    }
    /// <summary>
    /// Only a left double-click on the top-left header cell raises Commit; double-clicks anywhere
    /// else do nothing here.
    /// </summary>
    private void ConDataGridView_MouseDoubleClick(object sender, MouseEventArgs e) {
      if (e.Button != MouseButtons.Left) return;

      DataGridView.HitTestInfo info = this.HitTest(e.X, e.Y);
      DataGridViewHitTestType t = info.Type;

      if (t == DataGridViewHitTestType.TopLeftHeader) {
        OnCommit();
      }
    }
    #endregion

    #region when the editing control is not textbox----------------------------

    /// <summary>
    /// The same cached delegate is attached each time so that CellEndEdit can detach exactly that
    /// instance. Without the removal, an editing control reused for a later edit would gain one
    /// more subscription per edit.
    /// </summary>
    private void ConDataGridView_EditingControlShowing(object sender,
          DataGridViewEditingControlShowingEventArgs e) {
      this.editingControl = e.Control;

      if (this.editingControl != null) {
        if (this.evtHandler == null)
          this.evtHandler = new PreviewKeyDownEventHandler(
              this.editingControl_PreviewKeyDown);
        this.editingControl.PreviewKeyDown += this.evtHandler;
      }
    }

    private void editingControl_PreviewKeyDown(object sender,
          PreviewKeyDownEventArgs e) {
      // Escape first discards the pending value with CancelEdit and then leaves edit mode with
      // EndEdit, so the cell goes back to its stored value.
      if (e.KeyCode == Keys.Escape) {
        this.CancelEdit();
        this.EndEdit();
      }
    }

    private void ConDataGridView_CellEndEdit(object sender,
        DataGridViewCellEventArgs e) {
      if (this.editingControl != null) {
        if (this.evtHandler != null)
          this.editingControl.PreviewKeyDown -= this.evtHandler;
        this.editingControl = null;
      }
    }

    private Control editingControl = null;
    private PreviewKeyDownEventHandler evtHandler = null;

    /// <summary>
    /// Row-header cells (column -1) get the modified marker. Data cells get a custom look for the
    /// current cell when it is not being edited. Setting e.Handled stops the default painting for
    /// that cell, so it is set only after a complete custom paint.
    /// </summary>
    private void ConDataGridView_CellPainting(object sender,
          DataGridViewCellPaintingEventArgs e) {
      if (e == null) return;
      if (e.Handled) return;

      if (e.ColumnIndex == -1) {
        #region Mark the modified rows

        if(this.ModifiedImage == null) return;

        bool modified = false;
        if (e.RowIndex == -1) {
          if (this.GridHeaderModified) {
            modified = true;
          }
        } else {
          int currentRowIndex = -1;
          DataGridViewRow currentRow = this.CurrentRow;
          if (currentRow != null) {
            currentRowIndex = currentRow.Index;
          }
          int newRowIndex = -1;
          if (this.AllowUserToAddRows) {
            newRowIndex = RowCount - 1;
          }
          // The current row and the new row never show the marker, even when they are listed as
          // modified.
          if (currentRowIndex != e.RowIndex && newRowIndex != e.RowIndex) {
            if (IsRowModified(e.RowIndex)) {
              modified = true;
            }
          }
        }
        if (modified) {
          Graphics g = e.Graphics;
          e.PaintBackground(e.CellBounds, true);
          Image img = this.ModifiedImage;
          // Centres the image vertically and insets it 2 pixels from the left. For example, a
          // 22-high header cell with a 16-high image places the image 3 below the cell top.
          int top = e.CellBounds.Top + (e.CellBounds.Height - img.Height) / 2;
          int left = e.CellBounds.Left + 2;
          g.DrawImage(img, new Point(left, top));
          e.Handled = true;
        }

        #endregion

      } else {
        if (this.CurrentCell != null
            && this.CurrentCell.RowIndex == e.RowIndex
            && this.CurrentCell.ColumnIndex == e.ColumnIndex
            && !this.CurrentCell.IsInEditMode) {

          // The selection colours are swapped for the normal ones, so the current cell looks
          // unselected but framed. The originals are restored in finally, even if painting throws.
          Color oldSelBackColor = new Color();
          Color oldSelForeColor = new Color();
          if (e.CellStyle != null) {
            oldSelBackColor = e.CellStyle.SelectionBackColor;
            oldSelForeColor = e.CellStyle.SelectionForeColor;
            e.CellStyle.SelectionBackColor = e.CellStyle.BackColor;
            e.CellStyle.SelectionForeColor = e.CellStyle.ForeColor;
          }

          try {
            e.PaintBackground(e.CellBounds, true);
            Rectangle rectFocus = e.CellBounds;
            using (Pen p = new Pen(Color.Black, 1.0f)) {
              // Graphics.DrawRectangle covers width + 1 by height + 1 pixels, so shrinking the
              // rectangle by 2 keeps the frame inside the cell bounds.
              rectFocus.Width -= 2;
              rectFocus.Height -= 2;
              e.Graphics.DrawRectangle(p, rectFocus);
            }
            e.PaintContent(e.CellBounds);
            e.Handled = true;
          } catch (Exception) {
          } finally {
            if (e.CellStyle != null) {
              e.CellStyle.SelectionBackColor = oldSelBackColor;
              e.CellStyle.SelectionForeColor = oldSelForeColor;
            }
          }
        }
      }

    }
    #endregion
	}
}
