/*
 * Static helpers connect native view, frame, document and dialog pointers to one managed data grid
 * and to several runtime services. Most grid helpers get the grid through bgr, which reads it from
 * the ConRowsViewHost singleton and ignores the view pointer, so every view pointer reaches the
 * same grid. When no grid exists, these helpers return -1, 0 or false or do nothing. Row and
 * column helpers use zero-based indices, and converters map them to one-based positions and
 * display order. The selection routine bcc combines them: it reads the current cell, clears the
 * selection, chooses a target row, checks it, selects it and moves the current cell there.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Forms;

using ConDataGrid;

using BrisaRexDGBase;

using c;

using static CommonUtilities.AdUi;
using static BrisaRexDGBase.CConDataView;

#pragma warning disable 0109, 0169, 1591, 8981
internal unsafe partial class Module1
{
  /// <summary>
  /// This placement form of delete has an empty body, so it releases nothing.
  /// </summary>
  internal static unsafe void delete(void* t, void* p, __clr_placement_new_t _)
  {
  }

  /// <summary>
  /// Turns an HRESULT into an exception: out-of-memory gets its own exception call, and any other
  /// code goes to the OLE exception call.
  /// </summary>
  internal static void bax(int hr)
  {
    // Win32 E_OUTOFMEMORY, written as a signed int so it can be compared with hr directly.
    const int E_OUTOFMEMORY = unchecked((int)0x8007000E);
    if (hr == E_OUTOFMEMORY)
    {
      AfxThrowMemoryException();
    }
    AfxThrowOleException(hr);
  }

  internal static unsafe void bay(void* p)
  {
    delete(p);
  }

  /// <summary>
  /// Registers bba to run at exit through _atexit_m.
  /// </summary>
  internal static unsafe void baz()
  {
    _atexit_m(&bba);
  }

  /// <summary>
  /// Returns the shared message map from bbm and does not use the view pointer.
  /// </summary>
  internal static unsafe AFX_MSGMAP* bbl( CConPreviewView* e )
  {
    return bbm();
  }

  internal static unsafe CRuntimeClass* bbo()
  {
    return bxl();
  }

  internal static unsafe void bbx(CObject* pThis)
  {
  }

  /// <summary>
  /// Runs the selection only when bmd(e, true) returns true; otherwise it returns false and leaves
  /// *nActualRowsSelected unwritten.
  /// </summary>
  [return: MarshalAs(UnmanagedType.U1)]
  internal static unsafe bool bcb(CConRowsView* e, eSelectType eType, char* szRange, int* nActualRowsSelected, int nFindExact, int nFindAll)
  {
    var bResult = false;
    if (bmd(e, true))
    {
      bResult = bcc(e, eType, szRange, nActualRowsSelected, nFindExact, nFindAll);
    }

    return bResult;
  }

  /// <summary>
  /// Returns false for an unknown select type or an invalid target row. *nActualRowsSelected is
  /// reset to 0 first and is set again only by the branch that selects.
  /// </summary>
  [return: MarshalAs(UnmanagedType.U1)]
  internal static unsafe bool bcc(CConRowsView *pThis, eSelectType eType, char *szRange, int *nActualRowsSelected, int nFindExact, int nFindAll)
  {
    var bResult = true;
    var nNewRow = -1;

    // The current row and column are read before the selection is cleared, so a relative move
    // starts from the cell the user was on.
    int nCurRow = bgx(pThis);
    int nCurCol = bgw(pThis);
    *nActualRowsSelected = 0;

    bhi(pThis);
    // With no current cell, eCurrent and ePrev fall back to eFirst; otherwise ePrev would target
    // row -2.
    if (nCurRow == -1)
    {
      if (eType == eSelectType.eCurrent || eType == eSelectType.ePrev)
      {
        eType = eSelectType.eFirst;
      }
    }

    switch (eType)
    {
    case eSelectType.eAll:
      bhl(pThis);
      *nActualRowsSelected = bhc(pThis);
      break;
    case eSelectType.eFirst:
      nNewRow = 0;
      break;
    case eSelectType.eLast:
      // bha gives RowCount - 1, so an empty grid gives -1, which bhd rejects below.
      nNewRow = bha(pThis);
      break;
    case eSelectType.eCurrent:
      // eCurrent steps to the next row: from current row 4, eCurrent targets 5 and ePrev targets
      // 3.
      nNewRow = nCurRow + 1;
      break;
    case eSelectType.ePrev:
      nNewRow = nCurRow - 1;
      break;
    case eSelectType.eByNumber:
      // eByNumber first selects the rows given by the range text, and only runs the lookup on the
      // same text when no row was selected.
      bch(pThis, szRange, nActualRowsSelected);
      if (*nActualRowsSelected == 0)
        bResult = bcj(pThis, szRange, nActualRowsSelected, nFindExact, nFindAll);
      break;
    case eSelectType.eLookup:
      bResult = bcj(pThis, szRange, nActualRowsSelected, nFindExact, nFindAll);
      break;
    default:
      bResult = false;
      break;
    }

    // Only the single-row types are checked and applied here. eAll, eByNumber and eLookup have
    // already set their own count and result.
    if (eType == eSelectType.eFirst || eType == eSelectType.eLast || eType ==
      eSelectType.eCurrent || eType == eSelectType.ePrev)
    {
      // An out-of-range target, such as eCurrent on the last row (RowCount), makes the result
      // false and leaves the grid with no selection.
      if (bhd(pThis, nNewRow))
      {
        *nActualRowsSelected = 1;
        bhk(pThis, nNewRow, nNewRow, true);
        // Keeps the column the user was in; with no current column, bgy uses the first visible
        // column.
        if (nCurCol != -1)
        {
          bgu(pThis, nNewRow, nCurCol);
        }
        else
        {
          bgy(pThis, nNewRow);
        }
      }
      else
      {
        bResult = false;
      }
    }

    return bResult;
  }

  /// <summary>
  /// Uses the same bmd(e, true) guard as bcb, this time around bce.
  /// </summary>
  [return: MarshalAs(UnmanagedType.U1)]
  internal static unsafe bool bcd(CConRowsView* e, char* szColumn)
  {
    var bSel = false;
    if (bmd(e, true))
    {
      bSel = bce( e, szColumn);
    }

    return bSel;
  }

  /// <summary>
  /// These document hooks have empty bodies and do nothing.
  /// </summary>
  internal static unsafe void bdi( CDocument* e )
  {
  }

  internal static unsafe void bdj(CDocument* e)
  {
  }

  internal static unsafe void bdk(CDocument* e)
  {
  }

  internal static unsafe void bdl(CDocument* e)
  {
  }

  internal static unsafe void bdm(CDocument* e)
  {
  }

  internal static unsafe void bdn(CDocument* e)
  {
  }

  internal static unsafe CRuntimeClass* bds()
  {
    return byx();
  }

  internal static unsafe void bdz(CConRowsDoc* e)
  {
    byz((CDocument*)e);
  }

  /// <summary>
  /// Turns any nonzero result from bza into exactly 1.
  /// </summary>
  internal static unsafe int bea(CConRowsDoc* e)
  {
    return bza((CDocument*)e) != 0 ? 1 : 0;
  }

  internal static unsafe int bek(CMenu* e, uint nIDResource)
  {
    // Keeps only the low 16 bits of the ID, so 0x12345 becomes 0x2345, and widens the result for
    // the resource lookup.
    long resourceId = (uint)(ushort)nIDResource;
    // Type 4 is the Win32 RT_MENU resource type. The menu is loaded from the module that holds it,
    // and the handle is passed to bzp.
    return bzp(e, LoadMenuW(AfxFindResourceHandle(resourceId, 4L), resourceId));
  }

  internal static unsafe AFX_MSGMAP* bem(CConRowsFrame* e)
  {
    return ben();
  }

  internal static unsafe CRuntimeClass* bes() =>
    bzr() ;

  /// <summary>
  /// A_0 is not used; only bgc is called on the frame.
  /// </summary>
  internal static unsafe void bgb(CConRowsFrame* p, int A_0)
  {
    bgc(p);
  }

  /// <summary>
  /// Always returns 1 and does not read any of its arguments.
  /// </summary>
  internal static unsafe long bgd(CConRowsFrame* p, ulong wParam, long lParam)
  {
    return 1L;
  }

  internal static unsafe void bge(CConRowsFrame* p)
  {
  }

  /// <summary>
  /// Scales the base width of 400 by the factor from cat(0); a factor of 2.0 stores 800 in aep.
  /// </summary>
  internal static unsafe void bgg()
  {
    double scale = cat(0L);
    aep = (int)round(scale * 400d);
  }

  /// <summary>
  /// Scales the base of 310 by the factor from cau(0); a factor of 2.0 stores 620 in aeg.
  /// </summary>
  internal static unsafe void bgh()
  {
    double scale = cau(0L);
    aeg = (int)round(scale * 310d);
  }

  /// <summary>
  /// The factor argument is not read; the scale always comes from cat(0). For example, *value 10 at
  /// scale 1.5 returns 15.
  /// </summary>
  internal static unsafe int bgo(int* value, CAdUiHiDpi.dj factor)
  {
    double scale = cat(0L);
    double size = *value;
    return (int)round(size * scale);
  }

  /// <summary>
  /// Works the same way as bgo but uses cau(0), and the factor argument is likewise ignored.
  /// </summary>
  internal static unsafe int bgp(int* value, CAdUiHiDpi.dk factor)
  {
    double scale = cau(0L);
    double size = *value;
    return (int)round(size * scale);
  }

  /// <summary>
  /// Returns null when the host has no grid control; callers treat null as the reason to return
  /// their neutral value.
  /// </summary>
  internal static unsafe ConDataGridView bgr(CConRowsView* pThis)
  {
    ConDataGridControl pDataGrid = bpc(pThis);
    return pDataGrid==null ? null : pDataGrid.GetGridViewControl();
  }

  /// <summary>
  /// Both outputs are set to -1 first, so a false return always comes with -1, -1.
  /// </summary>
  [return: MarshalAs(UnmanagedType.U1)]
  internal static unsafe bool bgt(CConRowsView* pThis, int *nRow, int *nCol)
  {
    *nRow = -1;
    *nCol = -1;
    DataGridViewCell pCell;
    ConDataGridView pGrid= bgr( pThis );
    if (pGrid == null)
      return false;

    pCell = pGrid.CurrentCell;
    if (pCell == null)
      return false;

    *nRow = pCell.RowIndex;
    *nCol = pCell.ColumnIndex;

    return true;
  }

  /// <summary>
  /// Rejects any row or column outside the grid before moving. A rejected move returns false and
  /// leaves the current cell where it was.
  /// </summary>
  [return: MarshalAs(UnmanagedType.U1)]
  internal static unsafe bool bgu(CConRowsView* e, int nRow, int nCol)
  {
    var result = false;

    ConDataGridView pDataGridView= bgr(e);
    if (pDataGridView == null)
      return false;

    if (nRow >= 0 && nRow < pDataGridView.RowCount &&
      nCol >= 0 && nCol < pDataGridView.ColumnCount) result= pDataGridView.SetCurrentCellAndKeepSelection(nCol, nRow, true);
    
    return result;
  }

  // Start with 0
  internal static unsafe int bgv(CConRowsView* e)
  {
    // Returns -1 only when there is no grid; otherwise the grid's own FirstVisibleColumn value is
    // passed through.
    ConDataGridView pGrid = bgr(e);
    if (null == pGrid)
      return -1;
    return pGrid.FirstVisibleColumn;
  }

  // Start with 0
  internal static unsafe int bgw(CConRowsView* e)
  {
    // Returns -1 both when there is no grid and when there is no current cell.
    var result = -1;

    ConDataGridView pGrid = bgr(e);
    if (pGrid == null)
      return -1;

    var cell = pGrid.CurrentCell;
    if (cell != null)
    {
      result = cell.ColumnIndex;
    }
    return result;
  }

  // Start with 0
  internal static unsafe int bgx(CConRowsView* e)
  {
    // Returns -1 both when there is no grid and when there is no current cell.
    var nRow = -1;

    ConDataGridView pGrid = bgr(e);
    if (pGrid == null)
      return -1;

    var cell = pGrid.CurrentCell;
    if (cell != null)
    {
      nRow = cell.RowIndex;
    }

    return nRow;
  }

  /// <summary>
  /// Makes the given row current in the first visible column; bgu does the range checks, so a bad
  /// row or column leaves the grid unchanged.
  /// </summary>
  internal static unsafe void bgy(CConRowsView* e, int row)
  {
    ConDataGridView pGrid = bgr(e);
    if (null != pGrid)
    {
      var nCol = pGrid.FirstVisibleColumn;
      bgu(e, row, nCol);
    }
  }

  /// <summary>
  /// Scrolls the given row to the top of the display; an out-of-range row is ignored.
  /// </summary>
  internal static unsafe void bgz(CConRowsView* e, int row)
  {
    ConDataGridView pGrid = bgr(e);
    if (null != pGrid && row < pGrid.RowCount && row >= 0)
    {
      pGrid.FirstDisplayedScrollingRowIndex = row;
    }
  }

  internal static unsafe int bha(CConRowsView* e)
  {
    return bhc(e) - 1;
  }

  /// <summary>
  /// Gives the index of the add-new row only when the grid lets users add rows; otherwise -1.
  /// </summary>
  internal static unsafe int bhb(CConRowsView* e)
  {
    ConDataGridView pGrid = bgr(e);
    if (null == pGrid)
      return -1;

    if (pGrid.AllowUserToAddRows)
      return pGrid.NewRowIndex;
    else
      return -1;
  }

  internal static unsafe int bhc(CConRowsView* e)
  {
    ConDataGridView pGrid = bgr(e);
    if (null == pGrid)
      return 0;
    return pGrid.RowCount;
  }

  [return: MarshalAs(UnmanagedType.U1)]
  internal static unsafe bool bhd(CConRowsView* e, int row)
  {
    ConDataGridView pGrid = bgr(e);
    if (null == pGrid)
      return false;
    return row >= 0 && row < pGrid.RowCount;
  }

  internal static unsafe int bhe(CConRowsView* e)
  {
    ConDataGridView pGrid = bgr(e);
    if (null == pGrid)
      return 0;
    return pGrid.ColumnCount;
  }

  /// <summary>
  /// Returns col unchanged without any range check whenever a grid exists; only a missing grid
  /// gives -1.
  /// </summary>
  internal static unsafe int bhf(CConRowsView* e, int col)
  {
    ConDataGridView pGrid = bgr(e);
    return null != pGrid ? col : -1;
  }

  [return: MarshalAs(UnmanagedType.U1)]
  internal static unsafe bool bhh(CConRowsView* e, int col)
  {
    ConDataGridView pGrid = bgr(e);
    if (null == pGrid)
      return false;
    return col >= 0 && col < pGrid.ColumnCount;
  }

  internal static unsafe void bhi(CConRowsView* e)
  {
    ConDataGridView pGrid = bgr(e);
    if (null != pGrid)
      pGrid.ClearSelection();
  }

  /// <summary>
  /// Moves one row down unless already on the last row. With 3 rows, nRow 1 becomes 2 and nRow 2
  /// stays 2. That row is then selected and made current.
  /// </summary>
  internal static unsafe void bhj(CConRowsView* e,  int nRow)
  {
    if (nRow < bhc(e) - 1)
      nRow = nRow + 1;

    bhk(e, nRow, nRow, true);
    bgy(e, nRow);
  }

  /// <summary>
  /// Both ends must be valid rows, or nothing happens; bSelect is passed through to SelectRange.
  /// </summary>
  internal static unsafe void bhk(CConRowsView* e, int start, int finish, 
                                 [MarshalAs(UnmanagedType.U1)] bool bSelect)
  {
    ConDataGridView pGrid = bgr(e);
    if (null != pGrid && start >= 0 && start < pGrid.RowCount &&
      finish >= 0 && finish < pGrid.RowCount)
    {
      pGrid.SelectRange(start, finish, bSelect);
    }
  }

  /// <summary>
  /// Switches the selection mode to RowHeaderSelect before SelectAll, and the mode stays switched
  /// after this returns.
  /// </summary>
  internal static unsafe void bhl(CConRowsView* e)
  {
    ConDataGridView pGrid = bgr(e);
    if (null != pGrid)
    {
      pGrid.SetSelectionMode(DataGridViewSelectionMode.RowHeaderSelect);
      pGrid.SelectAll();
    }
  }

  /// <summary>
  /// Example: nUCol 1 becomes display position 0, which bho turns into a column index.
  /// </summary>
  internal static unsafe int bhn(CConRowsView* e, int nUCol)
  {
    // Integer cardinals count from 1
    return bho(e, nUCol - 1);
  }

  internal static unsafe int bho(CConRowsView* e, int nDispCol)
  {
    // Cardinal means not an index
    int nCol;
    ConDataGridView pGrid = bgr(e);
    if (null == pGrid)
      return -1;

    // FromDispIndex runs only for positions inside the column count; any other position gives -1.
    if (nDispCol >= 0 && nDispCol < pGrid.ColumnCount)
    {
      nCol = pGrid.FromDispIndex(nDispCol);
    }
    else
      nCol = -1;

    return nCol;
  }

  /// <summary>
  /// Converts a column index to its one-based display position, the reverse of bhn: a column with
  /// DisplayIndex 2 gives 3.
  /// </summary>
  internal static unsafe int bhp(CConRowsView* e, int nCol)
  {
    ConDataGridView pGrid = bgr(e);
    if (null == pGrid)
      return -1;

    return nCol >= 0 && nCol < pGrid.ColumnCount ?
      pGrid.Columns[nCol].DisplayIndex + 1 : -1;
  }

  internal static unsafe int bhq(CConRowsView* e, int nURow)
  {
    int nRow;
    ConDataGridView pGrid = bgr(e);
    if (null == pGrid)
      return -1;

    // A row _is_ an unsigned quantity.  A Cardinal is not. It would be 
    // better if we used a different term different from ordinal-positions
    // in the sequence.
    nRow = nURow - 1;
    // Example: nURow 1 gives row 0, and nURow 0 or RowCount + 1 gives -1.
    return nRow >= 0 && nRow < pGrid.RowCount ? nRow : -1;
  }

  /// <summary>
  /// Converts a zero-based row to a one-based number, the reverse of bhq: row 0 gives 1.
  /// </summary>
  internal static unsafe int bhr(CConRowsView* e, int nRow)
  {
    ConDataGridView pGrid = bgr(e);
    if (null == pGrid)
      return -1;

    return nRow >= 0 && nRow < pGrid.RowCount ? nRow + 1 : -1;
  }

  internal static unsafe int bhs(CConRowsView* e)
  {
    ConDataGridView pGrid = bgr(e);
    if (null == pGrid)
      return 0;

    return pGrid.MarkedRowsCount;
  }

  internal static unsafe void bht(CConRowsView* e, int nRGB)
  {
    // I cannot just set a style in the grid, because then all cells 
    // will be effected.
    // I have to set grid properties as per MarkedRowStyle property.
    ConDataGridView pGrid = bgr(e);
    if (null != pGrid)
    {
      var style = pGrid.MarkedRowStyle;
      // nRGB keeps red in the low byte, then green, then blue: 0x0000FF becomes red (255, 0, 0).
      var clr= Color.FromArgb((byte)nRGB, (byte)(nRGB >> 8), (byte)(nRGB >> 16));
      // The selection color is the per-channel complement of the back color, so red (255, 0, 0)
      // gets (0, 255, 255).
      var ncmp= ~nRGB; var cmp= Color.FromArgb((byte)ncmp, (byte)(ncmp >> 8), (byte)(ncmp >> 16));
      // The first call creates and attaches a new style. Later calls change the colors and redraw
      // only when the back color actually differs.
      if (null == style)
      {
        style = new DataGridViewCellStyle();
        style.BackColor = clr;
        style.SelectionBackColor = cmp;
        pGrid.MarkedRowStyle = style;
      }
      else if (style.BackColor != clr)
      {
        style.BackColor = clr;
        style.SelectionBackColor = cmp;
        pGrid.RedrawAllMarkedRows();
      }
    }
  }

  internal static unsafe void bhu(CConRowsView* e, int row)
  {
    ConDataGridView pGrid = bgr(e);
    if (null != pGrid)
      pGrid.AddMarkedRow(row);
  }

  internal static unsafe void bhv(CConRowsView* e)
  {
    ConDataGridView pGrid = bgr(e);
    if (null != pGrid)
      pGrid.ClearMarkedRows();
  }

  /// <summary>
  /// Copies in a bounds-checked way and returns errno codes: 0 on success, 22 (EINVAL) for a null
  /// pointer and 34 (ERANGE) for a short destination. A zero size returns 0 even when the pointers
  /// are null.
  /// </summary>
  internal static unsafe int bia(void *_Destination, ulong _DestinationSize, void *_Source,
                 ulong _SourceSize)
  {
    // copy _SourceSize bytes from _Source to _Destination
    if (_SourceSize == 0)
      return 0;
    else if (_Destination == null)
    {
      *_errno() = 22;
      _invalid_parameter_noinfo();
      return 22;
    }
    else if (_Source == null)
    {
      *_errno() = 22;
      _invalid_parameter_noinfo();
      return 22;
    }
    else if (_DestinationSize < _SourceSize)
    {
      *_errno() = 34;
      _invalid_parameter_noinfo();
      return 34;
    }
    else
    {
      // memmove is used so that overlapping source and destination ranges copy correctly.
      memmove(_Destination, _Source, _SourceSize);
      return 0;
    }
  }

  /// <summary>
  /// Sizes are byte counts at 8 bytes per object ID, so nCount 3 copies 24 bytes. Nothing is copied
  /// when nCount is 0 or negative.
  /// </summary>
  internal static unsafe void bjp(AcDbObjectId *pDest, int nBufLen, AcDbObjectId *pSource, int nCount,
        [MarshalAs(UnmanagedType.U1)] bool bSameBuffer)
  {
    // Buf length is count of longs, so have to multiply by length of long.
    // Count is objects, again multiply by length of object id objects.
    if (nCount > 0)
    {
      // The same-buffer case goes through bia, whose memmove handles overlap; separate buffers go
      // through bhz.
      if (bSameBuffer)
        bia(pDest, ( ulong ) nBufLen * 8, pSource, ( ulong ) nCount * 8);
      else
        bhz(pDest, ( ulong ) nBufLen * 8, pSource, ( ulong ) nCount * 8);
    }
  }

  internal static unsafe AFX_MSGMAP* bjw(CConRowsView* e)
  {
    return bjx();
  }

  // Grid Freeze support
  internal static unsafe void bjz(CConRowsView *e)
  {
    ConDataGridView gridView = bgr(e);
    if (gridView != null)
      gridView.OnFreezeColumns();
  }

  internal static unsafe void bka(CConRowsView *e)
  {
    ConDataGridView gridView = bgr(e);
    if (gridView != null)
      gridView.OnUnFreezeColumns();
  }

  /// <summary>
  /// Hides every selected column and clears its selected state, so a hidden column does not stay
  /// selected.
  /// </summary>
  internal static unsafe void bkb(CConRowsView* e)
  {
    ConDataGridView pGrid = bgr(e);
    if (pGrid!=null) {
      foreach( var item in pGrid.SelectedColumns )
      {
        var aCol = ( DataGridViewColumn ) item;
        aCol.Visible = false;
        aCol.Selected = false;
      }
    }
  }

  /// <summary>
  /// Makes every hidden column visible again; columns already visible are not touched.
  /// </summary>
  internal static unsafe void bkc( CConRowsView* e)
  {
    ConDataGridView pGrid = bgr(e);
    if (pGrid!=null) {
      foreach( var item in pGrid.Columns )
      {
        var aCol = ( DataGridViewColumn ) item;
        if (!aCol.Visible)
          aCol.Visible = true;
      }
    }
  }

  /// <summary>
  /// Each of these four wrappers passes one alignment option to bkh.
  /// </summary>
  internal static unsafe void bki( CConRowsView* e)
  {
    bkh(e, tagAlignOption.Option.ALIGN_L);
  }

  internal static unsafe void bkj( CConRowsView* e)
  {
    bkh(e, tagAlignOption.Option.ALIGN_R);
  }

  internal static unsafe void bkk( CConRowsView* e)
  {
    bkh(e, tagAlignOption.Option.ALIGN_C);
  }

  internal static unsafe void bkl( CConRowsView* e)
  {
    bkh(e, tagAlignOption.Option.ALIGN_S);
  }

  /// <summary>
  /// Forwards to box, the same call that bow uses to decide whether an event was handled.
  /// </summary>
  internal static unsafe void bko( CConRowsView* e)
  {
    box(e);
  }

  internal static unsafe void bkp(CConRowsView *e)
  {
    ConDataGridView pGrid = bgr(e);
    // Editing starts only if adding rows is allowed, both the new-row index and the first visible
    // column are nonnegative, bod(e) returns true and the move succeeds.
    if (pGrid!=null && pGrid.AllowUserToAddRows)
    {
      var newRow = pGrid.NewRowIndex;
      if (newRow >= 0)
      {
        var col = pGrid.FirstVisibleColumn;
        if (col >= 0)
        {
          // bod is checked before the move; when bod returns false, the current cell does not
          // change.
          if (bod( e) && pGrid.SetCurrentCellAndKeepSelection(col, newRow, true))
          {
            pGrid.BeginEdit(true);
          }
        }
      }
    }
  }

  internal static unsafe void bks(CConRowsView* e)
  {
    ConDataGridView pGrid= bgr(e);
    if (pGrid!=null)
      pGrid.OnEditCopy();
  }

  internal static unsafe void bku(CConRowsView* e)
  {
    ConDataGridView pGrid= bgr(e);
    if (pGrid!=null)
      pGrid.OnEditCut();
  }

  internal static unsafe void bkv(CConRowsView* e)
  {
    ConDataGridView pGrid= bgr(e);
    if (pGrid!=null)
      pGrid.OnEditClear();
  }

  internal static unsafe void bkw(CConRowsView* e)
  {
    ConDataGridView pGrid= bgr(e);
    if (pGrid!=null)
      pGrid.OnEditEdit();
  }

  /// <summary>
  /// Makes the first displayed selected column current in the current row, or in row 0 when there
  /// is no current cell. bkz runs only if that move succeeded.
  /// </summary>
  internal static unsafe void bla(CConRowsView *e)
  {
    ConDataGridView pGrid= bgr(e);
    if (pGrid != null)
    {
      var newIndex = pGrid.FirstDisplaySelectedColumnIndex;
      // Have to have a row otherwise current cell is always null
      if (newIndex != -1 && pGrid.Rows.Count > 0)
      {
        var row = pGrid.CurrentCell == null ? 0 : pGrid.CurrentCell.RowIndex;
        if (pGrid.SetCurrentCellAndKeepSelection(newIndex, row, true))
          bkz(e);
      }
    }
  }

  /// <summary>
  /// Follows the same steps as bla but calls blb after a successful move.
  /// </summary>
  internal static unsafe void blc( CConRowsView* e)
  {
    ConDataGridView pGrid= bgr(e);
    if (pGrid != null)
    {
      var newIndex = pGrid.FirstDisplaySelectedColumnIndex;
      // Have to have a row otherwise current cell is always null
      if (newIndex != -1 && pGrid.Rows.Count > 0)
      {
        var row = pGrid.CurrentCell == null ? 0 : pGrid.CurrentCell.RowIndex;
        if (pGrid.SetCurrentCellAndKeepSelection(newIndex, row, true))
          blb(e);
      }
    }
  }

  /// <summary>
  /// Gets the frame through bye on the view's window and forwards to bfo; blg and blh do the same
  /// with bfp and bfq.
  /// </summary>
  internal static unsafe void blf(CConRowsView* e)
  {
    bfo((CConRowsFrame*)bye((CWnd*)e));
  }

  internal static unsafe void blg(CConRowsView* e)
  {
    bfp((CConRowsFrame*)bye((CWnd*)e));
  }

  internal static unsafe void blh(CConRowsView* e)
  {
    bfq((CConRowsFrame*)bye((CWnd*)e));
  }

  internal static unsafe void blm( CConRowsView* e)
  {
    bis(e, true);
  }

  internal static unsafe void bln( CConRowsView* e)
  {
    bja(e, true);
  }

  internal static unsafe void blo( CConRowsView* e)
  {
    biy(e);
  }

  internal static unsafe void blr(CComboColor* pThis)
  {
    cei((CAcUiComboBox*)pThis);
  }

  /// <summary>
  /// Builds an HRESULT from the Win32 error code the way HRESULT_FROM_WIN32 does. Codes that are
  /// zero or negative as int pass unchanged; others keep their low 16 bits and gain 0x80070000.
  /// Error 5 becomes 0x80070005, and error 14 becomes 0x8007000E, so bax raises the memory
  /// exception.
  /// </summary>
  internal static void bmg()
  {
    uint error = GetLastError();
    uint hr;
    if ((int)error <= 0)
      hr = error;
    else
      hr = (error & 0xFFFFu) | 0x80070000u;
    bax((int)hr);
  }

  internal static unsafe CRuntimeClass* bmr() => cfy();

  /// <summary>
  /// On an update, the frame is refreshed through bgc before bne runs on the view.
  /// </summary>
  internal static unsafe void bnd(CConRowsView* e, CView* pSender, long lHint, CObject* pHint)
  {
    bgc((CConRowsFrame*)bye((CWnd*)e));
    bne(e);
  }

  internal static unsafe void bnr( CConRowsView* e )
  {
    // The shared host grid is closed before the base view handler cgh runs.
    ConRowsViewHost.Instance.CloseDataGrid();

    cgh((CView*)e);
  }

  internal static unsafe void bns( CConRowsView* e,  uint nType,  int cx,  int cy )
  {
    // SIZE_MINIMIZED is the Win32 WM_SIZE value; when minimized, the host is not resized.
    const uint SIZE_MINIMIZED = 1;
    if (nType != SIZE_MINIMIZED)
    {
      ConRowsViewHost.Instance.OnSize(cx, cy);
    }
  }

  internal static unsafe void bou( CConRowsView* e, CDC* pDC )
  {
    cgd((CView*)e, pDC);
  }

  internal static unsafe void bow( CConRowsView* p, object sender, HandledEventArgs e )
  {
    // box runs only for events not yet handled, and the event is marked handled only when box
    // returns true.
    if(!e.Handled && box( p ))
      e.Handled = true;
  }

  /// <summary>
  /// pThis is not used; the grid always comes from the ConRowsViewHost singleton.
  /// </summary>
  internal static unsafe ConDataGridControl bpc(CConRowsView* pThis)
  {
    var gridManager = ConRowsViewHost.Instance;
    return gridManager.DataGrid;
  }

  [System.Security.SecuritySafeCritical]
  internal static unsafe CConRowsView.delegate_proxy_type bpi(ai* ai)
  {
    // The 8 bytes at ai hold a GCHandle value; the handle's target is cast to the delegate type
    // and returned.
    GCHandle handle = GCHandle.FromIntPtr(new IntPtr(*(long*)ai));
    return (CConRowsView.delegate_proxy_type)handle.Target;
  }

  [System.Security.SecuritySafeCritical]
  internal static unsafe CConRowsView.delegate_proxy_type bpj(ai* ai)
  {
    GCHandle handle = GCHandle.FromIntPtr(new IntPtr(*(long*)ai));
    return (CConRowsView.delegate_proxy_type)handle.Target;
  }

  [System.Security.SecurityCritical]
  [System.Diagnostics.DebuggerStepThrough]
  internal static unsafe ai* bpk(ai* ai, CConRowsView.delegate_proxy_type obj)
  {
    GCHandle handle = GCHandle.FromIntPtr(new IntPtr(*(long*)ai));
    handle.Target = obj;
    return ai;
  }

  /// <summary>
  /// Frees the handle and then zeroes the slot, so the slot no longer holds the freed handle value.
  /// </summary>
  [System.Security.SecurityCritical]
  [System.Diagnostics.DebuggerStepThrough]
  internal static unsafe void bpl(ai* ai)
  {
    GCHandle handle = GCHandle.FromIntPtr(new IntPtr(*(long*)ai));
    handle.Free();
    *(long*)ai = 0L;
  }

  /// <summary>
  /// Allocates a handle with a null target and stores it in the slot. bpk then sets the target, bpi
  /// and bpj read it, and bpl releases it.
  /// </summary>
  [System.Security.SecuritySafeCritical]
  [System.Diagnostics.DebuggerStepThrough]
  internal static unsafe ai* bpm(ai* ai)
  {
    IntPtr ptr = GCHandle.ToIntPtr(GCHandle.Alloc(null));
    *(long*)ai = (long)ptr;
    return ai;
  }

  /// <summary>
  /// Frees pBuff only when it is a separate allocation rather than the fixed buffer;
  /// nFixedBufferLength is not read.
  /// </summary>
  internal static unsafe void bpu(char* pBuff, char* pszFixedBuffer, int nFixedBufferLength)
  {
    if (pBuff != pszFixedBuffer)
    {
      free(pBuff);
    }
  }

  internal static unsafe CRuntimeClass* bqd()
  {
    return cgq();
  }

  internal static unsafe int bqi(CColumnSortDlg* e, tagCREATESTRUCTW * lpCreateStruct)
  {
    // A -1 result from chl makes window creation fail with -1.
    if ((int)chl((CWnd*)e) == -1)
      return -1;

    // After creation succeeds, cag is called on the window with the constants shown, and success
    // is reported with 0.
    cag((CWnd*)e, 0u, 0x40000u, 0u);
    return 0;
  }

  /// <summary>
  /// Passes data exchange on to the base dialog's cgv.
  /// </summary>
  internal static unsafe void bqj(CColumnSortDlg* e, CDataExchange* pDX)
  {
    cgv((CAcUiDialog*)e, pDX);
  }

  internal static unsafe AFX_MSGMAP* bql(CColumnSortDlg *e)
  {
    return bqm();
  }
}
#pragma warning restore 0109, 0169, 1591, 8981
