using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows.Forms;

namespace Autodesk.AutoCAD.AcDxPublishUi {
public class ExListView : System.Windows.Forms.ListView {

#region API / p/invoke

	public delegate void CellEditEventHandler (object sender, ListViewCellEditEventArgs ea);

	// Window messages
	protected const int NM_RCLICK					= -5;
	protected const int WM_KEYDOWN					= (0x0100);
	protected const int WM_NOTIFY					= 0x004E;
	protected const int WM_LBUTTONDOWN				= (0x0201);
	protected const int WM_LBUTTONUP				= (0x0202);
	protected const int VK_LSHIFT					= 160;
	protected const int VK_RSHIFT					= 161;
	protected const int VK_LCONTROL					= 162;
	protected const int VK_RCONTROL					= 163;

	protected static int WM_AFTER_ITEM_CHECK = 0;
	protected static int WM_HIDE_CH_TEXTBOX = 0;

	// Custom Draw
	protected const int WM_ERASEBKGND				= 0x0014;

	protected const int CDDS_PREPAINT				= 0x00000001;
	protected const int CDDS_ITEM					= 0x00010000;
	protected const int CDDS_SUBITEM				= 0x00020000;
	protected const int CDDS_ITEMPREPAINT			= (CDDS_ITEM | CDDS_PREPAINT);
	protected const int CDDS_SUBITEMPREPAINT		= (CDDS_SUBITEM | CDDS_PREPAINT);

	protected const int CDRF_NOTIFYITEMDRAW			= 0x00000020;
	protected const int CDRF_DODEFAULT				= 0x00000000;
	protected const int CDRF_NOTIFYSUBITEMDRAW		= 0x00000020;

	// Reflected messages
	protected const int WM_USER						= 0x0400;
	protected const int WM_REFLECT					= WM_USER + 0x1c00;
	protected const int OCM__BASE					= WM_USER + 0x1c00;
	protected const int OCM_NOTIFY					= OCM__BASE + 78;
	
	protected const int NM_FIRST					= 0;
	protected const int NM_CUSTOMDRAW				= NM_FIRST - 12;
	
	// Header notifications
	protected const int HDN_FIRST					= -300;
	protected const int HDN_DIVIDERDBLCLICKA		= (HDN_FIRST - 5);
	protected const int HDN_DIVIDERDBLCLICKW		= (HDN_FIRST - 25);

	protected const int SB_HORZ						= 0;
	protected const int SB_VERT						= 1;

	protected const int GWL_WNDPROC					= -4;
	protected const int GWL_HINSTANCE				= -6;
	protected const int GWL_HWNDPARENT				= -8;
	protected const int GWL_STYLE					= -16;
	protected const int GWL_EXSTYLE					= -20;
	protected const int GWL_USERDATA				= -21;
	protected const int GWL_ID						= -12;

	protected const int DWL_MSGRESULT				= 0;
	protected const int DWL_DLGPROC					= 4;
	protected const int DWL_USER					= 8;

	protected static int LVM_FIRST					= 0x1000;			// ListView messages
	protected static int LVM_GETHEADER				= LVM_FIRST + 31;
	protected static int LVM_SETCOLUMNORDERARRAY	= LVM_FIRST + 58;
	protected static int LVM_GETCOLUMNORDERARRAY	= LVM_FIRST + 59;
	protected static int LVM_SETCOLUMN				= LVM_FIRST + 96;
	protected static int LVM_HITTEST				= LVM_FIRST + 18;
	protected static int LVM_SCROLL					= LVM_FIRST + 20;

	protected static int LVCF_FMT					= 0x0001;
	protected static int LVCF_IMAGE					= 0x0010;

	protected static int LVCFMT_IMAGE				= 0x0800;
	protected static int LVCFMT_BITMAP_ON_RIGHT		= 0x1000;
	protected static int LVCFMT_RIGHT				= 0x0001;
	protected static int LVCFMT_JUSTIFYMASK			= 0x0003;
	protected static int LVCFMT_COL_HAS_IMAGES		= 0x8000;

	protected static int LVSIL_NORMAL				= 0;
	protected static int LVSIL_SMALL				= 1;
	protected static int LVSIL_STATE				= 2;

	protected const long WS_VSCROLL					=  0x00200000L;
	protected const long WS_HSCROLL					=  0x00100000L;

	protected const int WM_HSCROLL					= 0x0114;
	protected const int WM_VSCROLL					= 0x0115;
	protected const int WM_SIZE						= 0x0005;

	protected static int HDM_FIRST					= 0x1200;			// Header messages
	protected static int HDM_HITTEST				= HDM_FIRST + 6;
	protected static int HDM_GETITEMRECT			= HDM_FIRST + 7;
	protected static int HDM_SETIMAGELIST			= HDM_FIRST + 8;
	private const int HDN_BEGINDRAG					= HDN_FIRST - 10;
	private const int HDN_ITEMCHANGINGA				= HDN_FIRST - 0;	// From commctrl.h
	private const int HDN_ITEMCHANGINGW				= HDN_FIRST - 20;	// From commctrl.h

	protected static int HDM_SETBITMAPMARGIN		= HDM_FIRST + 20;

	[DllImport("user32.dll", EntryPoint="SendMessage")]
	protected static extern IntPtr SendMessage(IntPtr hWnd, int msg, IntPtr wParam, IntPtr lParam);
	[DllImport("user32.dll", EntryPoint="SendMessage")]
	protected static extern int SendMessageHitTest(IntPtr hWnd, int msg, IntPtr wParam, ref HD_HITTESTINFO hti);
	[DllImport("user32.dll", EntryPoint="SendMessage")]
	protected static extern bool SendMessageSetColumn(IntPtr hWnd, int msg, IntPtr wParam, ref LVCOLUMN lvc);
	[DllImport("user32.dll", EntryPoint="SendMessage")]
	protected static extern bool SendMessageGetItemRect(IntPtr hWnd, int msg, int wparam, ref RECT rect);
	[DllImport("user32.dll", EntryPoint="SendMessage")]
	protected static extern int SendMessageItemHitTest(IntPtr hWnd, int msg, IntPtr wParam, ref LVHITTESTINFO hti);
	[DllImport("user32.dll", EntryPoint="PostMessage")]
	protected static extern bool PostMessage(IntPtr hWnd, int msg, IntPtr wParam, IntPtr lParam);
	[DllImport("user32.dll", EntryPoint="GetMessagePos")]
	static extern uint api_GetMessagePos();

	[DllImport("user32.dll", EntryPoint="ChildWindowFromPoint")]
	protected static extern IntPtr ChildWindowFromPoint(IntPtr hWndParent, POINT Point);
	[DllImport("user32.dll", EntryPoint="GetClassName")]
	static extern int GetClassName(IntPtr hWnd, StringBuilder lpString, int nMaxCount);

	[DllImport("user32.dll", EntryPoint="ScreenToClient")]
	protected static extern bool ScreenToClient(IntPtr hWnd, ref POINT lpPoint);
	[DllImport("user32.dll", EntryPoint="GetKeyState")]
	protected static extern int GetKeyState(int nVirtKey);
	[DllImport("user32.dll", EntryPoint="RegisterWindowMessage")]
	protected static extern int RegisterWindowMessage(string lpString);
	[DllImport("user32.dll", EntryPoint="GetScrollPos")]
	protected static extern IntPtr GetScrollPos(IntPtr hwnd, int n);

	[DllImport("user32.dll", EntryPoint="GetWindowLong")]
	protected static extern long GetWindowLong(IntPtr hwnd, int nIndex);

	protected static string GetClassName(IntPtr h) {
		StringBuilder ob = new StringBuilder(512);		// big like MAX_PATH for unc paths
		GetClassName(h, ob, ob.MaxCapacity);
		return ob.ToString();
	}

	protected static Point GetMessagePos() {
		uint pos = api_GetMessagePos();
		return new Point(LOWORD(pos), HIWORD(pos));
	}

	protected static int LOWORD(uint val) {
		return (int)(val & 0x0000FFFF);
	}

	protected static int HIWORD(uint val) {
		return (int)(val >> 16);
	}
	protected struct NMHEADER {
		public NMHDR hdr;
		public int iItem;
		public int iButton;
		public IntPtr pitem;
	}

	protected struct NMHDR {
		public IntPtr hwndFrom;
		public IntPtr idFrom;
		public int code;
	}

	protected struct NMCUSTOMDRAW {
		public NMHDR hdr;
		public int dwDrawStage;
		public IntPtr hdc;
		public RECT rc;
		public IntPtr dwItemSpec;
		public int uItemState;
		public IntPtr lItemlParam;
	}

	protected struct NMLVCUSTOMDRAW {
		public NMCUSTOMDRAW nmcd;
		public uint clrText;
		public uint clrTextBk;
		public int iSubItem;
	}

	public struct RECT {
		public int left;
		public int top;
		public int right;
		public int bottom;
	}

	protected struct POINT {
		public POINT(Point p) {
			x = p.X;
			y = p.Y;
		}
		public int x, y;
	}

	protected struct LVHITTESTINFO {	// From commctrl.h
		public POINT pt;
		public int flags;
		public int iItem;
		public int iSubItem;
	}

	protected struct HD_HITTESTINFO {	// From commctrl.h
		public POINT pt;
		public int flags;
		public int iItem;
	}

	protected struct LVCOLUMN {			// From commctrl.h
		public int mask;
		public int fmt;
		public int cx;
		public IntPtr pszText;
		public int cchTextMax;
		public int iSubItem;
		public int iImage;
		public int iOrder;
	}
#endregion

protected ExColumnHeaderCollection m_columns;
protected bool m_sortOnColumnClick = true;
protected System.Windows.Forms.SortOrder m_sortOrder = System.Windows.Forms.SortOrder.None;
protected int m_sortColumn = -1;
protected int m_lastRightClickedColumn = -1;
protected ContextMenuStrip m_headerContextMenu;
protected ArrayList m_filteredColumns = new ArrayList();
protected const int MIN_VISIBLE_WIDTH = 4;

// Image list used for header ordering images in column header
protected ImageList m_imageList;
protected int m_imageIndexAscending = 0;
protected int m_imageIndexDescending = 1;
private bool m_imageListInitialized = false;

// Textbox for header editing
protected TextBox m_textbox;
private IButtonControl m_holdAcceptButton;
private IButtonControl m_holdCancelButton;
private string m_originalText;

private bool _doubleClickActivation = false;
public bool DoubleClickActivation
{
	get => _doubleClickActivation;
	set => _doubleClickActivation = value;
}

#region Event Handlers

// User right-clicks the column header
public event ColumnClickEventHandler ColumnRightClick;

// User RIGHT-clicks the column header and edit the labels
public event LabelEditEventHandler BeforeColumnLabelEdit;
public event LabelEditEventHandler AfterColumnLabelEdit;
public event LabelEditEventHandler HideColumnLabelEdit;

// New API; allows user to edit cells in a column
public event CellEditEventHandler BeforeCellEdit;
public event CellEditEventHandler AfterCellEdit;
public event CellEditEventHandler HideCellEdit;

// This event accounts for re-labeling all updated items
public event ItemCheckEventHandler AfterItemCheck;

#endregion

public ExListView () : base () {
	m_columns = new ExColumnHeaderCollection (this, base.Columns);
	InitImageList ();
	// The message ids are registered once per process and shared by all instances;
	// RegisterWindowMessage returns the same id for the same string.
	if (WM_AFTER_ITEM_CHECK == 0)
		WM_AFTER_ITEM_CHECK = RegisterWindowMessage ("AcDx_WM_AFTER_ITEM_CHECK");
	if (WM_HIDE_CH_TEXTBOX == 0)
		WM_HIDE_CH_TEXTBOX = RegisterWindowMessage ("AcDx_WM_HIDE_CH_TEXTBOX");
}

protected override void Dispose (bool disposing) {
	// Get rid of the textbox
	if (disposing) {
		if (m_textbox != null) {
			m_textbox.Dispose ();
			m_textbox = null;
		}
	}
	base.Dispose (disposing);
}

// Overrides

public virtual ExColumnHeaderCollection Columns {
	get { return m_columns; }
}

protected override void OnColumnClick (ColumnClickEventArgs e) {

	// Column editing in progress; algorithm is:
	// 1. user initiates a column-label edit
	// 2. textbox is shown to allow user to edit the column label
	// 3. if the user clicks the column header to set the sort order, this confuses the UI
	//    because the sort through code changes the size and position of the seap and textbox
	//    nad hence the UI falls over. Let's prevent this here ...
	if (m_textbox != null && m_textbox.Visible)
		return;

	base.OnColumnClick (e);
	if ( m_sortOnColumnClick ) {
		ToggleSortOrder (e.Column);
		Sort ();
	} else {
		m_sortColumn = -1;
	}
}

public virtual bool SortOnColumnClick {
	get { return m_sortOnColumnClick; }
	set {
		m_sortOnColumnClick = value;
		if ( !m_sortOnColumnClick ) {
			SetColumnSortImage (m_sortColumn, System.Windows.Forms.SortOrder.None);
			Sorting = System.Windows.Forms.SortOrder.None;
			m_sortColumn = -1;
		}
	}
}

public virtual int SortColumn {
	get { return m_sortColumn; }
	set {
		// The image is updated before the index changes because it needs the old index to clear
		// that column's arrow.
		UpdateColumnSortImage (m_sortColumn, value);
		m_sortColumn = value;
	}
}
public virtual System.Windows.Forms.SortOrder Sorting {
	get { return m_sortOrder; }
	set {
		// While this control sorts by column, base.Sorting is forced to None so the native list
		// does not also sort itself by item text; the chosen order is kept in m_sortOrder.
		if ( !m_sortOnColumnClick )
			base.Sorting = value;
		else if ( base.Sorting != System.Windows.Forms.SortOrder.None )
			base.Sorting = System.Windows.Forms.SortOrder.None;
		m_sortOrder = value;
		// Refresh the sort image of the current sort column
		if ( m_sortColumn >= 0 )
			UpdateColumnSortImage (m_sortColumn, m_sortColumn);
	}
}

protected virtual void UpdateColumnSortImage (int oldIndex, int newIndex) {
	if(newIndex != oldIndex)
		SetColumnSortImage (oldIndex, System.Windows.Forms.SortOrder.None);
	// A negative new index only clears the old arrow.
	if (newIndex < 0)
		return;
	SetColumnSortImage (newIndex, Sorting);
	// The sorted column is the one kept in m_filteredColumns, so at most one column, the current
	// sort column, is listed there by this method.
	m_filteredColumns.Remove (oldIndex);
	if (!m_filteredColumns.Contains (newIndex))
		m_filteredColumns.Add (newIndex);
}

protected virtual void ToggleSortOrder (int index) {
	// Clicking the current ascending column flips it to descending; any other click, including on
	// a new column, starts ascending.
	if ( Sorting == System.Windows.Forms.SortOrder.Ascending && m_sortColumn == index )
		Sorting = System.Windows.Forms.SortOrder.Descending;
	else
		Sorting = System.Windows.Forms.SortOrder.Ascending;
	// SortColumn is set after Sorting so the arrow drawn on the new column already shows the new
	// direction.
	SortColumn = index;
}


// Manual sort
public virtual void Sort () {
	// With sorting on column click turned off, the base ListView sorting is used with its own
	// comparer.
	if (!m_sortOnColumnClick) {
		base.Sort ();
		return;
	}
	if (m_sortColumn < 0)
		return;

	// Install the comparer on first use (which sorts the items); afterwards sort with it
	if ( base.ListViewItemSorter == null ) {
		base.ListViewItemSorter = new ListItemComparer (this);
	} else {
		base.Sort ();
	}
}

private class ListItemComparer : IComparer {
	private ExListView m_lv;

	public ListItemComparer (ExListView lv) { m_lv = lv; }

	public int Compare (Object x, Object y) {

		ListViewItem lvitemX = x as System.Windows.Forms.ListViewItem;
		ListViewItem lvitemY = y as System.Windows.Forms.ListViewItem;

		string sX = GetListViewItemText (lvitemX, m_lv.SortColumn);
		string sY = GetListViewItemText (lvitemY, m_lv.SortColumn);

		// An ugly hack to sort on checkmark if column index == 0 AND
		// the sub item strings are empty
		int nRetVal;
		// When both texts of the first column are empty, rows are ordered by their check box
		// instead, unchecked before checked in ascending order.
		if (m_lv.SortColumn == 0 && sX.Length == 0 && sY.Length == 0) {
			if (lvitemX.Checked == lvitemY.Checked)
				nRetVal = 0;
			else if (lvitemX.Checked)
				nRetVal = 1;
			else
				nRetVal = -1;
		} else {
			// Use ordinal string sorting as default
			nRetVal = String.Compare (sX, sY, StringComparison.Ordinal);
		}
	
		// Descending is the ascending result with its sign flipped.
		if ( m_lv.Sorting == System.Windows.Forms.SortOrder.Descending )
			return -1 * nRetVal;
		else
			return nRetVal;
	}
}

/// <summary>
/// Column 0 is the item's own text; other columns read the subitem of the same index, which must
/// exist or the indexer throws.
/// </summary>
protected static string GetListViewItemText (ListViewItem lvi, int colIndex) {
	string strVal;
	if (colIndex == 0)
		strVal = lvi.Text;
	else
		strVal = lvi.SubItems[colIndex].Text;
	return strVal;
}

protected virtual void InitImageList () {
	if (m_imageListInitialized)
		return;
	m_imageListInitialized = true;
	
	// Image height is based on the font height of the control
	int fontHeight = FontHeight / 2 + 1;

	// The root point size of the square image
	int root = 0;
	// Size of image is based on font height
	int size = fontHeight - root * 2;

	// We need to add some space after the image for better display
	// We do this by making the bitmap wider than it is high

	if (m_imageList == null)
		m_imageList = new System.Windows.Forms.ImageList();

	// The bitmap is 5 pixels wider than the triangle, leaving a gap between arrow and header text.
	m_imageList.ImageSize = new Size (fontHeight + 5, fontHeight);

	// Create the images and add to image list
	Brush br = System.Drawing.Brushes.SlateGray;
	Bitmap bitmap = new Bitmap (fontHeight + 5, fontHeight);
	using ( Graphics g = Graphics.FromImage (bitmap) ) {
		Point[] points = new Point [3];
		points [0] = new Point (size / 2 + root, root);
		points [1] = new Point (size + root, size + root);
		points [2] = new Point (root, size + root);
		g.FillPolygon (br, points);
	}
	m_imageList.Images.Add (bitmap);
	m_imageIndexAscending = m_imageList.Images.Count - 1;

	bitmap = new Bitmap (fontHeight + 5, fontHeight);
	using ( Graphics g = Graphics.FromImage (bitmap) ) {
		Point[] points = new Point [3];
		points [0] = new Point (size / 2 + root, size + root);
		// The descending triangle is inset by one pixel at the top and right edge.
		points [1] = new Point (size + root - 1, root + 1);
		points [2] = new Point (root, root + 1);
		g.FillPolygon (br, points);
	}
	m_imageList.Images.Add (bitmap);
	m_imageIndexDescending = m_imageList.Images.Count - 1;
}

protected virtual void SetColumnSortImage (int columnIndex, SortOrder order) {
	// Get the column header control handle
	IntPtr hdr = SendMessage (Handle, LVM_GETHEADER, IntPtr.Zero, IntPtr.Zero);
	if (hdr == IntPtr.Zero) {
		return;
	}
		
	// Add some bitmap margins between the sort image and text
	IntPtr wParam = new IntPtr (2);
	// The wParam of 2 sets the margin, in pixels, between the header bitmap and its text.
	SendMessage (hdr, HDM_SETBITMAPMARGIN, wParam, IntPtr.Zero);

	// Set the image list of header - this will give us images
	// for the column headers
	SendMessage (hdr, HDM_SETIMAGELIST, IntPtr.Zero, m_imageList.Handle);

	LVCOLUMN lvcol = new LVCOLUMN ();

	// Initialize column structure
	// We are setting up the image index here
	lvcol.mask = LVCF_FMT | LVCF_IMAGE;
	// The mask sends only format and image, so the column's text, width and order are kept.
	lvcol.fmt = LVCFMT_IMAGE | LVCFMT_BITMAP_ON_RIGHT;

	// Set the image depending on order
	switch ( order ) {
	case SortOrder.Ascending:
		lvcol.iImage = m_imageIndexAscending;
		break;
	case SortOrder.Descending:
		lvcol.iImage = m_imageIndexDescending;
		break;
	case SortOrder.None:
		// An image index of -1 removes the arrow from the column.
		lvcol.iImage = -1;			// reset the icon
		break;
	// Any other order value changes nothing.
	default:
		return;
	}

	lvcol.cchTextMax = 0;
	lvcol.cx = 0;
	lvcol.iOrder = 0;
	lvcol.iSubItem = 0;
	lvcol.pszText = IntPtr.Zero;

	// Send the message
	IntPtr wp = new IntPtr (columnIndex);
	SendMessageSetColumn (Handle, LVM_SETCOLUMN, wp, ref lvcol);
}

private float GetColumnHeaderWidth(int columnIndex)
{
	float maxWidth = 0.0F;

	using (System.Drawing.StringFormat stringFormat = new System.Drawing.StringFormat(System.Drawing.StringFormat.GenericTypographic))
	{
		using (System.Drawing.Graphics graphics = System.Drawing.Graphics.FromHwnd(this.Handle))
		{
			string text = m_columns[columnIndex].Text;
			System.Drawing.SizeF textSize = graphics.MeasureString(text, this.Font, 500, stringFormat);
			maxWidth = textSize.Width;

			// factor in width of sort image if present
			if(m_imageList != null)
				maxWidth +=m_imageList.ImageSize.Width + 10;
		}
	}
	return maxWidth;
}
public virtual int GetMaxCellWidth (int columnIndex, bool bIncludeHeader) {

	float maxWidth = 0.0F;

	using ( System.Drawing.StringFormat stringFormat = new System.Drawing.StringFormat(System.Drawing.StringFormat.GenericTypographic) )
	{
		using ( System.Drawing.Graphics graphics = System.Drawing.Graphics.FromHwnd(this.Handle) )
		{
			if ( bIncludeHeader ) {
				maxWidth = GetColumnHeaderWidth(columnIndex);
			}

			foreach (System.Windows.Forms.ListViewItem item in Items)
			{
				string text = GetListViewItemText(item, columnIndex);
				System.Drawing.SizeF textSize = graphics.MeasureString(text, this.Font, 500, stringFormat);
				if (textSize.Width > maxWidth)
					maxWidth = textSize.Width;
			}
		}
	}

	// 10 pixels of padding are added to the widest text. Example: a widest measured text of 83.6
	// gives 93.
	return (int) maxWidth + 10;
}

// Indices in display order

public virtual int [] GetColumnIndicesInDisplayOrder () {
	int nColumns = Columns.Count;
	if (nColumns == 0)
		return new int [0];

	GCHandle gcHandle = new GCHandle ();
	try {
		int [] indices = new int [nColumns];
		// The array is pinned so its address stays valid while the native control writes the order
		// into it.
		gcHandle = GCHandle.Alloc (indices, GCHandleType.Pinned);
		IntPtr pAry = Marshal.UnsafeAddrOfPinnedArrayElement (indices, 0 /* index */);
		IntPtr wp = new IntPtr (nColumns);
		IntPtr retVal = SendMessage (Handle, LVM_GETCOLUMNORDERARRAY, wp, pAry);
		// A zero result from the message means failure, and null is returned;
		// GetColumnHeadersInDisplayOrder reads Length from this result.
		if (retVal == IntPtr.Zero)	// FALSE
			return null;
		return indices;
	} finally {
		if (gcHandle.IsAllocated)
			gcHandle.Free ();
	}
}

public virtual void SetColumnIndicesInDisplayOrder (int [] indices) {
	int nColumns = Columns.Count;
	if (nColumns == 0)
		return;

	GCHandle gcHandle = new GCHandle ();
	try {
		gcHandle = GCHandle.Alloc (indices, GCHandleType.Pinned);
		IntPtr pAry = Marshal.UnsafeAddrOfPinnedArrayElement (indices, 0 /* index */);
		// The count sent is the current number of columns, so the array must hold at least that
		// many entries.
		IntPtr wp = new IntPtr (nColumns);
		SendMessage (Handle, LVM_SETCOLUMNORDERARRAY, wp, pAry);
	} finally {
		if (gcHandle.IsAllocated)
			gcHandle.Free ();
	}
}

// In Display Order

public virtual ExColumnHeader [] GetColumnHeadersInDisplayOrder () {
	int [] aryColumnIndices = GetColumnIndicesInDisplayOrder ();
	int nColumns = aryColumnIndices.Length;
	ExColumnHeader [] cols = new ExColumnHeader [nColumns];
	for (int idx = 0; idx < nColumns; idx++)
		cols [idx] = m_columns [aryColumnIndices [idx]];
	return cols;
}

// public API to close the text box

public virtual void EndEditBox () {
	HideColumnLabelEditTextbox ();
}


// Context menu

public virtual ContextMenuStrip HeaderContextMenu {
	get { return m_headerContextMenu; }
	set { m_headerContextMenu = value; }
}

public virtual int LastRightClickedColumn {
	get { return m_lastRightClickedColumn; }
	set { m_lastRightClickedColumn = value; }
}

protected virtual void OnColumnRightClick (ColumnClickEventArgs ea) {
	try {
		// Record which column was selected
		m_lastRightClickedColumn = ea.Column;

		// Fire event
		if (ColumnRightClick != null && ColumnRightClick.GetInvocationList ().Length > 0)
			ColumnRightClick (this, ea);
		// Bring up the column header context menu, if applicable
		if ( m_headerContextMenu != null ) {
			Point p = PointToClient (GetMessagePos ());
			m_headerContextMenu.Show (this, p);
		}
	} catch (Exception e) {
		throw e;						// :-/
	}
}

// Item checkbox events; AfterItemCheck is raised once the new state has been applied

protected override void OnItemCheck (System.Windows.Forms.ItemCheckEventArgs ice) {
	base.OnItemCheck (ice);
	if (Items == null || Items.Count == 0 || ice.Index >= Items.Count)
		return;

	bool checkState = (ice.NewValue == CheckState.Checked);
	// ItemCheck is raised before the item's Checked changes, so the message is posted and
	// AfterItemCheck is raised later from WndProc, once the new state can be read from the item.
	// Nothing is posted when the new value equals the current one.
	if ( checkState != Items [ice.Index].Checked )	// issue event since it isn't checked already?
		PostMessage (Handle, WM_AFTER_ITEM_CHECK, new IntPtr (ice.Index), new IntPtr (checkState ? 1 : 0));
}

// Headers

protected virtual int GetColumnHeaderFromPoint (Point lvClientPoint) {

	// Determine which column header is under the point

	IntPtr m_hignored = ChildWindowFromPoint (Handle, new POINT (lvClientPoint));
	if (m_hignored == IntPtr.Zero)
		return -1;

	// Only a point over the header child window, whose class is SysHeader32, yields a column; the
	// hit test needs the point in that window's coordinates.
	if (string.Compare (GetClassName (m_hignored), "SysHeader32", StringComparison.Ordinal) != 0)
		return -1;              // the point is not over the header control

	// Convert the point to header client coordinates
	Point screenPoint = PointToScreen (lvClientPoint);
	POINT pt = new POINT (screenPoint);
	ScreenToClient (m_hignored, ref pt);

	HD_HITTESTINFO ht = new HD_HITTESTINFO ();
	ht.pt = pt;
	// A negative hit-test result means no header item is under the point.
	if (SendMessageHitTest (m_hignored, HDM_HITTEST, IntPtr.Zero, ref ht) < 0)
		return -1;

	return ht.iItem;
}

// returned rect is in client coords

protected virtual bool GetColumnHeaderRect (int index, out System.Drawing.Rectangle rect) {
	rect = new Rectangle ();
	if (index < 0)
		return false;

	IntPtr hHeader = SendMessage (Handle, LVM_GETHEADER, IntPtr.Zero, IntPtr.Zero);
	if (hHeader == IntPtr.Zero)
		return false;

	RECT r = new RECT ();
	// The header item rectangle is already in list view client coordinates because the header sits
	// at the list view's origin.
	if (!SendMessageGetItemRect (hHeader, HDM_GETITEMRECT, index, ref r))
		return false;

	rect.X = r.left;
	rect.Y = r.top;
	rect.Width = r.right - r.left;
	rect.Height = r.bottom - r.top;
	return true;
}

// Window procedure

protected override void WndProc (ref Message m) {

	// This message is posted from OnItemCheck above, so that AfterItemCheck is raised
	// once the new check state has been applied to the item

	if ( m.Msg == WM_AFTER_ITEM_CHECK ) {

		int index = m.WParam.ToInt32 ();
		bool checkState = (m.LParam.ToInt32 () != 0);

		// The index is checked again here because items can be removed between posting and
		// handling.
		if ( Items != null && index < Items.Count ) {
			// If the checked state hasn't changed in the interim give it a whirl; otherwise simply ignore the event,
			// as there is no point in raising it (dodgy)
			bool rstate = Items [index].Checked;
			// The event is raised only if the item still holds the posted state when the message
			// arrives; if it changed again meanwhile, this notification is dropped. New and old
			// values passed in the args are then the same.
			if (rstate == checkState && AfterItemCheck != null) {
				if ( AfterItemCheck != null && AfterItemCheck.GetInvocationList ().Length > 0) {
					CheckState ncs = checkState ? CheckState.Checked : CheckState.Unchecked;
					CheckState ocs = rstate  ? CheckState.Checked : CheckState.Unchecked;
					ItemCheckEventArgs ice = new ItemCheckEventArgs (index, ncs, ocs);
					AfterItemCheck (this, ice);
				}
			}
		}
		return;
	}

	// Posted when editing is done to hide the textbox
	if ( m.Msg == WM_HIDE_CH_TEXTBOX ) {
		HideColumnLabelEditTextbox ();
		return;
	}

	// Hide the edit box when a column header is dragged or resized
	if (m.Msg == WM_NOTIFY) {
		NMHDR n = (NMHDR) Marshal.PtrToStructure (m.LParam, typeof (NMHDR));
		if (n.code == HDN_BEGINDRAG || n.code == HDN_ITEMCHANGINGA || n.code == HDN_ITEMCHANGINGW) {
			// Hide the edit box during column relocation
			HideColumnLabelEditTextbox ();
		}
	}

	switch ( m.Msg ) {

	case WM_VSCROLL:
	case WM_HSCROLL:
	case WM_SIZE:
		HideColumnLabelEditTextbox ();
		break;

	case WM_LBUTTONDOWN:
	case WM_LBUTTONUP:
		m.LParam = HandleMousePick (m.LParam);
		break;

	case WM_NOTIFY: {
			NMHEADER h = (NMHEADER) m.GetLParam (typeof (NMHEADER));

			// Right-Clicked a column
			if (h.hdr.code == NM_RCLICK) {
				// It's NM_RCLICK on the HEADER - must convert client coordinates
				Point screenPoint = GetMessagePos ();
				int nColIndex = GetColumnHeaderFromPoint (PointToClient (screenPoint));
				if (nColIndex >= 0) {
					ColumnClickEventArgs ea = new ColumnClickEventArgs (nColIndex);
					OnColumnRightClick (ea);
				}

			// Column-header divider double-clicked (to auto-width the column)
			} else if (h.hdr.code == HDN_DIVIDERDBLCLICKW) {

				ColumnHeader hdr = m_columns [h.iItem];
				// Hidden columns are not auto-sized
				if ( hdr.Width <= ExListView.MIN_VISIBLE_WIDTH )
					return;

				// Get default behavior
				base.WndProc (ref m);

				hdr = m_columns [h.iItem];
				int textWidth = (int) GetColumnHeaderWidth(h.iItem) + 10;
				if (textWidth > hdr.Width)
				{
					m_columns [h.iItem].Width = textWidth;
					return;
				}
			}
		}
		break;

	case WM_ERASEBKGND:

		// Repaint the filtered column backgrounds if the filtered columns are visible only
		if ( View == System.Windows.Forms.View.Details ) {

			// Repaint the columns stored in the filter
			foreach ( int columnIndex in m_filteredColumns ) {
					Rectangle rect;
					GetColumnHeaderRect (columnIndex, out rect);
					using (Graphics g = Graphics.FromHdc (m.WParam))
					using (SolidBrush b = new SolidBrush (Color.Purple))
						g.FillRectangle (b, rect);
			}
		}
		break;

	// For custom drawing; the NM_CUSTOMDRAW notification of the ListView is reflected back to it
	// by its parent as OCM_NOTIFY.
	case OCM_NOTIFY:
		NMHDR nmh = (NMHDR) m.GetLParam (typeof (NMHDR));
		if (nmh.code == NM_CUSTOMDRAW) {
			// It's a drawing notification; NotifyListCustomDraw checks that it comes from this control
			NotifyListCustomDraw (ref m);
		}
		break;
	}

	base.WndProc (ref m);
}

////////////// CUSTOM DRAW //////////////////////

bool NotifyListCustomDraw(ref Message m) {
	m.Result = (IntPtr) CDRF_DODEFAULT;

	NMCUSTOMDRAW customdraw = (NMCUSTOMDRAW) m.GetLParam (typeof (NMCUSTOMDRAW));

	// Only custom-draw notifications sent by this control are handled; others keep CDRF_DODEFAULT.
	if (customdraw.hdr.hwndFrom != this.Handle) // Ignore. It's not ours
		return false;

	switch (customdraw.dwDrawStage) {
	case CDDS_PREPAINT:
		// CustomDraw code needs to watch for CDDS_PREPAINT messages. 
		// It then returns CDRF_NOTIFYITEMDRAW. 
		// If we did not do this, we would never get the CDDS_ITEMPREPAINT and the code would not work.
		m.Result = (IntPtr) CDRF_NOTIFYITEMDRAW;
		break;

	case CDDS_ITEMPREPAINT:
		// If we are doing row painting, we just tell the system that we want subitem pre-paint messages.
		// NOTE: CDRF_NOTIFYSUBITEMDRAW is 32, the same as CDRF_NOTIFYITEMDRAW.
		m.Result = (IntPtr) (CDRF_NOTIFYSUBITEMDRAW); // NEW. For sub-item support.
		break;

	case CDDS_SUBITEMPREPAINT:
		// OK, we set a reference to the listview item we're about to paint.
		NMLVCUSTOMDRAW lcd = (NMLVCUSTOMDRAW) m.GetLParam (typeof (NMLVCUSTOMDRAW));

		// dwItemSpec is the row index and is checked against the item count before use.
		if ( (int) lcd.nmcd.dwItemSpec < this.Items.Count ) {

			ListViewItem item = Items[(int) lcd.nmcd.dwItemSpec];

			if ( lcd.iSubItem == 0 ) {

				// Only the first column's drawing sets the whole row's back color, shaded when
				// column 0 is in m_filteredColumns.
				item.BackColor = m_filteredColumns.Contains (lcd.iSubItem) ? Color.WhiteSmoke : this.BackColor;
			}

		}
		break;
	}
	return false; // Always indicate we have not handled the actual painting behavior.
}

// Hit test
public int GetItemFromPoint (Point pnt) {
	LVHITTESTINFO ht = new LVHITTESTINFO ();
	ht.pt.x = pnt.X;
	ht.pt.y = pnt.Y;
	return SendMessageItemHitTest (Handle, LVM_HITTEST, IntPtr.Zero, ref ht);
}

IntPtr HandleMousePick(IntPtr lparam) {

	// Doesn't work well when there is just one column - skip
	if ( m_columns.Count <= 1 )
		return lparam;

	// GetKeyState sets the high bit of its low word when the key is down, so the result cast to
	// short is negative only for a pressed key.
	bool ctrlKeyDown = ((short) GetKeyState (VK_LCONTROL) < 0)
					|| ((short) GetKeyState (VK_RCONTROL) < 0)
					|| ((short) GetKeyState (VK_LSHIFT) < 0)
					|| ((short) GetKeyState (VK_RSHIFT) < 0);

	if ( ctrlKeyDown ) {
		int lparam_i = lparam.ToInt32 ();
		int lparam_y = HIWORD ((uint) lparam_i);
		// While Ctrl or Shift is held, the click's x is replaced with the width of column 0 and y
		// is kept, so the list sees a click inside the first column and selection by Ctrl or Shift
		// works on the row wherever it was clicked. Example: with column 0 at 120 wide and a click
		// at (300, 45), lparam becomes x 120, y 45.
		int newcol_w = m_columns [0].Width;
		int upper_y = (lparam_y & 0x0000FFFF) << 16;
		lparam_i = newcol_w | upper_y;
		lparam = new IntPtr (lparam_i);
	}
	return lparam;
}

// Label Edit (rename column)

// Public API

public virtual void EditColumnLabel (int index) {

	// Make sure a current edit completes before issuing the next edit ....
	HideColumnLabelEditTextbox ();

	Rectangle rect;
	if (!GetColumnHeaderRect (index, out rect))
		return;

	// Issue an event that can be handled by the application
	LabelEditEventArgs ea = new LabelEditEventArgs (index, m_columns[index].Text);
	OnBeforeColumnLabelEdit (ea);

	// Was event handled?
	if (ea.CancelEdit)
        return;

	// Save off original text to restore later
	m_originalText = m_columns[index].Text;

	// Show the textbox
	ShowColumnLabelEditTextbox (index, ea.Label);
}

public virtual void EditCell (int rowIndex, int colIndex) {

	// Make sure a current edit completes before issuing the next edit ....
	HideColumnLabelEditTextbox ();

	// Columns not marked AllowCellEdit are never edited in place.
	if ( !Columns [colIndex].AllowCellEdit )
		return;

	Rectangle rect;
	if ( !GetColumnHeaderRect (colIndex, out rect) )
		return;

	// Issue an event that can be handled by the application
	string str = Items [rowIndex].SubItems [colIndex].Text;
	ListViewCellEditEventArgs ea = new ListViewCellEditEventArgs (rowIndex, colIndex, str);
	OnBeforeCellEdit (ea);

	// Was event handled? 
	if (ea.CancelEdit)
		return;

	// Save off original text to restore later
	m_originalText = str;

	// Show the textbox
	ShowCellEditTextbox (rowIndex, colIndex, ea.Label);
}

protected virtual void OnBeforeColumnLabelEdit (LabelEditEventArgs ea) {
	try {
		if (BeforeColumnLabelEdit != null && BeforeColumnLabelEdit.GetInvocationList ().Length > 0) {
			BeforeColumnLabelEdit (this, ea);
		}
		if (ea.CancelEdit)
			HideColumnLabelEditTextbox ();
	} catch (Exception e) {
		throw e;						// :-/
	}
}

protected virtual void OnAfterColumnLabelEdit (LabelEditEventArgs ea) {
	try {
		if (AfterColumnLabelEdit != null && AfterColumnLabelEdit.GetInvocationList ().Length > 0) {
			AfterColumnLabelEdit (this, ea);
		}
	} catch (Exception e) {
		throw e;						// :-/
	}
}

protected virtual void OnHideColumnLabelEdit (LabelEditEventArgs ea) {
	try {
		if (HideColumnLabelEdit != null && HideColumnLabelEdit.GetInvocationList ().Length > 0) {
			HideColumnLabelEdit (this, ea);
		}
	} catch (Exception e) {
		throw e;						// :-/
	}
}

/// <summary>
/// With no editable column the default label edit of the first column runs unchanged.
/// </summary>
protected override void OnBeforeLabelEdit (LabelEditEventArgs e) {
	// Don't want default behavior ...
	bool anyEditableColumns = false;
	for (int colIndex = 0; colIndex < Columns.Count; colIndex++) {
		if (Columns [colIndex].AllowCellEdit) {
			anyEditableColumns = true;
			break;
		}
	}
	if (!anyEditableColumns) {
		base.OnBeforeLabelEdit (e);
		return;
	}
	Point p = PointToClient (GetMessagePos ());
	p.X += 4;									// Mouse at 0,0 gets an error return from these message sends
	// X is shifted by 4 because a point at 0 gets an error return from the hit tests. The column
	// is then found by testing the same x at y = 2, which lies inside the header strip.
	int itemUnderRow = GetItemFromPoint (p);	// -1 == root item
	p.Y = 2;
	int colUnderRow = GetColumnHeaderFromPoint (p);
	if (colUnderRow >= 0 && itemUnderRow >= 0) {
		EditCell (itemUnderRow, colUnderRow);
	}
	// The built-in label edit is always cancelled once any column allows cell editing; the edit
	// goes through EditCell instead.
	e.CancelEdit = true;
}

protected virtual void OnHideCellEdit (ListViewCellEditEventArgs ea) {
	try {
		if (HideCellEdit != null && HideCellEdit.GetInvocationList ().Length > 0) {
			HideCellEdit (this, ea);
		}
		if (ea.CancelEdit)
			HideColumnLabelEditTextbox ();
	} catch (Exception e) {
		throw e;						// :-/
	}
}

protected virtual void OnBeforeCellEdit (ListViewCellEditEventArgs ea) {
	try {
		if (BeforeCellEdit != null && BeforeCellEdit.GetInvocationList ().Length > 0) {
			BeforeCellEdit (this, ea);
		}
		if (ea.CancelEdit)
			HideColumnLabelEditTextbox ();
	} catch (Exception e) {
		throw e;						// :-/
	}
}

protected virtual void OnAfterCellEdit (ListViewCellEditEventArgs ea) {
	try {
		if (AfterCellEdit != null && AfterCellEdit.GetInvocationList ().Length > 0) {
			AfterCellEdit (this, ea);
		}
	} catch (Exception e) {
		throw e;						// :-/
	}
}

// Textbox functions for editing headers
private void InitTextBox () {

	// Already initialized; yeah!
	if (m_textbox != null)
		return;

	// Create the textbox
	m_textbox = new TextBox ();
	m_textbox.Visible = false;
	m_textbox.Parent = this;
	m_textbox.KeyDown += new KeyEventHandler (m_textbox_KeyDown);
	m_textbox.Validating += new System.ComponentModel.CancelEventHandler (m_textbox_Validating);
	m_textbox.Validated += new EventHandler (m_textbox_Validated);
}

private bool ShowColumnLabelEditTextbox (int colIndex, string sDefault) {

	// make sure the textbox was initialized
	InitTextBox ();

	// Get the rectangle of the header
	Rectangle rect;
	if (!GetColumnHeaderRect (colIndex, out rect)) {
		HideColumnLabelEditTextbox ();
		return false;
	}

	// Here: rect is in client coords
	m_textbox.Tag = new Point (-1, colIndex);				// EditColumnLabel shows this which edits the column labels
	m_textbox.Bounds = rect;
	m_textbox.Text = sDefault;
	m_textbox.Enabled = true;
	m_textbox.Visible = true;

	// Send to the front
	m_textbox.BringToFront ();

	// Select the window for typing into
	m_textbox.Focus ();
	m_textbox.SelectAll ();
	
	// Disable other accept/cancel buttons on parent form
	Form form = FindForm ();
	if (form != null) {
		// These buttons are saved each time a box is shown, and EditColumnLabel and EditCell
		// always hide any current box first, so a second show never saves the cleared null values.
		m_holdAcceptButton = form.AcceptButton;
		m_holdCancelButton = form.CancelButton;
		form.AcceptButton = null;
		form.CancelButton = null;
	}
	
	return true;
}

private bool ShowCellEditTextbox (int rowIndex, int colIndex, string sDefault) {

	// Get the row rect; we need to make sure we select the item we're edting in addition to invoking the edit
	Rectangle rowRect = GetItemRect (rowIndex);

	// Get the rectangle of the header
	Rectangle rect;
	if (!GetColumnHeaderRect (colIndex, out rect)) {
		HideColumnLabelEditTextbox ();
		return false;
	}

	// The box takes the column's horizontal span from the header and the row's vertical span from
	// the item.
	Rectangle itemRect = new System.Drawing.Rectangle (rect.X, rowRect.Y, rect.Width, rowRect.Height); // left, top, width, height

	// make sure the textbox was initialized
	InitTextBox ();

	// X is the row and Y the column of the edited cell.
	m_textbox.Tag = new Point (rowIndex, colIndex);
	m_textbox.Bounds = itemRect;
	m_textbox.Text = sDefault;
	m_textbox.Enabled = true;
	m_textbox.Visible = true;

	// Send to the front
	m_textbox.BringToFront ();

	// Select the window for typing into
	m_textbox.Focus ();
	m_textbox.SelectAll ();

	// Disable other accept/cancel buttons on parent form
	Form form = FindForm ();
	if (form != null) {
		m_holdAcceptButton = form.AcceptButton;
		m_holdCancelButton = form.CancelButton;
		form.AcceptButton = null;
		form.CancelButton = null;
	}

	return true;
}

private void HideColumnLabelEditTextbox () {
	if (m_textbox == null || !m_textbox.Visible)
		return;

	// Every exit path from an edit ends here; the visibility check at the top makes repeated calls
	// harmless, so the hide events fire once per shown box.
	m_textbox.Enabled = false;
	m_textbox.Visible = false;
	m_textbox.CausesValidation = true;
	m_textbox.SendToBack ();
	m_textbox.Width = 0;
	m_textbox.Height = 0;
		
	// Restore accept/cancel buttons on parent form
	Form form = FindForm ();
	if (form != null) {
		// The form's Accept and Cancel buttons were cleared while the box was shown so Enter and
		// Escape reach the textbox instead of closing the dialog; here they are put back.
		form.AcceptButton = m_holdAcceptButton;
		form.CancelButton = m_holdCancelButton;
	}

	m_originalText = null;

	// Tag is read after the hide so handlers see the box already hidden and the form's buttons
	// restored; the same X/Y transposition as in m_textbox_done applies.
	Point tag = (Point) m_textbox.Tag;
	int colIndex = tag.X; int rowIndex = tag.Y;
	if (colIndex == -1) {
		LabelEditEventArgs ea = new LabelEditEventArgs (rowIndex, null);
		OnHideColumnLabelEdit (ea);
	} else {
		string str = null;
		ListViewCellEditEventArgs ea = new ListViewCellEditEventArgs (colIndex, rowIndex, str);
		OnHideCellEdit (ea);
	}
}

// There is no editing on the header columns except for the text value ...
private void m_textbox_Validating (object sender, System.ComponentModel.CancelEventArgs e) {

	if (m_textbox.Enabled)
		m_textbox_done (false);

	// The box is still enabled only when the edit was not completed, so validation is cancelled
	// and focus is kept in the box until the user finishes or escapes.
	if (m_textbox.Enabled) {
		// Cancel the event and select the text to be corrected by the user.
		e.Cancel = true;
		m_textbox.Focus ();
	}
}

private void m_textbox_Validated (object sender, System.EventArgs e) {
}

private void m_textbox_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e) {
	if (e.KeyCode == Keys.Enter) {
		m_textbox_done (false);
	} else if (e.KeyCode == Keys.Escape) {
		m_textbox_done (true);
	}
}

private void m_textbox_done (bool cancel) {

	Point tag = (Point) m_textbox.Tag;
	// Tag holds (row, column) as X and Y, but here X is read into colIndex and Y into rowIndex. A
	// column-label edit stores X = -1, so colIndex == -1 picks the label branch and rowIndex
	// carries the column index; for a cell, colIndex is the row and rowIndex is the column, as
	// used in the Items lookup below.
	int colIndex = tag.X, rowIndex = tag.Y;			// note these are transposed for rows in ListView columns as opposed to cells
	// A negative value here ends the edit without raising any after-edit event.
	if (rowIndex < 0) {
		HideColumnLabelEditTextbox ();
		return;
	}

	// Assume we won't save the label
	string sLabel = null;

	// Save the new text label if user has not canceled
	if (!cancel && string.Compare (m_originalText, m_textbox.Text, StringComparison.Ordinal) != 0)
		sLabel = m_textbox.Text;

	// Flag to manage the cancel / accept button
	bool wasEnabled = m_textbox.Enabled;
	// The box is disabled before handlers run so that Validating, which fires when focus moves
	// away during them, does not finish the same edit a second time.
	m_textbox.Enabled = false;

	// Let users of this object know we have set the column label
	bool cancelHideTextBox = false;

	if (colIndex == -1) {
		LabelEditEventArgs ea = new LabelEditEventArgs (rowIndex, sLabel);
		OnAfterColumnLabelEdit (ea);
		cancelHideTextBox = ea.CancelEdit;
		if (!cancelHideTextBox && ea.Label != null)
			m_columns [ea.Item].Text = ea.Label;
	} else {
		ListViewCellEditEventArgs ea = new ListViewCellEditEventArgs (colIndex, rowIndex, sLabel);
		OnAfterCellEdit (ea);
		cancelHideTextBox = ea.CancelEdit;
		if (!cancelHideTextBox && ea.Label != null)
			Items[colIndex].SubItems[rowIndex].Text = ea.Label;
	}

	// Hide the textbox
	if (!cancelHideTextBox)
		PostMessage (Handle, WM_HIDE_CH_TEXTBOX, IntPtr.Zero, IntPtr.Zero);
	else if (wasEnabled) {
		m_textbox.Enabled = true;
		m_textbox.Focus ();
	}
}

// Scrollbars
public bool IsVerticalScrollBarVisible {
	// GetWindowLong returns the window style; a scroll bar is visible when its style bit is set.
	get { return (GetWindowLong (Handle, GWL_STYLE) & WS_VSCROLL) == WS_VSCROLL; }
}
public bool IsHorizontalScrollBarVisible {
	get { return (GetWindowLong (Handle, GWL_STYLE) & WS_HSCROLL) == WS_HSCROLL; }
}

#region ExColumnHeaderCollection class
public class ExColumnHeaderCollection : System.Windows.Forms.ListView.ColumnHeaderCollection {

	private System.Windows.Forms.ListView.ColumnHeaderCollection m_columns;

	public ExColumnHeaderCollection (ExListView owner, System.Windows.Forms.ListView.ColumnHeaderCollection columns) : base (owner) {
		m_columns = columns;
	}
	public ExColumnHeaderCollection (ExListView owner) : base (owner) {
		m_columns = new System.Windows.Forms.ListView.ColumnHeaderCollection (owner);
	}

	public virtual int Add (ExColumnHeader value) {
		return m_columns.Add (value);
	}

	public override int Add (ColumnHeader value) {
		// Only ExColumnHeader instances are accepted, because the indexer casts with "as" and
		// would give null for plain headers.
		if (value is ExColumnHeader)
			return m_columns.Add (value);
		else
			throw new System.ArgumentException ("Object is not an ExColumnHeader");
	}

	public override System.Windows.Forms.ColumnHeader Add (string str, int width, System.Windows.Forms.HorizontalAlignment textAlign) {
		ExColumnHeader ch = new ExColumnHeader ();
		ch.Text      = str;
		ch.Width     = width;
		ch.TextAlign = textAlign;
		int index = Add (ch);
		// The new header is returned through the typed indexer from the index Add reported.
		return this [index];
	}

	// The dialog adds its columns by text alone: they are made as ExColumnHeader too, 60 wide as a
	// plain header is.
	public override System.Windows.Forms.ColumnHeader Add (string str) {
		return Add (str, 60, HorizontalAlignment.Left);
	}

	public virtual void Insert (int index, ExColumnHeader val) {
		m_columns.Insert (index, val);
	}
	public virtual void Insert (int index, ColumnHeader val) {
		if (val is ExColumnHeader)
			m_columns.Insert (index, val);
		else
			throw new System.ArgumentException ("Object is not an ExColumnHeader");
	}
	public virtual void Insert (int index, string str, int width, HorizontalAlignment textAlign) {
		ExColumnHeader ch = new ExColumnHeader ();
		ch.Text = str;
		ch.Width = width;
		ch.TextAlign = textAlign;
		m_columns.Insert (index, ch);
	}

	public virtual void AddRange (ExColumnHeader [] values) {
		m_columns.AddRange (values);
	}
	public override void AddRange (params ColumnHeader [] values) {
		foreach (System.Windows.Forms.ColumnHeader v in values)
			Add (v);
	}

	public virtual ExColumnHeader this [int index] {
		get { return m_columns[index] as ExColumnHeader; }
	}

	public virtual int Count {
		get { return m_columns.Count; }
	}
	public virtual bool IsReadOnly {
		get { return m_columns.IsReadOnly; }
	}

	public override void Clear () {
		m_columns.Clear ();
	}

	public bool Contains (ColumnHeader value) {
		return m_columns.Contains (value);
	}

	public virtual System.Collections.IEnumerator GetEnumerator () {
		return m_columns.GetEnumerator ();
	}

	public int IndexOf (ColumnHeader value) {
		return m_columns.IndexOf (value);
	}

	public override void Remove (ColumnHeader column) {
		m_columns.Remove (column);
	}

	public override void RemoveAt (int index) {
		m_columns.RemoveAt (index);
	}
	
}
#endregion

}

}
