/*
 * Declares the grid as a DataGridView subclass, wires its own event handlers in the constructor,
 * and provides the Init/Term pair that resets per-load state. EditingControlShowing gets two
 * handlers, which run in subscription order: first the Escape hook, then the read-only setup. Init
 * sizes the column sort states to the columns present at that moment, so columns added later
 * report SortOrder.None and ignore SetColumnSortState. Term clears marked and modified rows, rows,
 * columns and column info.
 */
using System.Windows.Forms;
namespace ConDataGrid {
	public partial class ConDataGridView : DataGridView {
    public ConDataGridView() : base() {
      this.CellPainting +=
        new DataGridViewCellPaintingEventHandler(
        ConDataGridView_CellPainting);
      this.EditingControlShowing +=
        new DataGridViewEditingControlShowingEventHandler(
        ConDataGridView_EditingControlShowing);
      this.CellEndEdit +=
        new DataGridViewCellEventHandler(
        ConDataGridView_CellEndEdit);
      this.KeyDown += 
        new KeyEventHandler(
        ConDataGridView_KeyDown);
      this.ColumnHeaderMouseDoubleClick +=
        new DataGridViewCellMouseEventHandler(
        ConDataGridView_ColumnHeaderMouseDoubleClick);
      this.MouseDoubleClick +=
        new MouseEventHandler(
        ConDataGridView_MouseDoubleClick);
      this.EditingControlShowing +=
        new DataGridViewEditingControlShowingEventHandler(
        ConDataGridView_EditingControlShowing1);
    }
    public bool IsInit {
      get {
        return this.isInit;
      }
    }

    public void Term() {
      if (!isInit) return;
      ClearMarkedRows();
      ClearModifiedRows();
      GridHeaderModified = false;
      if (IsScrollBarsInit) {
        TermScrollBars();
      }
      this.Rows.Clear();
      this.Columns.Clear();
      ClearColumnsInfo();
      this.isInit = false;
    }
    /// <summary>
    /// Empties the marked-row lists directly, without restoring row styles the way ClearMarkedRows
    /// does.
    /// </summary>
    public void Init() {
      if (isInit) return;

      if (modifiedRows != null) this.modifiedRows.Clear();
      if (gridHeaderModified) gridHeaderModified = false;
      if (markedRows != null) this.markedRows.Clear();
      if (oldStyleOfMarkedRows != null) this.oldStyleOfMarkedRows.Clear();

      if (IsScrollBarsInit) {
        TermScrollBars();
      }
      InitScrollBars();

       InitColumnSortStates();
      
      isInit = true;
    }
    bool isInit = false;
	}
}
