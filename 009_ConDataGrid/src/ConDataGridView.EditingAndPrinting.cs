/*
 * Adds most of the grid's working behaviour: find and replace in the current column, Edit-menu
 * clipboard commands, column freezing, mouse-driven switching between cell, row and column
 * selection, scrolling cells into view, rebuilding rows at a measured height, modified and marked
 * row bookkeeping, page-by-page printing, sort glyphs, and colour and font styling. Much of it
 * treats every row as having row 0's height and skips the new row at the end when appending is on.
 * Modified rows are stored as indexes, and marked rows as row objects with their previous styles.
 * Printing runs InitPrint, then DrawPage for each page, then TermPrint.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using System.Resources;


namespace ConDataGrid {
	public partial class ConDataGridView {
    #region find & replace------------------

    /// <summary>
    /// Find means a match was selected or replaced, and NotFind means the searched rows had none.
    /// Exception covers missing arguments, no current cell or a failed move. ReadOnly blocks
    /// replacing.
    /// </summary>
    public enum FindReplaceResult {
      Find = 0,
      NotFind = 1,
      Exception = 2,
      ReadOnly = 3,
    }

    /// <summary>
    /// True only while FindNext, ReplaceCurrent or ReplaceAll run. It lets them open editors in
    /// read-only columns without the warning box from OnCellBeginEdit and without the immediate
    /// EndEdit in ConDataGridView_EditingControlShowing1.
    /// </summary>
    bool isInFindReplaceEdit = false;

    /// <summary>
    /// Outside find/replace, starting to edit a column whose ColumnInfo is read-only shows a
    /// message taken from resources. The edit is not cancelled here; it is ended right after the
    /// editor appears. When a column has no info record, the method returns before
    /// base.OnCellBeginEdit, so CellBeginEdit is not raised for it.
    /// </summary>
    protected override void OnCellBeginEdit(DataGridViewCellCancelEventArgs e) {
      if (!this.isInFindReplaceEdit) {
        ColumnInfo columnInfo = new ColumnInfo();
        if (!GetColumnInfo(e.ColumnIndex, out columnInfo)) return;
        if (columnInfo.ReadOnly) {
          ResourceManager resMgr = new ResourceManager(
                  typeof(ConDataGridControl));
          if (resMgr != null) {
            string caption = resMgr.GetString("IDS_DV_MESSAGE_CAPTION");
            MessageBox.Show(resMgr.GetString("IDS_DV_MESSAGE_COLUMNREADONLY"),
              caption);
          }
        }
      }
      base.OnCellBeginEdit(e);
    }

    /// <summary>
    /// Sets the textbox's ReadOnly in this order of precedence: the grid-level flag, then the
    /// column's info record, then the cell's own flag. HideSelection is turned off so that a match
    /// selected by find stays highlighted when focus moves elsewhere.
    /// </summary>
    private void ConDataGridView_EditingControlShowing1(object sender,
          DataGridViewEditingControlShowingEventArgs e) {
      DataGridViewCell cell = this.CurrentCell;
      if (cell == null) return;
      if(!(cell is DataGridViewTextBoxCell)) return;

      DataGridViewTextBoxEditingControl ctrl = 
        e.Control as DataGridViewTextBoxEditingControl;
      if(ctrl == null) return;

      ColumnInfo columnInfo = new ColumnInfo();
      bool success = GetColumnInfo(cell.ColumnIndex, out columnInfo);

      if (this.IsGridReadOnly) {
        ctrl.ReadOnly = true;
      } else if (success) {
        ctrl.ReadOnly = columnInfo.ReadOnly;
      } else {
        ctrl.ReadOnly = cell.ReadOnly;
      }

      // During find/replace a read-only column still gets an editor, so matches can be selected in
      // it; otherwise editing ends at once.
      if (!this.isInFindReplaceEdit
        && columnInfo.ReadOnly
        ) {
        this.EndEdit();
      }

      ctrl.HideSelection = false;
    }

    /// <summary>
    /// Among the selected columns, finds the one shown furthest left and returns its model Index,
    /// not its display index; returns -1 when no column is selected. For example, selected columns
    /// shown at display positions 5, 2 and 7 yield the Index of the one at 2.
    /// </summary>
    public int FirstDisplaySelectedColumnIndex {
      get {
        if (this.SelectedColumns.Count > 0) {
          int selectedColIndex = 0;
          int dispIndex = this.SelectedColumns[selectedColIndex].DisplayIndex;

          for (int i = 1; i < this.SelectedColumns.Count; i++) {
            if (this.SelectedColumns[i].DisplayIndex < dispIndex) {
              selectedColIndex = i;
              dispIndex = this.SelectedColumns[i].DisplayIndex;
            }
          }

          return this.SelectedColumns[selectedColIndex].Index;
        }

        return -1;
      }
    }

    /// <summary>
    /// Text to seed a find box. In edit mode it is the selected text, or the whole editor text when
    /// nothing is selected. Otherwise it is the cell's Value as text, and empty when there is no
    /// current cell or value.
    /// </summary>
    public string CurrentFindString {
      get {
        string findString = string.Empty;

        if (this.CurrentCell != null) {
          if (this.CurrentCell.IsInEditMode) {
            DataGridViewTextBoxEditingControl editingControlAsTextBox =
              this.EditingControl as DataGridViewTextBoxEditingControl;

            if (editingControlAsTextBox != null) {
              if (editingControlAsTextBox.SelectionLength == 0) {
                //getting the entire text in the cell
                findString = editingControlAsTextBox.Text;
              } else {
                //getting the selected text in the cell
                findString = editingControlAsTextBox.SelectedText;
              }
            }

          } else {
            if (this.CurrentCell.Value != null) {
              //getting the entire text in the cell
              findString = this.CurrentCell.Value.ToString();
            }
          }
        }

        return findString;
      }
    }

    /// <summary>
    /// Returns the match position in one cell, or -1. It also returns -1 for bad indexes, empty
    /// search text, a read-only cell when replacing, or a cell not edited with a textbox. A cell
    /// being edited is searched in the editor's live text from the caret; any other cell is
    /// searched in its formatted value from the start.
    /// </summary>
    private int CellFindString(int columnIndex, int rowIndex,
          string findBody, StringComparison comparison, bool bReplace) {

      if (columnIndex < 0 || columnIndex >= this.Columns.Count)  return -1;
      if (rowIndex < 0 || rowIndex >= this.Rows.Count) return -1;
      if (findBody == null || findBody.Length == 0) return -1;

      DataGridViewCell cell = this[columnIndex, rowIndex];
      if (cell == null) return -1;

      if (bReplace && cell.ReadOnly) return -1;

      if (!cell.EditType.Equals(typeof(DataGridViewTextBoxEditingControl))
        && !cell.EditType.IsSubclassOf(typeof(DataGridViewTextBoxEditingControl))
        ) return -1;

      int formatFoundStartPosition = -1;
      
      if (cell.IsInEditMode) {
        DataGridViewTextBoxEditingControl editingControlAsTextBox =
                this.EditingControl as
                DataGridViewTextBoxEditingControl;
        if (editingControlAsTextBox == null) return -1;

        int startPos;

        // For find, the search starts one past the selection start, skipping the match already
        // selected; with no selection it starts at the caret. For example, in "abcabc" with "abc"
        // selected at 0, the search starts at 1 and finds 3. For replace it starts at the
        // selection start, so the selected match is the one replaced.
        if (!bReplace) {
          startPos = editingControlAsTextBox.SelectionStart + 1; 
          if (startPos != 0 && editingControlAsTextBox.SelectionLength == 0) 
            startPos -= 1;
        } else {
          startPos = editingControlAsTextBox.SelectionStart;
        }

        string finalString = editingControlAsTextBox.Text;
        // string.IndexOf throws when the start index is past the end of the string, hence the
        // length check.
        if (startPos <= finalString.Length) {
          formatFoundStartPosition = finalString.IndexOf(
            findBody, startPos, comparison);
        }
      } else {
        object formattedValue = cell.FormattedValue;
        if (formattedValue == null) return -1;
        formatFoundStartPosition = formattedValue.ToString().IndexOf(
          findBody, comparison);
      }

      return formatFoundStartPosition;
    }

    /// <summary>
    /// Searches the current cell's column row by row from the current row, downward or upward,
    /// leaving out the new row. The first hit becomes the current cell without changing the
    /// selection and is put into edit mode. It is then either selected, or replaced followed by a
    /// recursive call with bReplace false that selects the next match and supplies the returned
    /// outcome.
    /// </summary>
    private FindReplaceResult FindReplace(string findBody, string replaceString,
          StringComparison comparison, bool isSearchDown, bool bReplace) {

      if (this.CurrentCell == null || findBody == null) return FindReplaceResult.Exception;
      int columnIndex = this.CurrentCell.ColumnIndex;

      if (bReplace) {
        if (replaceString == null) return FindReplaceResult.Exception;
        // Replacing requires both the grid flag and the column's DataGridView ReadOnly to be off;
        // the per-cell check is done in CellFindString.
        if (this.IsGridReadOnly || this.Columns[columnIndex].ReadOnly) 
          return FindReplaceResult.ReadOnly;
      }

      int rowIndex = this.CurrentCell.RowIndex;
      // If the current row is the new row, a downward search checks no rows and returns NotFind.
      int rowCount = this.AllowUserToAddRows ?
        this.Rows.Count - 1 :
        this.Rows.Count;
      
      int j = rowIndex;
      int formatFoundStartPosition = -1;
      
      if (isSearchDown) {
        while (j < rowCount) {
          formatFoundStartPosition = CellFindString(columnIndex, j,
                        findBody, comparison, bReplace);
          if (formatFoundStartPosition != -1) break;
          j++;
        }
      } else {
        while (j >= 0) {
          formatFoundStartPosition = CellFindString(columnIndex, j,
                        findBody, comparison, bReplace);
          if (formatFoundStartPosition != -1) break;
          j--;
        }
      }

      if(formatFoundStartPosition == -1) return FindReplaceResult.NotFind;

      if(j != rowIndex) {
        if (!SetCurrentCellAndKeepSelection(columnIndex, j, true))
          return FindReplaceResult.Exception;
      }
      
      FindReplaceResult res = FindReplaceResult.Find;

      // BeginEdit(false) opens the editor without selecting all of its text, leaving the selection
      // for the code below to set.
      if (!this.IsCurrentCellInEditMode) this.BeginEdit(false);

      DataGridViewTextBoxEditingControl editingControlAsTextBox =
              this.EditingControl as
              DataGridViewTextBoxEditingControl;

      if (editingControlAsTextBox != null) {
        if (!bReplace) {
          int length = findBody.Length;
          editingControlAsTextBox.Select(formatFoundStartPosition, length);
          editingControlAsTextBox.Focus();
        } else {
          // Example: text "a-cat", match "cat" at 2 and replacement "dog!" give "a-dog!", cut to
          // MaxLength if longer. The caret then goes to 2 + 4 = 6, also clamped to MaxLength, so
          // the follow-up search starts after the inserted text.
          string s = editingControlAsTextBox.Text.Remove(
            formatFoundStartPosition, findBody.Length);
          s = s.Insert(formatFoundStartPosition, replaceString);
          if (s.Length > editingControlAsTextBox.MaxLength)
            s = s.Substring(0, editingControlAsTextBox.MaxLength);
          editingControlAsTextBox.Text = s;

          int startpos = replaceString.Length;
          startpos += formatFoundStartPosition;
          if (startpos > editingControlAsTextBox.MaxLength) startpos 
            = editingControlAsTextBox.MaxLength;
          editingControlAsTextBox.SelectionStart = startpos;
          editingControlAsTextBox.SelectionLength = 0;

          res = FindReplace(findBody, null, comparison, isSearchDown, false);
        }
      }

      return res;
    }

    /// <summary>
    /// Wraps FindReplace with the find/replace flag set. Any exception leaves the result at
    /// NotFind. The flag is cleared in finally, so later user edits get the normal read-only
    /// handling.
    /// </summary>
    public FindReplaceResult FindNext(string findBody,
        StringComparison comparison, bool isSearchDown) {

      this.isInFindReplaceEdit = true;
      FindReplaceResult res = FindReplaceResult.NotFind;
      try {
        res = FindReplace(findBody, string.Empty,
                    comparison, isSearchDown, false);
      } catch (Exception) {}
      finally {
        this.isInFindReplaceEdit = false;
      }
      return res;
    }
    /// <summary>
    /// Replaces the match at the current selection start, then selects the next match in the search
    /// direction.
    /// </summary>
    public FindReplaceResult ReplaceCurrent(string findBody, 
        string replaceString, StringComparison comparison, bool isSearchDown) {

      this.isInFindReplaceEdit = true;
      FindReplaceResult res = FindReplaceResult.NotFind;
      try {
        res = FindReplace(findBody, replaceString,
                    comparison, isSearchDown, true);
      } catch (Exception) {
      } finally {
        this.isInFindReplaceEdit = false;
      }

      return res;
    }

    /// <summary>
    /// Replaces every occurrence from index onward. Each search resumes just past the inserted
    /// text, so a replacement that contains the search text is not matched again. Example: "a-a-a",
    /// "a" to "bb" from index 0 gives "bb-a-a", then from 2 "bb-bb-a", then from 5 "bb-bb-bb", and
    /// then -1 ends the loop. Text before index is unchanged.
    /// </summary>
    private string ReplaceString(string strCell, string oldValue,
      string newValue, int index, StringComparison comparison) {
      string strNew = strCell;
      while (index != -1) {
        strNew = strNew.Remove(index, oldValue.Length);
        strNew = strNew.Insert(index, newValue);
        index = strNew.IndexOf(oldValue, index + newValue.Length, comparison);
      }

      return strNew;
    }

    /// <summary>
    /// Walks from the current row down to the last real row. In each row with a match, it makes the
    /// cell current, opens the editor, replaces all occurrences, cuts the text to MaxLength and
    /// commits with EndEdit. Returns Find if any row changed.
    /// </summary>
    public FindReplaceResult ReplaceAllImp(string findBody, 
        string replaceString, StringComparison comparison, bool isSearchDown) {

      FindReplaceResult res = FindReplaceResult.NotFind;

      if (this.CurrentCell == null || findBody == null || replaceString == null) return FindReplaceResult.Exception;
      int columnIndex = this.CurrentCell.ColumnIndex;

      if (this.IsGridReadOnly || this.Columns[columnIndex].ReadOnly) 
        return FindReplaceResult.ReadOnly;

      int rowIndex = this.CurrentCell.RowIndex;
      int rowCount = this.AllowUserToAddRows ?
        this.Rows.Count - 1 :
        this.Rows.Count;
      
      for(int j = rowIndex; j < rowCount; j++) {
        int formatFoundStartPosition = CellFindString(columnIndex,
                        j, findBody, comparison, true);

        if (formatFoundStartPosition != -1) {
          if (this.CurrentCell == null) return res;
          if (j != this.CurrentCell.RowIndex) {
            // Passing false for forceDisplay means the grid is not scrolled to each changed row.
            if (!SetCurrentCellAndKeepSelection(columnIndex, j, false))
              return FindReplaceResult.Exception;
          }
          if (!this.IsCurrentCellInEditMode) this.BeginEdit(false);

          DataGridViewTextBoxEditingControl editingControlAsTextBox =
                  this.EditingControl as
                  DataGridViewTextBoxEditingControl;

          if (editingControlAsTextBox != null) {
            string oldValue = editingControlAsTextBox.Text;
            string strFinal = ReplaceString(oldValue, findBody, replaceString,
              formatFoundStartPosition, comparison);
            if (strFinal.Length > editingControlAsTextBox.MaxLength)
              strFinal = strFinal.Substring(0, editingControlAsTextBox.MaxLength);
            editingControlAsTextBox.Text = strFinal;
          }

          this.EndEdit();
          res = FindReplaceResult.Find;
        }
      }

      return res;
    }

    /// <summary>
    /// Entry point for replace-all, with the same flag and exception handling as FindNext.
    /// </summary>
    public FindReplaceResult ReplaceAll(string findBody, string replaceString,
      StringComparison comparison, bool isSearchDown) {

      this.isInFindReplaceEdit = true;
      FindReplaceResult res = FindReplaceResult.NotFind;
      try {
        res = ReplaceAllImp(findBody, replaceString, comparison, isSearchDown);
      } catch (Exception) { } 
      finally {
        this.isInFindReplaceEdit = false;
      }
      return res;
    }


    #endregion

    #region Edit menu-------------------------------------
    /// <summary>
    /// Copies the selected cells with GetClipboardContent. The true argument keeps the data on the
    /// clipboard after the application exits.
    /// </summary>
    public void OnEditCopy() {
      if (this.GetCellCount(DataGridViewElementStates.Selected) > 0) {
        try {
          // Add the selection to the clipboard.
          Clipboard.SetDataObject(this.GetClipboardContent(), true);
        } catch (Exception) {
          // Copy to clipboard can fail if another application
          // is holding the clipboard for too long a time.
        }
      }
    }

    /// <summary>
    /// Copies the selection, then clears only the current cell by putting it into edit mode with
    /// empty text; the change is committed when the edit ends. Cells not edited with a textbox are
    /// left alone.
    /// </summary>
    public void OnEditCut() {
      if (this.CurrentCell == null) return;

      if (!this.CurrentCell.EditType.Equals(typeof(DataGridViewTextBoxEditingControl))
        && !this.CurrentCell.EditType.IsSubclassOf(typeof(DataGridViewTextBoxEditingControl))
        ) return;

      if (this.GetCellCount(DataGridViewElementStates.Selected) > 0) {
        try {
          // Add the selection to the clipboard.
          Clipboard.SetDataObject(this.GetClipboardContent(), true);
        } catch (Exception) {
          // Copy to clipboard can fail if another application
          // is holding the clipboard for too long a time.
        }
      }

      this.BeginEdit(false);

      DataGridViewTextBoxEditingControl editingControlAsTextBox =
        this.EditingControl as DataGridViewTextBoxEditingControl;

      if (editingControlAsTextBox != null) {
        editingControlAsTextBox.Text = string.Empty;
        editingControlAsTextBox.Focus();
      }
    }

    public void OnEditPaste() {
      if (this.CurrentCell == null) return;

      if (!this.CurrentCell.EditType.Equals(typeof(DataGridViewTextBoxEditingControl))
        && !this.CurrentCell.EditType.IsSubclassOf(typeof(DataGridViewTextBoxEditingControl))
        ) return;

      // Paste works on a single cell only. Any selected row or column, or more than one selected
      // cell, cancels it.
      if(this.SelectedRows.Count != 0
        || this.SelectedColumns.Count != 0
        || this.SelectedCells.Count >1
        ) return;

      this.BeginEdit(false);

      DataGridViewTextBoxEditingControl editingControlAsTextBox =
        this.EditingControl as DataGridViewTextBoxEditingControl;

      if (editingControlAsTextBox != null) {
        string s;

        // Unicode text is preferred over ANSI text, and other clipboard formats count as empty.
        // Empty text leaves the editor open but unchanged.
        if (Clipboard.ContainsText(TextDataFormat.UnicodeText)) {
          s = Clipboard.GetText(TextDataFormat.UnicodeText);
        } else if (Clipboard.ContainsText(TextDataFormat.Text)) {
          s = Clipboard.GetText(TextDataFormat.Text);
        } else {
          s = string.Empty;
        }

        if (s != null && s.Length != 0) {
          // Text longer than the editor's MaxLength is cut; for a column made by AddColumn that
          // limit comes from ColumnInfo.MaxEditLength through MaxInputLength.
          if (s.Length > editingControlAsTextBox.MaxLength)
            s = s.Substring(0, editingControlAsTextBox.MaxLength);
          editingControlAsTextBox.Text = s;
          editingControlAsTextBox.Focus();
        }
      }
    }

    public void OnEditClear() {
      if (this.CurrentCell == null) return;

      if (!this.CurrentCell.EditType.Equals(typeof(DataGridViewTextBoxEditingControl))
        && !this.CurrentCell.EditType.IsSubclassOf(typeof(DataGridViewTextBoxEditingControl))
        ) return;

      this.BeginEdit(false);

      DataGridViewTextBoxEditingControl editingControlAsTextBox =
        this.EditingControl as
        DataGridViewTextBoxEditingControl;

      if (editingControlAsTextBox != null) {
        editingControlAsTextBox.Text = string.Empty;
        editingControlAsTextBox.Focus();
      }
    }

    /// <summary>
    /// BeginEdit(true) selects all of the cell's text, unlike the other Edit commands, which clear
    /// or replace it.
    /// </summary>
    public void OnEditEdit() {
      if (this.CurrentCell == null) return;

      if (!this.CurrentCell.EditType.Equals(typeof(DataGridViewTextBoxEditingControl))
        && !this.CurrentCell.EditType.IsSubclassOf(typeof(DataGridViewTextBoxEditingControl))
        ) return;

      this.BeginEdit(true);
    }
    #endregion

    #region freeze menu-------------------------------
    /// <summary>
    /// Remembers the columns OnFreezeColumns froze, so OnUnFreezeColumns can unfreeze them and put
    /// them back.
    /// </summary>
    private List<DataGridViewColumn> frozenColumns = 
      new List<DataGridViewColumn>();

    /// <summary>
    /// Moves the selected columns, in the order given by ColumnDisplayIndexComparer, to display
    /// positions 0, 1, 2 and so on, and freezes each one, so they form a block at the leading edge.
    /// Any previously remembered list is discarded first.
    /// </summary>
    public void OnFreezeColumns() {
      this.frozenColumns.Clear();

      foreach (DataGridViewColumn col in this.SelectedColumns) {
        this.frozenColumns.Add(col);
      }

      ColumnDisplayIndexComparer cmp = new ColumnDisplayIndexComparer();
      frozenColumns.Sort(cmp);
      for (int i = 0; i < frozenColumns.Count; i++) {
        frozenColumns[i].DisplayIndex = i;
        frozenColumns[i].Frozen = true;
      }
    }
    /// <summary>
    /// Unfreezes the remembered columns and orders them with ColumnIndexComparer. It then sets each
    /// one's DisplayIndex back to its model Index, walking the list from end to start. The list is
    /// emptied afterwards, so a second call does nothing.
    /// </summary>
    public void OnUnFreezeColumns() {
      for (int i = 0; i < frozenColumns.Count; i++) {
        frozenColumns[i].Frozen = false;
      }

      ColumnIndexComparer cmp = new ColumnIndexComparer();
      frozenColumns.Sort(cmp);
      for (int i = frozenColumns.Count - 1; i >= 0; i--) {
        frozenColumns[i].DisplayIndex = frozenColumns[i].Index;
      }
      frozenColumns.Clear();
    }
    /// <summary>
    /// Returns true as soon as one column has Visible set to false.
    /// </summary>
    public bool AreAnyColumnsHidden() {
      bool anyColumnsHidden = false;
      foreach (Object obj in this.Columns) {
        if (!((DataGridViewColumn)obj).Visible) {
          anyColumnsHidden = true;
          break;
        }
      }
      return anyColumnsHidden;
    }

    /// <summary>
    /// Freezing is allowed only when no column is frozen yet, at least one column is selected, and
    /// the selected columns sit next to each other in display order once hidden and frozen columns
    /// are skipped. Example: selected display positions 2 and 4 with the column at 3 hidden pass,
    /// because NextVisableUnfrozenColumn of the column at 2 is the column at 4. With a visible
    /// column at 3 they fail.
    /// </summary>
    public bool CanFreezeCols() {
      bool canFreezeCols = false;
      List<int> displayIndexList;

      foreach (Object obj in this.Columns) {
        if (((DataGridViewColumn)obj).Frozen) {
          return canFreezeCols;
        }
      }

      displayIndexList = new List<int>();
      foreach (DataGridViewColumn col in this.SelectedColumns) {
        displayIndexList.Add(col.DisplayIndex);
      }
      displayIndexList.Sort();
      if (displayIndexList.Count == 0) {
        return canFreezeCols;
      }
      bool isFirstCol = true;
      int prev_index = 0;
      for (int i = 0; i < displayIndexList.Count; i++) {
        int index = displayIndexList[i];
        if (isFirstCol) {
          prev_index = index;
          isFirstCol = false;
        } else {
          int colIndex_index =
            this.NextVisableUnfrozenColumn(
            this.FromDispIndex(prev_index));
          int colIndex_Next =
            this.FromDispIndex(index);
          if (colIndex_index != colIndex_Next) {
            return canFreezeCols;
          } else {
            prev_index = index;
          }
        }
      }

      return true;
    }

    /// <summary>
    /// Unfreezing is offered when any column is frozen, whether or not OnFreezeColumns froze it.
    /// </summary>
    public bool CanUnfreezeCols() {
      bool canUnfreezeCols = false;
      foreach (Object obj in this.Columns) {
        if (((DataGridViewColumn)obj).Frozen) {
          canUnfreezeCols = true;
          break;
        }
      }
      return canUnfreezeCols;
    }
    #endregion

    #region mouse messages---------------
    /// <summary>
    /// Set on mouse-down when the single selected column's header is pressed again without Ctrl or
    /// Shift. While it is set, the grid runs in CellSelect mode with that column kept selected, and
    /// OnMouseUp restores column selection.
    /// </summary>
    private bool isInColumnReorderMode = false;
    private int indexOfColumnReordering = -1;

    /// <summary>
    /// A left press chooses the selection mode from the area hit: cells give CellSelect, row
    /// headers and the top-left header give RowHeaderSelect, and column headers give
    /// ColumnHeaderSelect on the first press. The mode is switched before base.OnMouseDown, so the
    /// base class handles the press under the new mode.
    /// </summary>
    protected override void OnMouseDown(MouseEventArgs e) {
      DataGridViewCell curCell = this.CurrentCell;

      if (e.Button == MouseButtons.Left) {
        DataGridView.HitTestInfo info = this.HitTest(e.X, e.Y);

        switch (info.Type) {
          case DataGridViewHitTestType.Cell://Selection Mode changed
            this.SetSelectionMode(DataGridViewSelectionMode.CellSelect);
            break;
          case DataGridViewHitTestType.ColumnHeader:
            if (this.SelectionMode != DataGridViewSelectionMode.ColumnHeaderSelect) {
              this.SetSelectionMode(DataGridViewSelectionMode.ColumnHeaderSelect);
            } else {
              int colIndex = info.ColumnIndex;
              if (colIndex >= 0 && colIndex < this.ColumnCount 
                  && this.SelectedColumns.Count == 1
                  && this.Columns[colIndex].Selected
                  && !((Control.ModifierKeys & Keys.Control) == Keys.Control)
                  && !((Control.ModifierKeys & Keys.Shift) == Keys.Shift)
                  ) {
                this.isInColumnReorderMode = true;
                this.indexOfColumnReordering = colIndex;
                this.SelectionMode = DataGridViewSelectionMode.CellSelect;
                this.SetSelectedColumnCore(colIndex, true);
              }
            }
            break;
          case DataGridViewHitTestType.RowHeader:
            this.SetSelectionMode(DataGridViewSelectionMode.RowHeaderSelect);
            break;
          case DataGridViewHitTestType.TopLeftHeader:
            this.SetSelectionMode(DataGridViewSelectionMode.RowHeaderSelect);
            break;
          default:
            break;
        }
      }

      base.OnMouseDown(e);
      
      // In column selection or reorder mode a press must not move the current cell. If the base
      // class moved it, it is put back without validation, without an anchor change and without
      // click handling.
      if (this.SelectionMode == DataGridViewSelectionMode.ColumnHeaderSelect 
        || this.isInColumnReorderMode){
        if (curCell != null && curCell != this.CurrentCell) {
          //cancel the changes of currentcell when mouse is down
          SetCurrentCellAddressCore(curCell.ColumnIndex, curCell.RowIndex,
            false, false, false);
        }
      }
    }

    /// <summary>
    /// A right-click with no other button held selects the column or row under the pointer if
    /// nothing of that kind is selected yet. It also moves the current cell there while keeping the
    /// selection. On a row header, the current cell goes to the leftmost visible column; with no
    /// visible column the click is not passed to the base class.
    /// </summary>
    protected override void OnMouseClick(MouseEventArgs e) {
      if (e.Button == System.Windows.Forms.MouseButtons.Right) {
        if (Control.MouseButtons == MouseButtons.None
            || Control.MouseButtons == MouseButtons.Right) {

          DataGridView.HitTestInfo info = this.HitTest(e.X, e.Y);

          switch (info.Type) {
            case DataGridViewHitTestType.ColumnHeader:
              if (this.SelectionMode != DataGridViewSelectionMode.ColumnHeaderSelect) {
                this.SelectionMode = DataGridViewSelectionMode.ColumnHeaderSelect;
              }
              
              if (this.SelectedColumns.Count == 0) {
                this.Columns[info.ColumnIndex].Selected = true;
              }
              
              break;
            case DataGridViewHitTestType.Cell:
              if (!SetCurrentCellAndKeepSelection(info.ColumnIndex,
                    info.RowIndex, true)) return;
              break;
            case DataGridViewHitTestType.RowHeader:
              if (this.SelectionMode != DataGridViewSelectionMode.RowHeaderSelect) {
                this.SelectionMode = DataGridViewSelectionMode.RowHeaderSelect;
              }
              if (this.SelectedRows.Count == 0) {
                    this.Rows[info.RowIndex].Selected = true;
              }
              int visibleColIndex = this.FirstVisibleColumn;
              if (visibleColIndex == -1) return;
                if (!SetCurrentCellAndKeepSelection(visibleColIndex,
                  info.RowIndex, true)) return;
              break;
          }
        }
      }

      base.OnMouseClick(e);
    }

    /// <summary>
    /// The current cell is captured before base.OnMouseMove so that a move caused by drag-selecting
    /// in column or reorder mode can be undone, as in OnMouseDown. Dragging with the left button
    /// raises BlankAreaNeedRedrawed on every move.
    /// </summary>
    protected override void OnMouseMove(MouseEventArgs e) {
      DataGridViewCell curCell = this.CurrentCell;

      base.OnMouseMove(e);

      if (this.SelectionMode == DataGridViewSelectionMode.ColumnHeaderSelect
        || this.isInColumnReorderMode) {
        if (curCell != null && curCell != this.CurrentCell) {
          //cancel the changes of currentcell when mouse is down
          SetCurrentCellAddressCore(curCell.ColumnIndex, curCell.RowIndex,
            false, false, false);
        }
      }

      if ((Control.MouseButtons & MouseButtons.Left) == MouseButtons.Left) {
        this.OnBlankAreaNeedRedrawed();
      }
    }

    /// <summary>
    /// Ends column reorder mode by returning to ColumnHeaderSelect and reselecting the column if
    /// its index is still in range. Then it delivers the row selection change that
    /// OnSelectionChanged held back during the drag.
    /// </summary>
    protected override void OnMouseUp(MouseEventArgs e) {
      base.OnMouseUp(e);

      if (this.isInColumnReorderMode) {
        this.isInColumnReorderMode = false;
        this.SelectionMode = DataGridViewSelectionMode.ColumnHeaderSelect;
        if (this.indexOfColumnReordering >= 0
          && this.indexOfColumnReordering < this.ColumnCount)
          this.Columns[this.indexOfColumnReordering].Selected = true;
        this.indexOfColumnReordering = -1;
      }

      if (this.isInRowSelection) {
        if (this.SelectionMode == DataGridViewSelectionMode.RowHeaderSelect) {
          this.OnRowSelectionChanged(new EventArgs());
        }
        this.isInRowSelection = false;
      }

      if (e.Button == MouseButtons.Left) {
        this.OnBlankAreaNeedRedrawed();
      } 
    }
    #endregion

    #region changes in selection------------------
    /// <summary>
    /// In row selection mode, a change made while the left button is down only sets
    /// isInRowSelection, and OnMouseUp then raises RowSelectionChanged once for the whole drag.
    /// Changes made without the left button held are reported at once.
    /// </summary>
    protected override void OnSelectionChanged(EventArgs e) {
      base.OnSelectionChanged(e);

      if (this.SelectionMode == DataGridViewSelectionMode.RowHeaderSelect) {
        if ((Control.MouseButtons & MouseButtons.Left) == MouseButtons.Left) {
          this.isInRowSelection = true;
        } else {
          this.OnRowSelectionChanged(new System.EventArgs());
        }
      }

    }

    public event EventHandler RowSelectionChanged;

    /// <summary>
    /// Lock count for RowSelectionChanged. Disabling adds one, enabling subtracts one, and the
    /// event is raised only when the count is exactly zero, so calls must be paired and may nest.
    /// </summary>
    private int cbRSCLocks = 0;

    public int EnableRowSelectionChangedEvent(bool enabled) {
      #region EnableRowSelectionChanged------------------
      if (enabled) {
        cbRSCLocks--;
      } else {
        cbRSCLocks++;
      }

      return cbRSCLocks;
      #endregion
    }

    /// <summary>
    /// Keeps a handler that changes the selection from raising RowSelectionChanged again while it
    /// runs. Exceptions from handlers are swallowed.
    /// </summary>
    private bool isHandlingRowSelectionChanged = false;
    public void OnRowSelectionChanged(EventArgs e) {
      if (cbRSCLocks != 0) return;
      
      if (!isHandlingRowSelectionChanged) {
        isHandlingRowSelectionChanged = true;
        try {
          if(RowSelectionChanged != null && e != null) {
            RowSelectionChanged(this, e);
          }
        }
        catch (Exception) { }
        finally {
          isHandlingRowSelectionChanged = false;
        }
      }
    }
    #endregion

    #region others------------------------------------
    /// <summary>
    /// Runs the row validation hooks for the current cell's row on demand: OnRowValidating first,
    /// then OnRowValidated only if no handler set Cancel. Returns false when cancelled, and true
    /// when valid or when there is no current cell.
    /// </summary>
    public bool ValidateCurrentRow() {

      DataGridViewCell cell = this.CurrentCell;
      if (cell != null) {
        DataGridViewCellCancelEventArgs dvce = new DataGridViewCellCancelEventArgs(cell.ColumnIndex, cell.RowIndex);
        OnRowValidating(dvce);

        if (!dvce.Cancel) {
          DataGridViewCellEventArgs dve = 
            new DataGridViewCellEventArgs(cell.ColumnIndex, cell.RowIndex);
          OnRowValidated(dve);
        }

        return !dvce.Cancel;
      }
      return true;
    }


    /// <summary>
    /// Linear scan from a display position to the model column index. A position outside
    /// 0..ColumnCount-1, or one no column holds, gives -1.
    /// </summary>
    public int FromDispIndex(int dispIndex) {
      if (dispIndex < 0 || dispIndex >= this.ColumnCount) return -1;

      int index = -1;
      foreach (DataGridViewColumn col in this.Columns) {
        if (col.DisplayIndex == dispIndex) {
          index = col.Index;
          break;
        }
      }

      return index;
    }

    /// <summary>
    /// Scrolls vertically by the least amount. A row above the view becomes the first displayed
    /// row, and a row below becomes the last fully displayed one. Example: rows 10 to 14 shown
    /// (count 5) and target 20 give a first row of 20 - 5 + 1 = 16. This assumes the same number of
    /// rows still fit after scrolling.
    /// </summary>
    public void DisplayRow(int rowIndex) {
      #region DisplayRow()-----
      if (rowIndex < 0 || rowIndex >= base.RowCount) return;
      if (this.FirstDisplayedScrollingRowIndex < 0) return;

      int displayedRowCount = this.DisplayedRowCount(false);
      if (rowIndex >= this.FirstDisplayedScrollingRowIndex
        && rowIndex < this.FirstDisplayedScrollingRowIndex + displayedRowCount) return;

      if (rowIndex < this.FirstDisplayedScrollingRowIndex) {
        this.FirstDisplayedScrollingRowIndex = rowIndex;
        return;
      } 
      
      int firstIndex = rowIndex - displayedRowCount + 1;
      if (firstIndex < 0) firstIndex = 0;
      this.FirstDisplayedScrollingRowIndex = firstIndex;
      #endregion
    }

    /// <summary>
    /// Scrolls horizontally just far enough to show a visible, unfrozen column completely. A column
    /// whose displayed width already equals its full width is left alone. Otherwise the offset is
    /// found by walking visible unfrozen columns from the first displayed one toward the target,
    /// adding or subtracting widths and dividers.
    /// </summary>
    public void DisplayColumn(int columnIndex) {
      if (columnIndex < 0 || columnIndex >= this.ColumnCount) return;
      if (!this.Columns[columnIndex].Visible
          || this.Columns[columnIndex].Frozen) return;
      
      if (this.FirstDisplayedScrollingColumnIndex < 0) return;

      int width = this.AvailDispWidth;
      if (width <= 0) return;

      int colX = this.GetColumnDisplayRectangle(columnIndex, true).Width;
      if (colX == this.Columns[columnIndex].Width) return;

      // The first displayed column may be cut off on the left; removing its hidden width from the
      // offset aligns it with the left edge.
      if (columnIndex == this.FirstDisplayedScrollingColumnIndex) {
        int pos = this.HorizontalScrollingOffset -
          this.FirstDisplayedScrollingColumnHiddenWidth;
        this.HorizontalScrollingOffset = pos >= 0 ? pos : 0;

        return;
      }

      int start = this.FirstDisplayedScrollingColumnIndex;

      // Target to the left: start from the offset of the first displayed column's left edge.
      // Subtract each earlier column's width and divider until the target is reached, so the
      // target then starts at the left edge. Running out of columns leaves the offset unchanged.
      if (this.Columns[columnIndex].DisplayIndex
        < this.Columns[start].DisplayIndex
        ) {
        int pos = this.HorizontalScrollingOffset -
          this.FirstDisplayedScrollingColumnHiddenWidth;

        bool findBegin = false;
        do {
          start = this.PrevVisableUnfrozenColumn(start);
          if (start < 0) {
            findBegin = true;
            break;
          }
          pos -= this.Columns[start].Width + this.Columns[start].DividerWidth;
        } while (start != columnIndex);

        if (findBegin) return;

        this.HorizontalScrollingOffset = pos >= 0 ? pos : 0;
      } else if (this.Columns[columnIndex].DisplayIndex
        > this.Columns[start].DisplayIndex
        ) {
        // Target to the right: accumulate the offset of the target's left edge. If the target is
        // narrower than the available width, pull back so its right edge meets the right edge of
        // the view. Example: offset 0, first column 100 plus divider 1, an 80-wide column plus
        // divider between, target 120 plus divider 1, available 200: pos = 101 + 81 = 182, then
        // 182 - (200 - 121) = 103.
        int pos = this.HorizontalScrollingOffset;
        pos += this.Columns[start].Width + this.Columns[start].DividerWidth -
          this.FirstDisplayedScrollingColumnHiddenWidth;

        bool findEnd = false;
        do {
          start = this.NextVisableUnfrozenColumn(start);
          if (start < 0) {
            findEnd = true;
            break;
          }
          if (start == columnIndex) {
            break;
          } else {
            pos += this.Columns[start].Width;
            // No divider is counted after the column at the last display index, as in
            // AvailDispWidth and RequestedDispWidth.
            if (this.Columns[start].DisplayIndex < this.ColumnCount - 1) {
              pos += this.Columns[start].DividerWidth;
            }
          }
        } while (true);

        if (findEnd) return;

        int colWidth = this.Columns[columnIndex].Width;
        if (this.Columns[columnIndex].DisplayIndex < this.ColumnCount - 1) {
          colWidth += this.Columns[start].DividerWidth;
        }

        if (colWidth >= width) {
          this.HorizontalScrollingOffset = pos >= 0 ? pos : 0;
        } else {
          pos -= width - colWidth;
          this.HorizontalScrollingOffset = pos >= 0 ? pos : 0;
        }
      }
    }

    /// <summary>
    /// Layout is suspended so the horizontal and vertical scroll changes are applied together.
    /// Cells that are not Visible are not scrolled to.
    /// </summary>
    public void DisplayCell(int columnIndex, int rowIndex) {
      if (columnIndex < 0 || columnIndex >= this.ColumnCount
          || rowIndex < 0 || rowIndex >= this.RowCount) return;
      if (!this[columnIndex, rowIndex].Visible) return;

      this.SuspendLayout();
      DisplayColumn(columnIndex);
      DisplayRow(rowIndex);
      this.ResumeLayout();
    }

    public void DisplayCurrentCell() {
      if (this.CurrentCell != null) {
        DisplayCell(this.CurrentCell.ColumnIndex, this.CurrentCell.RowIndex);
      }
    }
    public bool GetCurrentCell(out int columnIndex, out int rowIndex) {
      columnIndex = -1;
      rowIndex = -1;

      DataGridViewCell curCell = this.CurrentCell;
      if (curCell != null) {
        columnIndex = curCell.ColumnIndex;
        rowIndex = curCell.RowIndex;

        return true;
      }

      return false;
    }

    /// <summary>
    /// Assigning CurrentCell goes through the normal DataGridView path, which can throw when the
    /// change cannot be committed; that case returns false. When the cell is already current,
    /// forceDisplay only scrolls it into view.
    /// </summary>
    public bool SetCurrentCell(int columnIndex, int rowIndex,
        bool forceDisplay) {
      bool success = false;

      if (columnIndex < 0 || columnIndex >= this.ColumnCount)
        return success;
      if (rowIndex < 0 || rowIndex >= this.RowCount)
        return success;

      try {
        DataGridViewCell newCell = this[columnIndex, rowIndex];
        if (this.CurrentCell != newCell) {
          this.CurrentCell = newCell;
        } else if (forceDisplay) {
          DisplayCell(columnIndex, rowIndex);
        }
        success = true;
      } catch (Exception) {
        success = false;
      }

      return success;
    }

    /// <summary>
    /// Moves the current cell through SetCurrentCellAddressCore, with validation but without
    /// resetting the selection anchor, rather than through the CurrentCell setter. If afterwards no
    /// rows or columns and at most one cell are selected, that lone selection moves to the new
    /// current cell.
    /// </summary>
    public bool SetCurrentCellAndKeepSelection(int columnIndex, int rowIndex,
        bool forceDisplay) {
      bool success = false;

      if (columnIndex < 0 || columnIndex >= this.ColumnCount)
        return success;
      if (rowIndex < 0 || rowIndex >= this.RowCount)
        return success;

      if (this[columnIndex, rowIndex] == this.CurrentCell) {
        success = true;
      } else {
        try {
          success = SetCurrentCellAddressCore(columnIndex,
            rowIndex, false, true, false);
        } catch (Exception) {
          success = false;
        }
      }

      if (success) {
        if (forceDisplay) {
          DisplayCurrentCell();
        }

        if (this.SelectedColumns.Count <= 0
          && this.SelectedRows.Count <= 0
          && this.SelectedCells.Count <= 1) {

          if (this.SelectedCells.Count == 1) {
            this.SelectedCells[0].Selected = false;
          }
          if (this.CurrentCell != null)
            this.CurrentCell.Selected = true;
        }

      }

      return success;
    }

    /// <summary>
    /// Model index of the visible column with the smallest display index, or -1 when every column
    /// is hidden.
    /// </summary>
    public int FirstVisibleColumn {
      get {
        DataGridViewColumn minCol = null;

        foreach (DataGridViewColumn col in this.Columns) {
          if (col.Visible) {
            if (minCol == null) {
              minCol = col;
            } else if (col.DisplayIndex < minCol.DisplayIndex) {
              minCol = col;
            }
          }
        }

        if (minCol != null) {
          return minCol.Index;
        }

        return -1;
      }
    }

    public void SetSelectionMode(DataGridViewSelectionMode m) {
      if (this.SelectionMode != m) {
        this.SelectionMode = m;
      }
    }

    /// <summary>
    /// Autosizes row 0 to its content. If that changes its height, the height is copied into
    /// RowTemplate and all rows are recreated through ReloadAllRows so every row takes it. On
    /// failure the template and row 0 heights are put back. Returns false when there are no rows or
    /// no template.
    /// </summary>
    public bool ResizeAllRows() {
      if (this.RowCount <= 0) return false;
      DataGridViewRow template = this.RowTemplate;
      if (template == null) return false;

      int oldHeight = this.Rows[0].Height;
      this.AutoResizeRow(0);
      if (oldHeight != this.Rows[0].Height) {
        int oldHeightTpl = template.Height;
        template.Height = this.Rows[0].Height;
        bool success = this.ReloadAllRows();
        if (!success) {
          template.Height = oldHeightTpl;
          this.Rows[0].Height = oldHeight;
        }

        return success;
      }

      return true;
    }
    /// <summary>
    /// Sets header padding equal to the difference between row 0's height and the header height
    /// without its current padding, split between top and bottom. Example: a header of 22 with no
    /// padding and rows of 31 give top 4 and bottom 5. Rows no taller than the unpadded header
    /// remove the padding.
    /// </summary>
    public void SetColumnHeadersHeight() {
      #region SetRowAndColumnHeader()
      if (this.RowCount <= 0) return;
      if (!this.ColumnHeadersVisible) return;

      DataGridViewCellStyle style = this.ColumnHeadersDefaultCellStyle;
      if (style != null) {
        int height = this.Rows[0].Height;
        int cluheight = this.ColumnHeadersHeight;
        Padding pad = style.Padding;

        cluheight -= pad.Top + pad.Bottom;
        if (height <= cluheight) {
          pad.Top = pad.Bottom = 0;
        } else {
          pad.Top = (height - cluheight) / 2;
          pad.Bottom = height - cluheight - pad.Top;
        }
        style.Padding = pad;
      }
      #endregion
    }
    public void SetRowHeadersWidth() {
      if (!this.RowHeadersVisible) return;

      int height = 0;
      if (this.RowCount > 0) {
        height = this.Rows[0].Height;
      } else {
        height = this.ColumnHeadersHeight;
      }

      // The width is 1.4 times row 0's height, or the header height when there are no rows.
      // Convert.ToInt32 rounds, so 20 gives 28 and 21 gives 29.
      int rlw = Convert.ToInt32(height * 1.4f);

      this.RowHeadersWidth = rlw;
    }

    /// <summary>
    /// Prevents nested reloads, for example from handlers of events raised during the rebuild.
    /// </summary>
    private bool isRowsReloading = false;

    /// <summary>
    /// Rebuilds every row at the template height while keeping the row count, first displayed row,
    /// current cell and marked rows. The current cell is cleared first; if that throws, nothing
    /// changes and false is returned. Scroll bar handlers are detached during the clear and
    /// recreation so the rebuild raises no per-row range events. InitScrollBars reattaches them and
    /// raises one range change.
    /// </summary>
    public bool ReloadAllRows() {
      if (this.isRowsReloading) return false;
      this.isRowsReloading = true;

      int columnIndex, rowIndex;
      this.GetCurrentCell(out columnIndex, out rowIndex);
      try {
        this.CurrentCell = null;
      } catch (Exception) {
        this.isRowsReloading = false;
        return false;
      }

      int rowCount = this.RowCount;
      if (rowCount > 0) {
        int firstDisplayedScrollingRowIndex = this.FirstDisplayedScrollingRowIndex;

        // Marked rows are held as row objects, which Rows.Clear discards, so they are saved as
        // indexes and marked again afterwards. Modified rows are stored as indexes already.
        int[] markRows = null;
        SaveAllMarkedRows(out markRows);

        #region reload rows
        if (this.IsScrollBarsInit) {
          this.TermScrollBars();
        }

        this.Rows.Clear();

        // Setting RowCount creates the rows from RowTemplate, so they take its height.
        this.RowCount = rowCount;

        #endregion

        this.InitScrollBars();

        if (firstDisplayedScrollingRowIndex >= 0) {
          this.FirstDisplayedScrollingRowIndex = firstDisplayedScrollingRowIndex;
        }
        
        this.OnVScrollBarRangeChanged();

        // The current cell is restored without touching the selection and without scrolling. Saved
        // indexes of -1 fail its range checks.
        SetCurrentCellAndKeepSelection(columnIndex, rowIndex, false);

        RestoreAllMarkedRows(markRows);

      }

      this.isRowsReloading = false;
      return true;
    }

    /// <summary>
    /// Sizes rows from content. It creates a single row, autosizes it and stores its height in
    /// RowTemplate. Then it clears the rows and creates the requested count, plus one for the new
    /// row when appending is on. Returns false for a negative count, a total of zero rows, or a
    /// RowCount the grid rejects.
    /// </summary>
    public bool LoadAllRows(int recCount) {
      #region LoadAllRows(Rows)-----------
      if (recCount < 0) return false;

      int count = this.AllowUserToAddRows ?
        recCount + 1 :
        recCount;

      if (count <= 0) return false;
      
      this.RowCount = 1;

      this.AutoResizeRow(0);

      int rowHeight = this.Rows[0].Height;
      DataGridViewRow rowTemplate = this.RowTemplate;
      if (rowTemplate != null) {
        rowTemplate.Height = rowHeight;
      }
      
      this.Rows.Clear();
      try {
        this.RowCount = count;
      } catch (Exception) {
        return false;
      }
      #endregion

      return true;
    }
    /// <summary>
    /// Like LoadAllRows without the height measurement. For example, recCount 5 with appending on
    /// sets RowCount to 6.
    /// </summary>
    public bool SetRowCount(int recCount) {
      if (recCount < 0) return false;

      int count = this.AllowUserToAddRows ?
        recCount + 1 :
        recCount;

      if (count <= 0) return false;

      try {
        this.RowCount = count;
      }
      catch(Exception) {
        return false;
      }

      return true;
    }

    public void MoveFirst() {
      if (this.RowCount <= 0) return;
      MoveTo(0);
      return;
    }
    /// <summary>
    /// With appending on, the last row reached here is the new row.
    /// </summary>
    public void MoveLast() {
      if (this.RowCount <= 0) return;
      MoveTo(this.RowCount - 1);
      return;
    }
    /// <summary>
    /// With no current cell, the previous and next commands go to row 0. MoveTo clamps, so moving
    /// past either end stays on the first or last row.
    /// </summary>
    public void MovePrev() {
      if (this.RowCount <= 0) return;

      int oldRowIndex = -1;
      if (this.CurrentCell != null) {
        oldRowIndex = this.CurrentCell.RowIndex;
      }
      int rowIndex = oldRowIndex == -1 ? 0 : oldRowIndex - 1;
      MoveTo(rowIndex);
    }
    public void MoveNext() {
      if (this.RowCount <= 0) return;

      int oldRowIndex = -1;
      if (this.CurrentCell != null) {
        oldRowIndex = this.CurrentCell.RowIndex;
      }

      int rowIndex = oldRowIndex == -1 ? 0 : oldRowIndex + 1;

      MoveTo(rowIndex);

    }

    /// <summary>
    /// Keeps the current column, or column 0 when there is no current cell, so at least one column
    /// must exist. Moving to the row that is already current only scrolls it into view.
    /// </summary>
    public void MoveTo(int rowIndex) {
      if (this.RowCount <= 0) return;

      if (rowIndex < 0) rowIndex = 0;
      if (rowIndex >= this.RowCount) rowIndex = this.RowCount - 1;

      int oldRowIndex = -1;
      int columnIndex = 0;
      if (this.CurrentCell != null) {
        oldRowIndex = this.CurrentCell.RowIndex;
        columnIndex = this.CurrentCell.ColumnIndex;
      }

      if (oldRowIndex == rowIndex) {
        this.DisplayCurrentCell();
        return;
      }

      DataGridViewCell cell = this[columnIndex, rowIndex];
      if (cell != null) {
        this.CurrentCell = cell;
        this.DisplayCurrentCell();
      }
    }

    private Image modifiedImage = null;

    /// <summary>
    /// Marker drawn in the row headers of modified rows and in the top-left cell. A Bitmap is
    /// changed in place so that its top-left pixel colour becomes transparent. All visible row
    /// headers and the top-left cell are then repainted.
    /// </summary>
    public Image ModifiedImage {
      get {
        return this.modifiedImage;
      }
      set {
        if(this.modifiedImage == value) return;

        this.modifiedImage = value;

        if (this.modifiedImage is Bitmap) {
          Bitmap bmp = this.modifiedImage as Bitmap;
          if (bmp != null) {
            Color transparent = bmp.GetPixel(0, 0);
            bmp.MakeTransparent(transparent);
          }
        }

        InvalidateRowHeaders();
        this.InvalidateCell(-1, -1);
      }
    }

    /// <summary>
    /// Indexes of rows flagged as modified, stored boxed in an ArrayList; IndexOf compares them by
    /// value.
    /// </summary>
    private ArrayList modifiedRows = new ArrayList();

    public void ClearModifiedRows() {
      if (this.modifiedRows == null) return;

      this.modifiedRows.Clear();

      InvalidateRowHeaders();
    }

    /// <summary>
    /// Ignores out-of-range rows and duplicates, then repaints only that row's header.
    /// </summary>
    public void AddModifiedRow(int rowIndex) {
      if (this.modifiedRows == null) return;

      if (rowIndex < 0 || rowIndex >= this.RowCount) return;

      if (IsRowModified(rowIndex)) return;

      this.modifiedRows.Add(rowIndex);
      this.InvalidateCell(-1, rowIndex);
    }

    public void RemoveModifedRow(int rowIndex) {
      if (modifiedRows == null) return;

      if (rowIndex < 0 || rowIndex >= this.RowCount) return;

      int pos = this.modifiedRows.IndexOf(rowIndex);

      if (pos >= 0) {
        this.modifiedRows.RemoveAt(pos);
        this.InvalidateCell(-1, rowIndex);
      }
    }

    public bool IsRowModified(int rowIndex) {
      if (modifiedRows == null) return false;

      if (rowIndex < 0 || rowIndex >= this.RowCount) return false;

      int pos = this.modifiedRows.IndexOf(rowIndex);

      return pos >= 0;
    }

    /// <summary>
    /// Updates the stored indexes after rows are deleted: deleted rows lose their flag and later
    /// rows move up. Deleted indexes are handled from largest to smallest, so every comparison uses
    /// the original numbering. Example: modified {2,5,7} with {3,5} deleted: handling 5 turns 7
    /// into 6 and drops 5, then handling 3 turns 6 into 5, leaving {2,5}. Array.Sort reorders the
    /// caller's array in place.
    /// </summary>
    public void ChangeModifiedRows(int[] deletedRows) {
      if (deletedRows == null) return;
      if (this.modifiedRows == null) return;

      Array.Sort(deletedRows);

      for (int j = deletedRows.Length - 1; j >= 0; j--) {

        for (int i = 0; i < this.modifiedRows.Count; i++) {
          
          object oRow = this.modifiedRows[i];
          if (!(oRow is Int32)) continue;

          int rowNum = (int)oRow;
          if (rowNum > deletedRows[j]) {
            this.modifiedRows[i] = rowNum - 1;
          } else if (rowNum == deletedRows[j]) {
            this.modifiedRows.RemoveAt(i);
            i--;
          }
        }
      }

      InvalidateRowHeaders();
    }

    /// <summary>
    /// Repaints the row header of every displayed row, including rows only partly shown.
    /// </summary>
    public void InvalidateRowHeaders() {
      if (this.FirstDisplayedScrollingRowIndex < 0) return;

      int firstRow = this.FirstDisplayedScrollingRowIndex;
      int countRow = this.DisplayedRowCount(true);

      for (int i = 0; i < countRow; i++) {
        if (firstRow + i < this.RowCount) {
          this.InvalidateCell(-1, firstRow + i);
        }
      }
    }

    /// <summary>
    /// Whether the top-left header shows the modified marker; changing it repaints that cell.
    /// </summary>
    private bool gridHeaderModified = false;
    public bool GridHeaderModified {
      get {
        return this.gridHeaderModified;
      }
      set {
        if (gridHeaderModified != value) {
          this.gridHeaderModified = value;
          this.InvalidateCell(-1, -1);
        }
      }
    }

    /// <summary>
    /// Style applied as DefaultCellStyle to marked rows. Setting a new style applies it to every
    /// row already marked.
    /// </summary>
    private DataGridViewCellStyle markedRowStyle = null;
    public DataGridViewCellStyle MarkedRowStyle {
      get {
        return this.markedRowStyle;
      }
      set {
        if (this.markedRowStyle != value) {
          this.markedRowStyle = value;
          PopulateMarkedRowStyle();
        }
      }
    }

    /// <summary>
    /// Two lists kept in step. markedRows holds the row objects, and the same position in
    /// oldStyleOfMarkedRows holds that row's own style before marking, or null if it had none, so
    /// unmarking restores what was there.
    /// </summary>
    private ArrayList markedRows = new ArrayList();
    private ArrayList oldStyleOfMarkedRows = new ArrayList();

    /// <summary>
    /// Restores each marked row's previous style, then empties both lists.
    /// </summary>
    public void ClearMarkedRows() {
      if (this.markedRows == null || this.oldStyleOfMarkedRows == null)
        return;

      for (int i = 0; i < this.markedRows.Count; i++) {
        DataGridViewRow dgvr = this.markedRows[i] as DataGridViewRow;
        if (dgvr != null) {
          DataGridViewCellStyle dgvs =
            i < this.oldStyleOfMarkedRows.Count ?
            this.oldStyleOfMarkedRows[i] as
            DataGridViewCellStyle : null;

          dgvr.DefaultCellStyle = dgvs;
        }
      }

      this.markedRows.Clear();
      this.oldStyleOfMarkedRows.Clear();
    }

    private void PopulateMarkedRowStyle() {
      if (this.markedRows == null || this.oldStyleOfMarkedRows == null)
        return;

      for (int i = 0; i < this.markedRows.Count; i++) {
        DataGridViewRow dgvr = this.markedRows[i] as DataGridViewRow;
        if (dgvr != null) {
          dgvr.DefaultCellStyle = this.markedRowStyle;
        }
      }
    }

    /// <summary>
    /// Marks a real row, never the new row. It records the row and its own style, read only when
    /// HasDefaultCellStyle is true, then applies MarkedRowStyle.
    /// </summary>
    public void AddMarkedRow(int rowIndex) {
      if (this.markedRows == null || this.oldStyleOfMarkedRows == null)
        return;

      if (rowIndex < 0 || rowIndex >= this.RowCount) return;

      if (this.AllowUserToAddRows && rowIndex == this.RowCount - 1) return;

      DataGridViewRow dgvr = this.Rows[rowIndex];

      DataGridViewCellStyle dcs = null;
      if (dgvr.HasDefaultCellStyle) {
        dcs = dgvr.DefaultCellStyle;
      }

      this.markedRows.Add(dgvr);
      this.oldStyleOfMarkedRows.Add(dcs);

      dgvr.DefaultCellStyle = this.MarkedRowStyle;
    }

    /// <summary>
    /// Finds the row object in the list, restores its saved style and removes the pair from both
    /// lists.
    /// </summary>
    public void RemoveMarkedRow(int rowIndex) {
      if (this.markedRows == null || this.oldStyleOfMarkedRows == null)
        return;

      if (rowIndex < 0 || rowIndex >= this.RowCount) return;
      
      DataGridViewRow dgvr = this.Rows[rowIndex];
      int pos = this.markedRows.IndexOf(dgvr);
      if (pos >= 0) {
        DataGridViewCellStyle dcs =
          pos < this.oldStyleOfMarkedRows.Count ?
          this.oldStyleOfMarkedRows[pos] as
          DataGridViewCellStyle : null;
 
        dgvr.DefaultCellStyle = dcs;

        this.markedRows.RemoveAt(pos);
        this.oldStyleOfMarkedRows.RemoveAt(pos);
      }
    }

    /// <summary>
    /// Applies the same index shifting as ChangeModifiedRows to the marked rows' current indexes;
    /// deleted rows get -1. All marks are then cleared, which restores styles, and added again at
    /// the new indexes. Entries of -1 fail AddMarkedRow's range check and are dropped.
    /// </summary>
    public void ChangeMarkedRows(int[] deleteRows) {
      if (this.markedRows == null || this.oldStyleOfMarkedRows == null)
        return;
      if (this.markedRows.Count <= 0) return;

      int[] markedRow = new int[this.markedRows.Count];
      for (int i = 0; i < this.markedRows.Count; i++) {
        DataGridViewRow dgvr = this.markedRows[i] as DataGridViewRow;
        markedRow[i] = dgvr == null ? -1 : dgvr.Index;
      }

      Array.Sort(deleteRows);
      for (int j = deleteRows.Length - 1; j >= 0; j--) {
        for (int i = 0; i < markedRow.Length; i++) {
          if (markedRow[i] == deleteRows[j]) {
            markedRow[i] = -1;
          } else if (markedRow[i] > deleteRows[j]) {
            markedRow[i]--;
          }
        }
      }

      this.ClearMarkedRows();
      for (int i = 0; i < markedRow.Length; i++) {
        this.AddMarkedRow(markedRow[i]);
      }
    }

    public int MarkedRowsCount {
      get {
        return this.markedRows.Count;
      }
    }

    /// <summary>
    /// Invalidates each marked row still in the grid so its style shows.
    /// </summary>
    public void RedrawAllMarkedRows() {
      if (this.markedRows == null) return;

      for (int i = 0; i < this.markedRows.Count; i++) {
        DataGridViewRow dgvr = this.markedRows[i] as DataGridViewRow;
        if (dgvr != null) {
          if (dgvr.Index >= 0 && dgvr.Index < this.RowCount) {
            this.InvalidateRow(dgvr.Index);
          }
        }
      }
    }

    /// <summary>
    /// Snapshot of the marked rows as indexes, with -1 for an entry that is not a row; an empty
    /// array when nothing is marked.
    /// </summary>
    public void SaveAllMarkedRows(out int[] rows) {
      rows = new int[0];

      if (this.markedRows == null || this.oldStyleOfMarkedRows == null)
        return;
      if (this.MarkedRowsCount <= 0) return;

      rows = new int[this.MarkedRowsCount];
      for (int i = 0; i < this.markedRows.Count; i++) {
        DataGridViewRow dgvr = this.markedRows[i] as DataGridViewRow;
        rows[i] = dgvr == null ? -1 : dgvr.Index;
      }
    }
    /// <summary>
    /// Unmarks everything, then marks the given indexes again; AddMarkedRow skips invalid indexes.
    /// </summary>
    public void RestoreAllMarkedRows(int[] rows) {
      if (rows == null) return;
      if (this.markedRows == null || this.oldStyleOfMarkedRows == null)
        return;

      this.ClearMarkedRows();
      for (int i = 0; i < rows.Length; i++) {
        this.AddMarkedRow(rows[i]);
      }
    }
    #endregion

    #region print
    /// <summary>
    /// Page margins in the drawing unit: space below the title, above the footer, and on the left
    /// and right.
    /// </summary>
    const int HeaderSpace = 30;
    const int FooterSpace = 30;
    const int LeftSpace = 10;
    const int RigthSpace = 10;
    /// <summary>
    /// Layout computed by InitPrint: rowPages is the number of row bands, rowsPerPage the rows in
    /// each band, and colPages holds the last display index of each horizontal group of columns.
    /// </summary>
    int rowPages = 0;
    int rowsPerPage = 0;
    ArrayList colPages = new ArrayList();
    bool isPrintInit = false;
    string tableName = null;
    Rectangle rectPaper = new Rectangle();

    public bool IsPrintInit {
      get {
        return this.isPrintInit;
      }
    }

    /// <summary>
    /// Lays out printing once per InitPrint/TermPrint cycle; a second call while initialized does
    /// nothing. The page height leaves room for a title line and a footer line (FontHeight each)
    /// plus HeaderSpace and FooterSpace, matching the table area DrawPageHelper uses.
    /// </summary>
    public void InitPrint(Rectangle rectPaper, string tableName) {
      if (this.isPrintInit) return;

      int pageWidth = rectPaper.Width - LeftSpace - RigthSpace;
      int pageHeight = rectPaper.Height - this.FontHeight * 2 - HeaderSpace - FooterSpace;
      if (pageWidth <= 0 || pageHeight <= 0) return;

      if (colPages == null) return;

      colPages.Clear();

      int colPageWidth = 0;
      int prevColIndex = -1;

      // Groups visible columns in display order so each group fits the page width; a column at
      // least a page wide gets its own page. Example, page width 500 and widths 200, 250, 100,
      // 600: 200+250 fit, adding 100 overflows, so display index 1 ends the first page and index 2
      // is retried; 100+600 overflows, so 2 ends the second; 600 alone reaches 500 and ends the
      // third. colPages becomes {1, 2, 3}.
      for (int i = 0; i < this.ColumnCount; i++) {
        int colIndex = this.FromDispIndex(i);
        if (colIndex == -1) continue;

        if (!this.Columns[colIndex].Visible) 
          continue;

        int colWidth = this.Columns[colIndex].Width;

        if (prevColIndex == -1) {
          if (colWidth >= pageWidth) {
            colPages.Add(i);
          } else {
            colPageWidth = colWidth;
            prevColIndex = i;
          }
          continue;
        }

        if (colPageWidth + colWidth < pageWidth) {
          colPageWidth += colWidth;
          continue;
        } else if (colPageWidth + colWidth == pageWidth) {
          colPages.Add(i);
          prevColIndex = -1;
          colPageWidth = 0;
        } else {
          colPages.Add(i - 1);
          prevColIndex = -1;
          colPageWidth = 0;
          i--;
        }
      }

      // An unfinished last group ends at the last display index.
      if (prevColIndex != -1) {
        colPages.Add(this.ColumnCount - 1);
      }
      
      // Rows per page use row 0's height and the space below the column headers, and the band
      // count rounds up. Example: page height 700, headers 30 and rows of 22 give 670 / 22 = 30
      // rows, so 95 rows need (95 + 29) / 30 = 4 bands. When not even one row fits, a single band
      // with headers only is printed.
      int count = this.AllowUserToAddRows ? 
        this.RowCount - 1 : 
        this.RowCount;

      int colHeadHeight = this.ColumnHeadersHeight;

      if (pageHeight - colHeadHeight <= 0) {
        rowsPerPage = 0;
        if (pageHeight == colHeadHeight) {
          rowPages = 1;
        } else {
          rowPages = 0;
        }
      } else if (count > 0) {
        int height = this.Rows[0].Height;
        if (height <= 0) {
          rowPages = 1;
          rowsPerPage = 0;
        } else {
          rowsPerPage = (pageHeight - colHeadHeight) / height;
          if (rowsPerPage == 0) {
            rowPages = 1;
          } else {
            rowPages = (count + rowsPerPage - 1) / rowsPerPage;
          }
        }
      } else {
        rowPages = 1;
        rowsPerPage = 0;
      }

      this.isPrintInit = true;
      this.tableName = tableName;

      this.rectPaper = rectPaper;

      // The preview cache belongs to the old layout, so it is dropped.
      if (this.cacheGraphics != null) {
        cacheGraphics.Dispose();
        cacheGraphics = null;
      }
      this.cachePage = -1;
    }

    public void TermPrint() {
      if (!this.isPrintInit) return;

      this.isPrintInit = false;
      this.tableName = null;
      this.rowPages = 0;
      this.rowsPerPage = 0;

      if (this.colPages != null) {
        this.colPages.Clear();
      }
      if (this.cacheGraphics != null) {
        cacheGraphics.Dispose();
        cacheGraphics = null;
      }
      this.cachePage = -1;
    }

    /// <summary>
    /// Column groups times row bands; 0 before InitPrint. Pages are numbered from 1.
    /// </summary>
    public int NumPages {
      get {
        if (!this.isPrintInit) return 0;
        return this.colPages.Count * this.rowPages;
      }
    }

    int cachePage = -1;
    BufferedGraphics cacheGraphics = null;

    /// <summary>
    /// Draws page curPage, counted from 1. For printing it draws straight to g. For preview it
    /// draws into an off-screen buffer the size of the paper, cleared to white, and keeps that
    /// buffer when drawing succeeds, so showing the same page again only renders the buffer. The
    /// cache is keyed by page number alone.
    /// </summary>
    public bool DrawPage(Graphics g, Rectangle rectClip, 
          int curPage, bool bPreview) {
      if (g == null) return false;

      int numPages = this.NumPages;
      if (numPages == 0) return false;
      if (curPage <= 0 || curPage > numPages) return false;

      if (!bPreview) {
        return DrawPageHelper(g, rectClip, curPage);
      }

      bool success = false;
      
      if (this.cachePage == curPage) {
        try {
          cacheGraphics.Render(g);
          success = true;
        } catch (Exception) {
          success = false;
        }

        if (success) return true;

        if (this.cacheGraphics != null) {
          cacheGraphics.Dispose();
          cacheGraphics = null;
        }
        cachePage = -1;
      }

       BufferedGraphicsContext c = BufferedGraphicsManager.Current;
       if (c == null) return false;

       // MaximumBuffer is set to cover the whole paper rectangle before Allocate.
       c.MaximumBuffer = new Size(rectPaper.Width + 1, rectPaper.Height + 1);
       BufferedGraphics bufGraphics = c.Allocate(g, rectPaper);

       if (bufGraphics == null) return false;
       if (bufGraphics.Graphics == null) return false;

       bufGraphics.Graphics.Clear(Color.White);

       // The buffer uses the same page unit as the target, so sizes and positions match.
       bufGraphics.Graphics.PageUnit = g.PageUnit;
       
       success = false;
       try {
         success = DrawPageHelper(bufGraphics.Graphics, rectClip, curPage);
         if (success) {
           bufGraphics.Render(g);
         }

       } catch (Exception) {
         success = false;
       } finally {
         // On success, ownership of the buffer passes to the cache fields; otherwise the buffer is
         // disposed here.
         if (success) {
           this.cachePage = curPage;
           this.cacheGraphics = bufGraphics;
           bufGraphics = null;
         } else { 
           bufGraphics.Dispose();
           bufGraphics = null;
         }
       }

      return success;
    }

    /// <summary>
    /// Draws the title and footer on the paper, then this page's column group and row band inside
    /// the margins. Drawing is clipped to rectClip and to the table area enlarged by 2 on each
    /// side. The table is centred: a first pass adds up the page's visible column widths, each cut
    /// at the right margin, so a 500-wide area with columns totalling 420 starts 40 in. Any failed
    /// header or cell returns false.
    /// </summary>
    private bool DrawPageHelper(Graphics g, Rectangle rectClip, int curPage) {
      if (g == null) return false;
      if (this.colPages == null) return false;

      int numPages = this.NumPages;
      if (numPages <= 0) return false;

      if (curPage <= 0 || curPage > numPages) return false;

      g.SetClip(rectClip);

      if (!DrawHeader(g, rectPaper, this.tableName)) return false;
      if (!DrawFooter(g, rectPaper, curPage, numPages)) return false;

      Rectangle tableRect = new Rectangle();

      tableRect.X = rectPaper.X + LeftSpace;
      tableRect.Y = rectPaper.Y + this.FontHeight + HeaderSpace;
      tableRect.Width = rectPaper.Width - LeftSpace - RigthSpace;
      tableRect.Height = rectPaper.Height - 
        (this.FontHeight * 2 + HeaderSpace + FooterSpace);

      if (tableRect.Width <= 0 || tableRect.Height <= 0) return false;

      Rectangle clipRect = tableRect;
      clipRect.Inflate(new Size(2,2));
      g.IntersectClip(clipRect);

      int colStart;
      int colEnd;
      int rowStart;
      int rowEnd;

      if (!GetCurPageInfo(curPage, out colStart, out colEnd,
              out rowStart, out rowEnd)) return false;

      int x = tableRect.Left;
      for (int j = colStart; j >= 0 && j <= colEnd; j++) {
          int index = this.FromDispIndex(j);
          if (index < 0 || index >= this.ColumnCount) break;
          if (!this.Columns[index].Visible) continue;
          if (this.Columns[index].Width <= 0) continue;

          int colWidth = this.Columns[index].Width;
          if (colWidth > tableRect.Right - x) {
            colWidth = tableRect.Right - x;
          }
          x += colWidth;
      }

      int tableWidth = x - tableRect.Left;
      int x0 = (tableRect.Width - tableWidth) / 2 + tableRect.Left;

      bool bFailed = false;
      x = x0;
      int y = tableRect.Top;

      for (int j = colStart; j >= 0 && j <= colEnd; j++) {
          int index = this.FromDispIndex(j);
          if (index < 0 || index >= this.ColumnCount) break;
          if (!this.Columns[index].Visible) continue;
          if (this.Columns[index].Width <= 0) continue;

          if (!DrawColumnHeader(g, tableRect, index, x, y)) {
            bFailed = true;
            break;
          }
          int colWidth = this.Columns[index].Width;

          if (colWidth > tableRect.Right - x) {
            colWidth = tableRect.Right - x;
          }

          x += colWidth;
      }

      if (bFailed) return false;

      y += this.ColumnHeadersHeight;

      // Rows are drawn top to bottom. A row cut to zero height at the bottom ends the page with
      // false.
      for (int i = rowStart; i >= 0 && i <= rowEnd; i++) {
          x = x0;
          int rowHeight = this.Rows[i].Height;
          if (rowHeight > tableRect.Bottom - y) {
            rowHeight = tableRect.Bottom - y;
          }
          if (rowHeight <= 0) {
            bFailed = true;
            break;
          }
          
          for (int j = colStart; j >= 0 && j <= colEnd; j++) {
            int index = this.FromDispIndex(j);
            if (index < 0 || index >= this.ColumnCount) break;
            if (!this.Columns[index].Visible) continue;
            if (this.Columns[index].Width <= 0) continue;
            
            if (!DrawCell(g, tableRect, index, i, x, y)) {
              bFailed = true;
              break;
            }
            int colWidth = this.Columns[index].Width;
            
            if (colWidth > tableRect.Right - x) {
              colWidth = tableRect.Right - x;
            }

            x += colWidth;
          }

          if (bFailed) break;

          y += rowHeight;
      }

      return !bFailed;
    }
          
    /// <summary>
    /// Turns a page number into a display-index range of columns and a row range. Column groups
    /// vary fastest: with 3 groups, page 5 is group (5 - 1) % 3 = 1 in band (5 - 1) / 3 = 1. The
    /// last band ends at the last real row. With rowsPerPage 0 the row range stays -1, and only the
    /// headers are drawn.
    /// </summary>
    private bool GetCurPageInfo(int curPage, out int colStart,
          out int colEnd, out int rowStart, out int rowEnd) {
      colStart = -1;
      colEnd = -1;
      rowStart = -1;
      rowEnd = -1;

      if (this.colPages == null) return false;
      if (this.colPages.Count <= 0) return false;
      if (curPage <= 0 || curPage > this.NumPages) return false;

      int colPageCount = (curPage - 1) % this.colPages.Count;
      int rowPageCount = (curPage - 1) / this.colPages.Count;

      if (rowPageCount >= this.rowPages) return false;

      int count = this.AllowUserToAddRows ?
        this.RowCount - 1 :
        this.RowCount;

      // Each group starts one past the previous group's end. With colPages {1, 2, 3}, group 1
      // spans display index 2 only.
      colStart = colPageCount == 0 ? 0 : (int)this.colPages[colPageCount - 1] + 1;
      colEnd = (int)this.colPages[colPageCount];

      if (this.rowsPerPage > 0) {
        rowStart = rowPageCount * this.rowsPerPage;
        rowEnd = rowPageCount == this.rowPages - 1 ? count - 1:
          rowStart + this.rowsPerPage - 1;
      }

      return true;
    }

    /// <summary>
    /// Draws the table name centred in a one-line strip at the top. A null or empty name is not an
    /// error.
    /// </summary>
    private bool DrawHeader(Graphics g, Rectangle rectPaper, string tableName) {
      if (g == null) return false;
      if (tableName == null || tableName.Length <= 0) return true;

      int x = rectPaper.X + 2;
      int w = rectPaper.Width - 4;
      int y = rectPaper.Y + 2;
      int h = this.FontHeight + 4;

      Rectangle rect = new Rectangle(x, y, w, h);
      TextFormatFlags flags = TextFormatFlags.HorizontalCenter
                    | TextFormatFlags.VerticalCenter
                    | TextFormatFlags.SingleLine
                    | TextFormatFlags.NoPrefix
                    | TextFormatFlags.EndEllipsis;

      TextRenderer.DrawText(g,
        tableName,
        this.Font,
        rect,
        Color.Black,
        flags);

      return true;
    }
    /// <summary>
    /// Draws today's long date in the left half of the bottom strip and the page text in the right
    /// half. The page text is the IDS_DV_PRINT_PAGEINFO resource, formatted with the current page
    /// and the page count as arguments 0 and 1. If the resource is missing, the page fails.
    /// </summary>
    private bool DrawFooter(Graphics g, Rectangle rectPaper, 
      int curPage, int numPages) {
      if (g == null) return false;

      System.ComponentModel.ComponentResourceManager resMgr = new System.ComponentModel.
        ComponentResourceManager(typeof(ConDataGridControl));
      if (resMgr == null) return false;

      string pageinfoloadstring = null;
      try {
        #region pageinfoloadstring
        pageinfoloadstring = resMgr.GetString("IDS_DV_PRINT_PAGEINFO");
        #endregion
      }
      catch (Exception) {
        pageinfoloadstring = null;
      }
      if (pageinfoloadstring == null) return false;

      string pageinfo = string.Format(pageinfoloadstring,
        curPage, numPages);

      string date = DateTime.Now.ToLongDateString();

      int x = rectPaper.X + 2;
      int w = (rectPaper.Width - 4) / 2;
      int h = this.FontHeight + 4;
      int y = rectPaper.Bottom - h - 2;

      TextFormatFlags flags = TextFormatFlags.VerticalCenter
                    | TextFormatFlags.SingleLine
                    | TextFormatFlags.NoPrefix
                    | TextFormatFlags.EndEllipsis
                    | TextFormatFlags.Left;

      Rectangle rect = new Rectangle(x, y, w, h);

      TextRenderer.DrawText(g, date, this.Font,
        rect,
        Color.Black,
        flags);

      flags = TextFormatFlags.VerticalCenter
              | TextFormatFlags.SingleLine
              | TextFormatFlags.NoPrefix
              | TextFormatFlags.EndEllipsis
              | TextFormatFlags.Right;

      rect = new Rectangle(x + w, y, w, h);

      TextRenderer.DrawText(g,
        pageinfo,
        this.Font,
        rect,
        Color.Black,
        flags);


      return true;
    }
    /// <summary>
    /// Headers go through the textbox path with row index -1.
    /// </summary>
    private bool DrawColumnHeader(Graphics g, Rectangle rectTable,
          int columnIndex, int x, int y) {

      return DrawTextBoxCell(g, rectTable, columnIndex, -1, x, y);
    }
    /// <summary>
    /// Only textbox cells can be printed; any other cell type fails the page.
    /// </summary>
    private bool DrawCell(Graphics g, Rectangle rectTable,
          int columnIndex, int rowIndex, int x, int y) {
      if (columnIndex < 0 || columnIndex >= this.ColumnCount) return false;
      if (rowIndex < 0 || rowIndex >= this.RowCount) return false;

      DataGridViewCell cell = this[columnIndex, rowIndex];
      if (cell == null) return false;

      bool bSuccess = false;
      try {
        if (cell is DataGridViewTextBoxCell) {
          bSuccess = DrawTextBoxCell(g, rectTable, columnIndex, rowIndex, x, y);
        } else {
          bSuccess = false;
        }
      } catch (Exception) {
        bSuccess = false;
      }

      return bSuccess;
    }

    /// <summary>
    /// Border in the grid's line colour around the cell bounds after cutting.
    /// </summary>
    private void DrawCellBorder(Graphics g, Rectangle bounds) {
      if (g == null) return;
      g.DrawRectangle(new Pen(this.GridColor), bounds);
    }

    /// <summary>
    /// Splits the cell's inherited alignment into one vertical and one horizontal TextFormatFlags
    /// value. NotSet gives 0 for both.
    /// </summary>
    private bool GetCellTextAlignment(DataGridViewCell cell, 
      out TextFormatFlags horzAlgn, out TextFormatFlags vertAlgn) {
      horzAlgn = 0;
      vertAlgn = 0;

      if (cell == null) return false;

      DataGridViewCellStyle style = cell.InheritedStyle;
      switch (style.Alignment) {
        case DataGridViewContentAlignment.TopLeft:
        case DataGridViewContentAlignment.TopCenter:
        case DataGridViewContentAlignment.TopRight:
          vertAlgn = TextFormatFlags.Top;
          break;
        case DataGridViewContentAlignment.MiddleLeft:
        case DataGridViewContentAlignment.MiddleCenter:
        case DataGridViewContentAlignment.MiddleRight:
          vertAlgn = TextFormatFlags.VerticalCenter;
          break;
        case DataGridViewContentAlignment.BottomLeft:
        case DataGridViewContentAlignment.BottomCenter:
        case DataGridViewContentAlignment.BottomRight:
          vertAlgn = TextFormatFlags.Bottom;
          break;
        default:
          vertAlgn = 0;
          break;
      }

      switch (style.Alignment) {
        case DataGridViewContentAlignment.TopLeft:
        case DataGridViewContentAlignment.MiddleLeft:
        case DataGridViewContentAlignment.BottomLeft:
          horzAlgn = TextFormatFlags.Left;
          break;
        case DataGridViewContentAlignment.TopRight:
        case DataGridViewContentAlignment.MiddleRight:
        case DataGridViewContentAlignment.BottomRight:
          horzAlgn = TextFormatFlags.Right;
          break;
        case DataGridViewContentAlignment.TopCenter:
        case DataGridViewContentAlignment.MiddleCenter:
        case DataGridViewContentAlignment.BottomCenter:
          horzAlgn = TextFormatFlags.HorizontalCenter;
          break;
        default:
          horzAlgn = 0;
          break;
      }

      return true;
    }

    /// <summary>
    /// Places a cell on paper at (x, y). The cell rectangle is cut at the table's right and bottom
    /// edges. The content rectangle, taken from cell.ContentBounds relative to the cell, is offset
    /// into place. When the cell is cut, non-text cells keep their gaps and shrink the content,
    /// while text cells shrink or shift it by alignment. Returns false for a cell of another grid
    /// or a start point outside the table.
    /// </summary>
    private bool GetCellBounds(DataGridViewCell cell, Rectangle rectTable,
          int x, int y, out Rectangle cellBounds, out Rectangle contentBounds) {
      cellBounds = new Rectangle();
      contentBounds = new Rectangle();

      if (cell == null) return false;
      if (cell.DataGridView != this) return false;


      if (rectTable.Width <= 0 || rectTable.Height <= 0) return false;
      if (x < rectTable.Left || x > rectTable.Right
          || y < rectTable.Top || y > rectTable.Bottom) return false;
      int width = this.Columns[cell.ColumnIndex].Width;
      int height = 0;
      if (cell.RowIndex == -1) {
        height = this.ColumnHeadersHeight;
      } else {
        height = this.Rows[cell.RowIndex].Height;
      }

      contentBounds = cell.ContentBounds;//the position of the cell content

      int leftGap = contentBounds.X;
      int rightGap = width - contentBounds.Right;
      int topGap = contentBounds.Y;
      int bottomGap = height - contentBounds.Bottom;

      bool beCut4Width = false;
      bool beCut4Height = false;

      if (width > rectTable.Right - x) {
        beCut4Width = true;
        width = rectTable.Right - x;
      }
      if (height > rectTable.Bottom - y) {
        beCut4Height = true;
        height = rectTable.Bottom - y;
      }

      cellBounds = new Rectangle(x, y, width, height);

      if (cellBounds.Width <= 0 || cellBounds.Height <= 0) {
        contentBounds = new Rectangle(x, y, 0, 0);
        return true;
      }

      if (!beCut4Width && !beCut4Height) {
        contentBounds.Offset(x, y);
        return true;
      }

      int contentWidth = contentBounds.Width;
      int contentHeight = contentBounds.Height;

      #region the part of the cell be cut when page change
      if (cell.RowIndex >= 0 && !(cell is DataGridViewTextBoxCell)) {
        if (beCut4Width) {
          int t = width - leftGap - rightGap;
          if (t <= 0) t = 0;
          if (contentWidth > t) contentWidth = t;
        }
        if (beCut4Height) {
          int t = height - topGap - bottomGap;
          if (t <= 0) t = 0;
          if (contentHeight > t) contentHeight = t;
        }
        contentBounds = new Rectangle(x + leftGap, y + topGap,
          contentWidth, contentHeight);

        return true;
      }
      #endregion

      TextFormatFlags horzAlgn;
      TextFormatFlags vertAlgn;

      if (!GetCellTextAlignment(cell, out horzAlgn, out vertAlgn))
        return false;

      #region the position of the content if the cell be cut

      if (beCut4Width) {
        if (horzAlgn == TextFormatFlags.Left) {
          int t = width - leftGap - 1;
          if (t <= 0) {
            contentWidth = 0;
          } else if (contentWidth > t) {
            contentWidth = t;
          }
        } else if (horzAlgn == TextFormatFlags.Right) {
          // Example, right-aligned text: width cut from 100 to 60, right gap 3 and content 80 wide
          // give t = 57, content width 57 and left gap 60 - 57 - 3 = 0, so the text keeps its
          // right gap.
          int t = width - rightGap;
          if (t <= 0) {
            leftGap = 0;
            contentWidth = 0;
          } else {
            if (contentWidth > t) contentWidth = t;
            leftGap = width - contentWidth - rightGap;
          }
        } else if (horzAlgn == TextFormatFlags.HorizontalCenter) {
          int t = width - 1;
          if (t <= 0) {
            leftGap = 0;
            contentWidth = 0;
          } else {
            if (contentWidth > t) contentWidth = t;
            leftGap = (t - contentWidth) / 2;
          }
        }
      }

      if (beCut4Height) {
        if (vertAlgn == TextFormatFlags.Top) {
          int t = height - topGap - 2;
          if (t <= 0) {
            contentHeight = 0;
          } else if (contentHeight > t) {
            contentHeight = t;
          }
        } else if (vertAlgn == TextFormatFlags.Bottom) {
          int t = height - topGap - bottomGap;
          if (t <= 0) {
            contentHeight = 0;
          } else if (contentHeight > t) {
            contentHeight = t;
          }
        } else if (vertAlgn == TextFormatFlags.VerticalCenter) {
          // Vertically centred text keeps a margin of 2 at top and bottom and is centred in what
          // remains.
          int t = height - 2 - 2;
          if (t <= 0) {
            contentHeight = 0;
            topGap = 2;
          } else {
            if (contentHeight > t) contentHeight = t;
            topGap = 2 + (t - contentHeight) / 2;
          }
        }
      }

      #endregion

      contentBounds = new Rectangle(x + leftGap, y + topGap,
        contentWidth, contentHeight);

      return true;
    }

    /// <summary>
    /// A Graphics created from the grid is used for measuring and is disposed afterwards, even on
    /// error.
    /// </summary>
    private bool DrawTextBoxCell(Graphics g, Rectangle rectTable,
          int columnIndex, int rowIndex, int x, int y) {
      Graphics gGrid = null;
      bool bSuccess = false;

      try {
        gGrid = this.CreateGraphics();
        if (gGrid == null) return false;
        bSuccess = DrawTextBoxCellHelper(g, rectTable, gGrid,
          columnIndex, rowIndex, x, y);
      } catch (Exception) {
        bSuccess = false;
      }
      finally {
        if (gGrid != null) {
          gGrid.Dispose();
          gGrid = null;
        }
      }
      return bSuccess;
    }

    /// <summary>
    /// Draws one header or data cell: the border first, then the text if there is text and room.
    /// When the text measured on the target Graphics is wider than the content rectangle, the
    /// rectangle is widened to the room the alignment allows. If it is still too narrow, the text
    /// is drawn with an ellipsis.
    /// </summary>
    private bool DrawTextBoxCellHelper(Graphics g, Rectangle rectTable, Graphics gGrid,
      int columnIndex, int rowIndex, int x, int y) {

      if (g == null) return false;
      if (gGrid == null) return false;

      if (columnIndex < 0 || columnIndex >= this.ColumnCount) return false;
      if (rowIndex < -1 || rowIndex >= this.RowCount) return false;

      DataGridViewCell cell = null;

      if (rowIndex == -1) {
        cell = this.Columns[columnIndex].HeaderCell;
      } else {
        cell = this[columnIndex, rowIndex];
        if (cell == null) return false;
        if (!(cell is DataGridViewTextBoxCell)) return false;
      }

      Rectangle cellBounds;
      Rectangle contentBounds;

      if (!GetCellBounds(cell, rectTable, x, y, out cellBounds, out contentBounds)) return false;
      if (cellBounds.Width <= 0 || cellBounds.Height <= 0) return true;

      DrawCellBorder(g, cellBounds);

      if (contentBounds.Width <= 0 || contentBounds.Height <= 0) return true;
      if (cell.Value == null) return true;
      string content = string.Copy(cell.Value.ToString());
      if (content.Length == 0) return true;

      TextFormatFlags horzAlgn;
      TextFormatFlags vertAlgn;

      if (!GetCellTextAlignment(cell, out horzAlgn, out vertAlgn)) return false;

      TextFormatFlags flags =
        vertAlgn
        | horzAlgn
        | TextFormatFlags.NoPrefix
        | TextFormatFlags.SingleLine;

      // TextFormatFlags.ModifyString lets the first measure alter the string passed in, so content
      // is reset from this copy before drawing with an ellipsis.
      string bak = string.Copy(content);

      #region need truncating ?
      
      TextRenderer.MeasureText(gGrid,
        content,
        cell.InheritedStyle.Font,
        new Size(contentBounds.Width, contentBounds.Height),
        flags | TextFormatFlags.EndEllipsis
          | TextFormatFlags.ModifyString);

       // This width, measured without an ellipsis inside the full cell bounds, decides whether the
       // text needs more room than the content rectangle.
       Size sz = TextRenderer.MeasureText(g,
        content,
        cell.InheritedStyle.Font,
        new Size(cellBounds.Width, cellBounds.Height),
        flags);

      if (sz.Width > contentBounds.Width) {
        
        int w;
        switch(horzAlgn) {
          // Example, left-aligned text: a cell 80 wide with content starting 3 in gives room 76.
          // Text 70 wide is drawn in 70, and text 90 wide is drawn in 76 with an ellipsis.
          case TextFormatFlags.Left:
            w = cellBounds.Width - (contentBounds.X - cellBounds.X) - 1;
            if (w <= 0) { contentBounds.Width = 0; break; }
            if (sz.Width <= w) { contentBounds.Width = sz.Width; break; }
            contentBounds.Width = w;
            content = bak;
            flags |= TextFormatFlags.EndEllipsis;
            break;
          case TextFormatFlags.Right:
            w = cellBounds.Width - (cellBounds.Right - contentBounds.Right);
            if (w <= 0) { contentBounds.Width = 0; break; }
            if (sz.Width <= w) {
              contentBounds.X = contentBounds.Right - sz.Width;
              contentBounds.Width = sz.Width;
              break;
            }
            contentBounds.X = cellBounds.Left;
            contentBounds.Width = w;
            content = bak;
            flags |= TextFormatFlags.EndEllipsis;
            break;
          case TextFormatFlags.HorizontalCenter:
            w = cellBounds.Width - 1;
            if (w <= 0) { 
              contentBounds.Width = 0; 
              break; 
            } else if (sz.Width <= w) {
              contentBounds.X = (w - sz.Width) / 2 + cellBounds.Left;
              contentBounds.Width = sz.Width; 
              break;
            } 
            contentBounds.X = cellBounds.Left;
            contentBounds.Width = w;
            content = bak;
            flags |= TextFormatFlags.EndEllipsis;
            break;
          default:
            break;
        }
      }
      #endregion

      if (contentBounds.Width <= 0 || contentBounds.Height<=0) {
         return true;
      }

      TextRenderer.DrawText(g,
        content,
        cell.InheritedStyle.Font,
        contentBounds,
        cell.InheritedStyle.ForeColor,
        flags);

      return true;
    }
    #endregion

    #region column header sort state
    /// <summary>
    /// One stored sort order per column, sized by InitColumnSortStates when Init runs. While it is
    /// null, Get returns None and Set does nothing.
    /// </summary>
    private SortOrder[] columnSortStates = null;
    /// <summary>
    /// Resets every column to None and clears its header glyph.
    /// </summary>
    private void InitColumnSortStates() {
      this.columnSortStates = null;

      if (this.ColumnCount <= 0) return;

      columnSortStates = new SortOrder[this.ColumnCount];
      if (columnSortStates == null) return;
      
      for (int i = 0; i < columnSortStates.Length; i++) {
        columnSortStates[i] = SortOrder.None;
        #region SortGlyphDirection是SortOrder类型的属性
        DataGridViewColumnHeaderCell cell = this.Columns[i].HeaderCell;
        if (cell != null) {
          cell.SortGlyphDirection = columnSortStates[i];
        }
        #endregion
      }
    }
    
    /// <summary>
    /// Stores the order and updates the header glyph only when the value changes. Columns beyond
    /// the array are ignored.
    /// </summary>
    public void SetColumnSortState(int columnIndex, SortOrder sortOrder) {
      if (this.columnSortStates == null) return;
      if (columnIndex < 0 || columnIndex >= this.ColumnCount) return;
      if (columnIndex >= this.columnSortStates.Length) return;

      if (this.columnSortStates[columnIndex] != sortOrder) {
        this.columnSortStates[columnIndex] = sortOrder;
        DataGridViewColumnHeaderCell cell = this.Columns[columnIndex].HeaderCell;
        if (cell != null) {
          cell.SortGlyphDirection = sortOrder;
        }
      }
    }
    public SortOrder GetColumnSortState(int columnIndex) {
      SortOrder sortOrder = SortOrder.None;

      if (this.columnSortStates == null) return sortOrder;
      if (columnIndex < 0 || columnIndex >= this.ColumnCount) return sortOrder;
      if (columnIndex >= this.columnSortStates.Length) return sortOrder;

      return this.columnSortStates[columnIndex];
    }
    /// <summary>
    /// Goes through SetColumnSortState, so columns already at None are skipped.
    /// </summary>
    public void ClearColumnSortStates() {
      for (int colIndex = 0; colIndex < this.ColumnCount; colIndex++) {
        SetColumnSortState(colIndex, SortOrder.None);
      }
    }
    #endregion

    #region select and background color focus
    /// <summary>
    /// Set while a row drag-selection is in progress, so that OnMouseUp raises one
    /// RowSelectionChanged for it.
    /// </summary>
    private bool isInRowSelection = false;
    /// <summary>
    /// Selects or deselects rows rowStart..rowEnd inclusive and returns how many changed; an
    /// invalid or reversed range changes nothing. Events are locked during the loop, and the lock
    /// is released before the single RowSelectionChanged, which is raised only if something
    /// changed. The mode switches to RowHeaderSelect just before the first change.
    /// </summary>
    public int SelectRange(int rowStart, int rowEnd, bool selected) {
      if (rowStart < 0 || rowStart >= this.RowCount
        || rowEnd < 0 || rowEnd >= this.RowCount
        || rowStart > rowEnd
        ) return 0;
      int numSelected = 0;

      EnableRowSelectionChangedEvent(false);

      for (int row = rowStart; row <= rowEnd; row++) {
        if (this.Rows[row].Selected != selected) {
          if(numSelected == 0) {
            this.SetSelectionMode(DataGridViewSelectionMode.RowHeaderSelect);
          }
          this.Rows[row].Selected = selected;
          numSelected++;
        }
      }

      EnableRowSelectionChangedEvent(true);

      if (numSelected > 0) {
        EventArgs e = new EventArgs();
        this.OnRowSelectionChanged(e);
      }

      return numSelected;
    }

    /// <summary>
    /// Sets the cell background and a selection colour that is its RGB inverse, and uses the same
    /// inverse for the selection colour of both header styles. Example: (240, 240, 240) gives (15,
    /// 15, 15). The inverse is always opaque, and an empty Color is ignored.
    /// </summary>
    public Color StyleBackColor {
      get {
        DataGridViewCellStyle style = this.DefaultCellStyle;
        if (style == null) return new Color();
        return style.BackColor;
      }
      set {
        if(!value.IsEmpty) {
          Color bk = value;
          byte r = bk.R;
          byte g = bk.G;
          byte b = bk.B;
          byte revR = (byte)(r ^ 0xFF);
          byte revG = (byte)(g ^ 0xFF);
          byte revB = (byte)(b ^ 0xFF);
          Color revbk = Color.FromArgb(revR, revG, revB);

          DataGridViewCellStyle style = this.DefaultCellStyle;
          if (style != null) {
            style.BackColor = bk;
            style.SelectionBackColor = revbk;
          }

          style = this.RowHeadersDefaultCellStyle;
          if (style != null) {
            style.SelectionBackColor = revbk;
          }

          style = this.ColumnHeadersDefaultCellStyle;
          if (style != null) {
            style.SelectionBackColor = revbk;
          }
        }
      }
    }
    /// <summary>
    /// Applies the same inversion to text: for a byte, ~r equals r ^ 0xFF, so white text gets black
    /// selected text. Applied to cells and column headers, not row headers.
    /// </summary>
    public Color StyleForeColor {
      get {
        DataGridViewCellStyle style = this.DefaultCellStyle;
        if (style == null) return new Color();
        return style.ForeColor;
      }
      set {
        if (!value.IsEmpty) {
          Color fc = value;
          byte r = fc.R;
          byte g = fc.G;
          byte b = fc.B;
          byte revR = (byte)(~r);
          byte revG = (byte)(~g);
          byte revB = (byte)(~b);
          Color revfc = Color.FromArgb(revR, revG, revB);
          DataGridViewCellStyle style = this.DefaultCellStyle;
          if (style != null) {
            style.ForeColor = fc;
            style.SelectionForeColor = revfc;
          }

          style = this.ColumnHeadersDefaultCellStyle;
          if (style != null) {
            style.ForeColor = fc;
            style.SelectionForeColor = revfc;
          }
        }
      }
    }
    /// <summary>
    /// Cells use the font as given. Column headers get a bold version, newly created unless the
    /// font is already bold.
    /// </summary>
    public Font StyleFont {
      get {
        DataGridViewCellStyle style = this.DefaultCellStyle;
        if (style == null) return null;
        return style.Font;
      }
      set {
        if (value != null) {
          Font f = value;
          Font fb = f;
          if (!f.Bold) {
            fb = new Font(f, f.Style | FontStyle.Bold);
          }

          DataGridViewCellStyle style = this.DefaultCellStyle;
          if (style != null) {
            style.Font = f;
          }
          style = this.ColumnHeadersDefaultCellStyle;
          if (style != null && fb != null) {
            style.Font = fb;
          }
        }
      }
    }

    /// <summary>
    /// Stored font that SetDefaultStyleFont applies through StyleFont; null leaves the style
    /// unchanged.
    /// </summary>
    private Font defaultStyleFont;
    public Font DefaultStyleFont {
      get {
        return this.defaultStyleFont;
      }
      set {
        this.defaultStyleFont = value;
      }
    }

    public void SetDefaultStyleFont() {
      Font f = this.DefaultStyleFont;
      if (f != null) {
        this.StyleFont = f;
      }
    }
    #endregion
	}
}
