/*
 * Turns DataGridView layout and scroll notifications into four simpler events, vertical and
 * horizontal range changes and position changes. It also exposes the measurements and scroll
 * commands a listener needs to drive scroll bars of its own. InitScrollBars subscribes cached
 * handler delegates to the grid's events and raises both range events once; TermScrollBars
 * unsubscribes handlers and clears the flag. Heights and positions assume every row has row 0's
 * height and divider, and column scrolling steps through visible, unfrozen columns in display
 * order.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Resources;

namespace ConDataGrid {
	public partial class ConDataGridView {

    #region scroll bars-------------------

    #region VScrollBarRangeChanged event---------------
    /// <summary>
    /// The event fields are private. The public add/remove accessors below forward to them, which
    /// lets the On... methods test and invoke the fields directly.
    /// </summary>
    private event EventHandler vScrollBarRangeChanged;
    private event HScrollBarRangeChangedEventHandler hScrollBarRangeChanged;

    public event EventHandler VScrollBarRangeChanged {
      add {
        this.vScrollBarRangeChanged += value;
      }
      remove {
        this.vScrollBarRangeChanged -= value;
      }
    }

    private void OnVScrollBarRangeChanged() {
      EventArgs e = new EventArgs();
      if (this.vScrollBarRangeChanged != null && e != null) {
        this.vScrollBarRangeChanged(this, e);
      }
    }

    #endregion

    #region VScrollBarPosChanged event--------------------------------
    private event EventHandler vScrollBarPosChanged;
    private event EventHandler hScrollBarPosChanged;

    public event EventHandler VScrollBarPosChanged {
      add {
        this.vScrollBarPosChanged += value;
      }
      remove {
        this.vScrollBarPosChanged -= value;
      }
    }

    private void OnVScrollBarPosChanged() {
      EventArgs e = new EventArgs();
      if (this.vScrollBarPosChanged != null && e != null) {
        this.vScrollBarPosChanged(this, e);
      }
    }
    #endregion

    /// <summary>
    /// Internal, so only code in this assembly can follow horizontal range changes; each one
    /// carries the reason that caused it.
    /// </summary>
    internal event HScrollBarRangeChangedEventHandler HScrollBarRangeChanged {
      add {
        this.hScrollBarRangeChanged += value;
      }
      remove {
        this.hScrollBarRangeChanged -= value;
      }
    }

    private void OnHScrollBarRangeChanged(HScrollBarRangeChangedReason reason) {
      HScrollBarRangeChangedEventArgs e = new HScrollBarRangeChangedEventArgs(reason);
      if (this.hScrollBarRangeChanged != null && e != null) {
        this.hScrollBarRangeChanged(this, e);
      }
    }

    public event EventHandler HScrollBarPosChanged {
      add {
        this.hScrollBarPosChanged += value;
      }
      remove {
        this.hScrollBarPosChanged -= value;
      }
    }

    private void OnHScrollBarPosChanged() {
      EventArgs e = new EventArgs();
      if (this.hScrollBarPosChanged != null && e != null) {
        this.hScrollBarPosChanged(this, e);
      }
    }

    public ScrollBar HScrollBar {
      get {
        return this.HorizontalScrollBar;
      }
    }

    /// <summary>
    /// Delegates are created once and kept, so the -= in TermScrollBars removes the same instances
    /// that were added.
    /// </summary>
    private ScrollEventHandler ehScroll = null;
    private EventHandler ehClientSizeChanged = null;
    private DataGridViewRowsAddedEventHandler ehRowsAdded = null;
    private DataGridViewRowsRemovedEventHandler ehRowsRemoved = null;
    private DataGridViewRowEventHandler ehRowDividerHeightChanged = null;
    private EventHandler ehHScrollBarVisibleChanged = null;
    private EventHandler ehColumnHeadersHeightChanged = null;
    private DataGridViewColumnEventHandler ehColumnWidthChanged = null;
    private DataGridViewColumnEventHandler ehColumnDividerWidthChanged = null;
    private DataGridViewColumnStateChangedEventHandler ehColumnStateChanged = null;
    private DataGridViewColumnEventHandler ehColumnDisplayIndexChanged = null;
    private EventHandler ehRowHeadersWidthChanged = null;

    private bool isScrollBarsInit = false;
    /// <summary>
    /// The flag check keeps a second call from subscribing twice, which would raise every range and
    /// position event twice.
    /// </summary>
    public void InitScrollBars() {
      if (this.isScrollBarsInit) return;

      if (this.ehScroll == null)
        this.ehScroll = new ScrollEventHandler(this.ConDataGridView_Scroll);

      if (this.ehClientSizeChanged == null)
        this.ehClientSizeChanged = new EventHandler(this.ConDataGridView_ClientSizeChanged);

      if (this.ehRowsAdded == null)
        this.ehRowsAdded = new DataGridViewRowsAddedEventHandler(this.ConDataGridView_RowsAdded);

      if (this.ehRowsRemoved == null)
        this.ehRowsRemoved = new DataGridViewRowsRemovedEventHandler(this.ConDataGridView_RowsRemoved);

      if (this.ehRowDividerHeightChanged == null)
        this.ehRowDividerHeightChanged = new DataGridViewRowEventHandler(this.ConDataGridView_RowDividerHeightChanged);

      if (this.ehHScrollBarVisibleChanged == null)
        this.ehHScrollBarVisibleChanged = new EventHandler(this.HorizontalScrollBar_VisibleChanged);

      if (this.ehColumnHeadersHeightChanged == null)
        this.ehColumnHeadersHeightChanged = new EventHandler(this.ConDataGridView_ColumnHeadersHeightChanged);

      if (this.ehColumnWidthChanged == null)
        this.ehColumnWidthChanged = new DataGridViewColumnEventHandler(this.ConDataGridView_ColumnWidthChanged);

      if (this.ehColumnDividerWidthChanged == null)
        this.ehColumnDividerWidthChanged = new DataGridViewColumnEventHandler(this.ConDataGridView_ColumnDividerWidthChanged);

      if (this.ehColumnStateChanged == null)
        this.ehColumnStateChanged = new DataGridViewColumnStateChangedEventHandler(this.ConDataGridView_ColumnStateChanged);

      if (this.ehColumnDisplayIndexChanged == null)
        this.ehColumnDisplayIndexChanged = new DataGridViewColumnEventHandler(this.ConDataGridView_ColumnDisplayIndexChanged);

      if (this.ehRowHeadersWidthChanged == null)
        this.ehRowHeadersWidthChanged = new EventHandler(this.ConDataGridView_RowHeadersWidthChanged);

      this.Scroll += this.ehScroll;
      this.ClientSizeChanged += this.ehClientSizeChanged;
      this.RowsAdded += this.ehRowsAdded;
      this.RowsRemoved += this.ehRowsRemoved;
      this.RowDividerHeightChanged += this.ehRowDividerHeightChanged;
      this.HorizontalScrollBar.VisibleChanged += this.ehHScrollBarVisibleChanged;
      this.ColumnHeadersHeightChanged += this.ehColumnHeadersHeightChanged;
      this.ColumnWidthChanged += this.ehColumnWidthChanged;
      this.ColumnDividerWidthChanged += this.ehColumnDividerWidthChanged;
      this.ColumnStateChanged += this.ehColumnStateChanged;
      this.ColumnDisplayIndexChanged += this.ehColumnDisplayIndexChanged;
      this.RowHeadersWidthChanged += this.ehRowHeadersWidthChanged;

      // The flag is set before the initial events are raised, so handlers that read
      // IsScrollBarsInit see true.
      this.isScrollBarsInit = true;
      OnVScrollBarRangeChanged();
      OnHScrollBarRangeChanged(HScrollBarRangeChangedReason.InitScrollBars);
    }
    /// <summary>
    /// After this call, row additions, removals and divider changes no longer raise range events
    /// until InitScrollBars runs again. ReloadAllRows relies on this while it recreates every row.
    /// </summary>
    public void TermScrollBars() {
      if (!this.isScrollBarsInit) return;

      this.Scroll -= this.ehScroll;
      this.ClientSizeChanged -= this.ehClientSizeChanged;
      this.RowsAdded -= this.ehRowsAdded;
      this.RowsRemoved -= this.ehRowsRemoved;
      this.RowDividerHeightChanged -= this.ehRowDividerHeightChanged;
      this.HorizontalScrollBar.VisibleChanged -= this.ehHScrollBarVisibleChanged;
      this.ColumnWidthChanged -= this.ehColumnWidthChanged;
      this.ColumnDividerWidthChanged -= this.ehColumnDividerWidthChanged;
      this.ColumnStateChanged -= this.ehColumnStateChanged;
      this.ColumnDisplayIndexChanged -= this.ehColumnDisplayIndexChanged;

      this.isScrollBarsInit = false;
      return;
    }
    public bool IsScrollBarsInit {
      get {
        return this.isScrollBarsInit;
      }
    }

    /// <summary>
    /// Splits the grid's single Scroll event by orientation into the vertical and horizontal
    /// position events.
    /// </summary>
    private void ConDataGridView_Scroll(object sender, ScrollEventArgs e) {
      if (e.ScrollOrientation == ScrollOrientation.VerticalScroll) {
        OnVScrollBarPosChanged();
      } else if (e.ScrollOrientation == ScrollOrientation.HorizontalScroll) {
        OnHScrollBarPosChanged();
      }
    }
    
    private void ConDataGridView_ClientSizeChanged(object sender, EventArgs e) {
      OnVScrollBarRangeChanged();
      OnHScrollBarRangeChanged(HScrollBarRangeChangedReason.ClientSizeChanged);
    }
    private void ConDataGridView_RowsAdded(object sender, DataGridViewRowsAddedEventArgs e) {
      OnVScrollBarRangeChanged();
    }
    private void ConDataGridView_RowsRemoved(object sender, DataGridViewRowsRemovedEventArgs e) {
      OnVScrollBarRangeChanged();
    }
    private void ConDataGridView_RowDividerHeightChanged(object sender, DataGridViewRowEventArgs e) {
      OnVScrollBarRangeChanged();
    }

    /// <summary>
    /// The horizontal bar's visibility changes the height available for rows, hence a vertical
    /// range event.
    /// </summary>
    private void HorizontalScrollBar_VisibleChanged(object sender, EventArgs e) {
      OnVScrollBarRangeChanged();
    }

    private void ConDataGridView_ColumnHeadersHeightChanged(object sender, EventArgs e) {
      OnVScrollBarRangeChanged();
    }

    private void ConDataGridView_ColumnWidthChanged(object sender, DataGridViewColumnEventArgs e) {
      OnHScrollBarRangeChanged(HScrollBarRangeChangedReason.ColumnWidthChanged);
    }
    private void ConDataGridView_ColumnDividerWidthChanged(object sender, DataGridViewColumnEventArgs e) {
      OnHScrollBarRangeChanged(HScrollBarRangeChangedReason.ColumnDividerWidthChanged);
    }
    /// <summary>
    /// Freezing and visibility change how much width scrolls, so each is reported with its own
    /// reason. A change back to the default state has its own reason, and other kinds of state
    /// change are ignored.
    /// </summary>
    private void ConDataGridView_ColumnStateChanged(object sender, DataGridViewColumnStateChangedEventArgs e) {
      switch (e.StateChanged) {
        case DataGridViewElementStates.Frozen:
          if (e.Column.Frozen)
            OnHScrollBarRangeChanged(HScrollBarRangeChangedReason.ColumnFrozen);
          else
            OnHScrollBarRangeChanged(HScrollBarRangeChangedReason.ColumnUnfrozen);
          break;
        case DataGridViewElementStates.Visible:
          if (e.Column.Visible)
            OnHScrollBarRangeChanged(HScrollBarRangeChangedReason.ColumnVisibled);
          else
            OnHScrollBarRangeChanged(HScrollBarRangeChangedReason.ColumnUnvisibled);
          break;
        case DataGridViewElementStates.None:
          OnHScrollBarRangeChanged(HScrollBarRangeChangedReason.ColumnInDefaultState);
          break;
        default:
          break;
      }
    }
    private void ConDataGridView_ColumnDisplayIndexChanged(object sender, DataGridViewColumnEventArgs e) {
      OnHScrollBarRangeChanged(HScrollBarRangeChangedReason.ColumnIndexChanged);
    }
    private void ConDataGridView_RowHeadersWidthChanged(object sender, EventArgs e) {
      OnHScrollBarRangeChanged(HScrollBarRangeChangedReason.RowHeadersWidthChanged);
    }

    #region info for scroll bars
    /// <summary>
    /// Width left for the scrolling columns: the client width minus row headers, visible frozen
    /// columns with their dividers (none after the last display index) and a visible vertical
    /// scroll bar, floored at 0. Example: client 600, row headers 40, one frozen column 100 with
    /// divider 1 and a scroll bar 17 give 442.
    /// </summary>
    public int AvailDispWidth {
      get {
        int requestedWidth = 0;

        if (this.RowHeadersVisible) {
          requestedWidth = this.RowHeadersWidth;
        }

        foreach (DataGridViewColumn col in this.Columns) {
          if (col.Visible && col.Frozen) {
            requestedWidth += col.Width;
            if (col.DisplayIndex < this.ColumnCount - 1) {
              requestedWidth += col.DividerWidth;
            }
          }
        }
        if (this.VerticalScrollBar != null && this.VerticalScrollBar.Visible) {
          requestedWidth += this.VerticalScrollBar.Width;
        }

        int availWidth = this.ClientSize.Width - requestedWidth;

        return availWidth >= 0 ? availWidth : 0;
      }
    }

    /// <summary>
    /// Total width of the visible unfrozen columns with their dividers, which is the content the
    /// horizontal scroll has to cover.
    /// </summary>
    public int RequestedDispWidth {
      get {
        int requestedWidth = 0;

        foreach (DataGridViewColumn col in this.Columns) {
          if (col.Visible && !col.Frozen) {
            requestedWidth += col.Width;
            if (col.DisplayIndex < this.ColumnCount - 1) {
              requestedWidth += col.DividerWidth;
            }
          }
        }

        return requestedWidth;
      }
    }

    /// <summary>
    /// How far the scrolling columns overflow. Available 400 and requested 650 give 250. No
    /// overflow, or no available width at all, gives 0.
    /// </summary>
    public int ScrollDispWidth {
      get {
        int availWidth = this.AvailDispWidth;
        int requestedWidth = this.RequestedDispWidth;

        if (availWidth > 0 && requestedWidth - availWidth > 0) {
          return requestedWidth - availWidth;
        } else {
          return 0;
        }
      }
    }

    /// <summary>
    /// Client height minus visible column headers and a visible horizontal scroll bar, floored at
    /// 0.
    /// </summary>
    public int AvailDispHeight {
      get {
        int height = this.ClientSize.Height;

        if (this.ColumnHeadersVisible) {
          height -= this.ColumnHeadersHeight;
        }
        if (this.HorizontalScrollBar != null &&
          this.HorizontalScrollBar.Visible) {
          height -= this.HorizontalScrollBar.Height;
        }

        return height >= 0 ? height : 0;
      }
    }

    public int RequestedDispHeight {
      get {
        return this.AvailDispHeight + this.ScrollDispHeight;
      }
    }

    /// <summary>
    /// Counts how many rows of row 0's height fit fully and returns the height of the rest. n rows
    /// need n·(h+d) − d, so the count is (available + d) / (h + d). Example: available 220, rows 22
    /// with no divider and 50 rows: 10 fit, leaving 40 × 22 = 880.
    /// </summary>
    public int ScrollDispHeight {
      get {
        int scrollHeight = 0;

        int availHeight = this.AvailDispHeight;

        if (this.RowCount > 0) {
          int height = this.Rows[0].Height + this.Rows[0].DividerHeight;
          if (height > 0) {
            int count = (availHeight + this.Rows[0].DividerHeight) / height;
            int scrollCount = this.RowCount - count;
            if (scrollCount < 0) scrollCount = 0;
            scrollHeight = scrollCount * height;
          }
        }

        return scrollHeight;//needed height
      }
    }

    /// <summary>
    /// Area below the last row while the last row is on screen, running down to the client bottom
    /// or to the top of a visible horizontal scroll bar; an empty rectangle otherwise. Example:
    /// headers 24 and five displayed rows of 22 with no divider put its top at 134.
    /// </summary>
    public Rectangle BlankBounds {
      get {
        Rectangle rect = new Rectangle();

        if (this.RowCount > 0) {
          int height = this.Rows[0].Height + this.Rows[0].DividerHeight;

          if (height > 0) {
            int count = this.DisplayedRowCount(false);
            // There is free space inside the grid below the rows only when the displayed rows
            // reach the last row.
            if (this.FirstDisplayedScrollingRowIndex + count - 1 == this.RowCount - 1) {
              int toplocal = 0;
              if (this.ColumnHeadersVisible) {
                toplocal += this.ColumnHeadersHeight;
              }
              toplocal += count * height - this.Rows[0].DividerHeight;

              int calculatedheight = this.ClientSize.Height;

              if (this.HorizontalScrollBar != null
                  && this.HorizontalScrollBar.Visible) {
                calculatedheight -= this.HorizontalScrollBar.Height;
              }

              if (calculatedheight - toplocal > 0) {
                if (this.ClientSize.Width > 0) {
                  rect = new Rectangle(0, toplocal,
                    this.ClientSize.Width, calculatedheight - toplocal);
                }
              }
            }
          }
        }
        return rect;
      }
    }

    /// <summary>
    /// Vertical position in pixels: the first displayed row times the row height including its
    /// divider. ScrollToRowAtPos does the reverse.
    /// </summary>
    public int VScrolBarPos {
      get {
        int pos = 0;

        if (this.RowCount > 0) {
          int height = this.Rows[0].Height +
            this.Rows[0].DividerHeight;

          if (this.FirstDisplayedScrollingRowIndex >= 0) {
            pos = this.FirstDisplayedScrollingRowIndex * height;
          }
        }

        return pos >= 0 ? pos : 0;
      }
    }

    #endregion

    #region scroll row or column

    public void ScrollToNextRow() {
      if (this.FirstDisplayedScrollingRowIndex < 0) return;
      if (this.FirstDisplayedScrollingRowIndex
        < (this.RowCount - 1)) {
        int i = this.FirstDisplayedScrollingRowIndex + 1;
        this.FirstDisplayedScrollingRowIndex = i;
      }
    }
    public void ScrollToPrevRow() {
      if (this.FirstDisplayedScrollingRowIndex < 0) return;
      if (this.FirstDisplayedScrollingRowIndex > 0) {
        int i = this.FirstDisplayedScrollingRowIndex - 1;
        this.FirstDisplayedScrollingRowIndex = i;
      }
    }
    /// <summary>
    /// Moves the top row down by the number of fully displayed rows, clamped to the last row.
    /// ScrollToPrevPage does the same upward and clamps at 0.
    /// </summary>
    public void ScrollToNextPage() {
      if (this.FirstDisplayedScrollingRowIndex < 0) return;

      int i = this.FirstDisplayedScrollingRowIndex;
      int count = this.DisplayedRowCount(false);

      i += count;
      if (i >= (this.RowCount - 1)) {
        i = this.RowCount - 1;
      } 

      this.FirstDisplayedScrollingRowIndex = i;
    }
    public void ScrollToPrevPage() {
      if (this.FirstDisplayedScrollingRowIndex < 0) return;

      int i = this.FirstDisplayedScrollingRowIndex;
      int count = this.DisplayedRowCount(false);

      i -= count;
      if (i < 0) {
        i = 0;
      } 

      this.FirstDisplayedScrollingRowIndex = i;
    }

    /// <summary>
    /// Maps a pixel position back to a row. Position 100 with rows 22 high makes row 4 the first
    /// displayed row, clamped to the last row. Negative positions are ignored.
    /// </summary>
    public void ScrollToRowAtPos(int pos) {
      if (this.FirstDisplayedScrollingRowIndex < 0) return;

      if (pos < 0) return;
      if (this.RowCount > 0) {
        int height = this.Rows[0].Height + this.Rows[0].DividerHeight;

        if (height > 0) {
          int i = pos / height;
          if (i > this.RowCount - 1) i = this.RowCount - 1;
          this.FirstDisplayedScrollingRowIndex = i;
        }
      }
    }
    #region -- Return the index of the previous visable and unfrozen column

    bool IsVisableUnfrozenColumn(int colIndex) {
      if (colIndex < 0 || colIndex >= this.ColumnCount) return false;

      DataGridViewColumn col = this.Columns[colIndex];
      if (col == null) return false;

      if (col.Visible && !col.Frozen) return true;
      else return false;
    }
    /// <summary>
    /// Walks display indexes to the left of the column's own and returns the model index of the
    /// first visible, unfrozen column, or -1 when none is left. NextVisableUnfrozenColumn walks to
    /// the right in the same way.
    /// </summary>
    int PrevVisableUnfrozenColumn(int colIndex) {
      int prevColIndex = -1;

      if (colIndex < 0 || colIndex >= this.ColumnCount) return prevColIndex;

      int colDispIndex = this.Columns[colIndex].DisplayIndex;
      while (colDispIndex > 0) {
        colDispIndex--;
        colIndex = this.FromDispIndex(colDispIndex);
        if (IsVisableUnfrozenColumn(colIndex)) {
          prevColIndex = colIndex;
          break;
        }
      }
      return prevColIndex;
    }
    int NextVisableUnfrozenColumn(int colIndex) {
      int nextColIndex = -1;

      if (colIndex < 0 || colIndex >= this.ColumnCount) return nextColIndex;

      int colDispIndex = this.Columns[colIndex].DisplayIndex;
      while (colDispIndex < this.ColumnCount - 1) {
        colDispIndex++;
        colIndex = this.FromDispIndex(colDispIndex);
        if (IsVisableUnfrozenColumn(colIndex)) {
          nextColIndex = colIndex;
          break;
        }
      }
      return nextColIndex;
    }

    #endregion

    /// <summary>
    /// A first column that is partly scrolled off is brought fully into view first by removing its
    /// hidden width. Only when it is already aligned does the offset move back by the previous
    /// column's width plus divider.
    /// </summary>
    public void ScrollToPrevColumn() {
      int firstDisplayedScrollingColumnIndex =
                this.FirstDisplayedScrollingColumnIndex;

      if (firstDisplayedScrollingColumnIndex < 0
        || firstDisplayedScrollingColumnIndex >= this.ColumnCount
      ) return;

      int pos = 0;
      if (this.FirstDisplayedScrollingColumnHiddenWidth > 0) {
        pos = this.HorizontalScrollingOffset -
          this.FirstDisplayedScrollingColumnHiddenWidth;
        this.HorizontalScrollingOffset = pos >= 0 ? pos : 0;
      } else {
        int colIndex = PrevVisableUnfrozenColumn(
          firstDisplayedScrollingColumnIndex);
        if (colIndex != -1 && colIndex >= 0) {
          int width = this.Columns[colIndex].Width +
            this.Columns[colIndex].DividerWidth;
          if (width < 0) width = 0;
          pos = this.HorizontalScrollingOffset - width;
          this.HorizontalScrollingOffset = pos >= 0 ? pos : 0;
        }
      }
    }

    public void ScrollToNextColumn() {
      int firstDisplayedScrollingColumnIndex =
                this.FirstDisplayedScrollingColumnIndex;

      if (firstDisplayedScrollingColumnIndex < 0
        || firstDisplayedScrollingColumnIndex >= this.ColumnCount
      ) return;

      // Moves the offset past the rest of the first displayed column: its width plus divider,
      // minus the part already hidden. With no further column, the offset goes to Maximum -
      // LargeChange + 1, the largest value a scroll bar reaches through its own arrows and thumb.
      int colIndex = NextVisableUnfrozenColumn(firstDisplayedScrollingColumnIndex);
      int pos = 0;

      if (colIndex != -1 && colIndex >= 0) {
        DataGridViewColumn col = this.Columns[firstDisplayedScrollingColumnIndex];
        pos = this.HorizontalScrollingOffset + col.Width + col.DividerWidth -
          this.FirstDisplayedScrollingColumnHiddenWidth;
        this.HorizontalScrollingOffset = pos >= 0 ? pos : 0;
      } else {
        pos = this.HorizontalScrollBar.Maximum -
          this.HorizontalScrollBar.LargeChange + 1;
        this.HorizontalScrollingOffset = pos >= 0 ? pos : 0;
      }
    }
    #endregion

    #region BlankAreaNeedRedrawed event------------------------
    public event HandledEventHandler BlankAreaNeedRedrawed;
    /// <summary>
    /// Raised by mouse moves with the left button held and by left-button releases. Handled is not
    /// read after the call.
    /// </summary>
    private void OnBlankAreaNeedRedrawed() {
      HandledEventArgs e = new HandledEventArgs();

      if (e != null && BlankAreaNeedRedrawed != null) {
        BlankAreaNeedRedrawed(this, e);
      }
    }
    #endregion
    #endregion
	}
}
