/*
 * Hosts a ConDataGridView with an external vertical scroll bar on the right and a NavigationBar at
 * the bottom, whose ScrollItem stands in for the grid's horizontal bar. Grid range and position
 * events push values into these bars, and user scrolling on the bars drives the grid back. While
 * the control itself is moving the grid, the isUserDoVScroll and isUserDoHScroll flags mute the
 * echo. The navigation bar shows the current row 1-based, enables its buttons from the cached
 * curRowIndex, and turns typed numbers and button presses into grid moves. Layout follows client
 * size changes and, after the grid's horizontal bar toggles, repeats on a timer until the grid
 * size settles.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;
using Autodesk.Windows.Forms;

namespace ConDataGrid
{
	/// <summary>
	/// The control owns the grid, both labels, the vertical bar, the navigation bar and the timer;
	/// only the grid is handed out, through GetGridViewControl.
	/// </summary>
	public class ConDataGridControl : UserControl
	{
		public ConDataGridControl()
		{
            InitializeComponent();
            
            // The UserControl's own scrolling is turned off because vertical scrolling goes
            // through vScrollBar1 and horizontal scrolling through the navigation bar's
            // ScrollItem.
            this.HScroll = false;
            this.VScroll = false;

            // Sizing the bar to the system width keeps it as wide as a standard vertical scroll
            // bar; the client-size handler and RelayoutDataGridView subtract this width from the
            // navigation bar and the grid.
            this.vScrollBar1.Width = SystemInformation.VerticalScrollBarWidth;
            // The grid keeps only its horizontal bar, whose range and value are copied into
            // ScrollItem; vertical movement is done through the grid's ScrollTo calls instead.
            this.dataGridView1.ScrollBars = ScrollBars.Horizontal;
            //--------------------------------------------
            // DataGridView的初始化
            //--------------------------------------------
            this.dataGridView1.VirtualMode = true;

            // With AutoGenerateColumns off, binding a data source adds no columns, so columns must
            // be created explicitly.
            this.dataGridView1.AutoGenerateColumns = false;

            this.dataGridView1.AllowUserToDeleteRows = false;
            this.dataGridView1.AllowUserToResizeColumns = true;
            this.dataGridView1.AllowUserToOrderColumns = true;
            this.dataGridView1.AllowUserToResizeRows = false;

            // Row header width and row heights stay fixed, while users may still resize and
            // reorder columns.
            this.dataGridView1.RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing;
            this.dataGridView1.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.None;

            this.dataGridView1.EnableHeadersVisualStyles = false;

            // The null checks guard the style objects before cells and headers are forced to a
            // single line.
            if (this.dataGridView1.DefaultCellStyle != null)
                this.dataGridView1.DefaultCellStyle.WrapMode = DataGridViewTriState.False;
            if (this.dataGridView1.ColumnHeadersDefaultCellStyle != null)
                this.dataGridView1.ColumnHeadersDefaultCellStyle.WrapMode = DataGridViewTriState.False;

            // The designer-set StyleFont is copied into DefaultStyleFont, which
            // InitializeComponent leaves null.
            Font styleFont = this.dataGridView1.StyleFont;
            this.dataGridView1.DefaultStyleFont = styleFont;

            Color styleForeColor = this.dataGridView1.StyleForeColor;
            this.dataGridView1.StyleForeColor = styleForeColor;

            //--------------------------------------------
            // ConDataGridControl panel的事件
            //--------------------------------------------
            this.ClientSizeChanged += new EventHandler(ConDataGridControl_ClientSizeChanged);

            //--------------------------------------------
            // dataGridView1的水平滚动条事件
            //--------------------------------------------
            this.dataGridView1.HScrollBar.VisibleChanged += new EventHandler(HScrollBar_VisibleChanged);
            // Any visibility, size or location change of the grid's own horizontal bar repositions
            // label2; a visibility change also starts the relayout timer.
            this.dataGridView1.HScrollBar.SizeChanged += new EventHandler(HScrollBar_SizeChanged);
            this.dataGridView1.HScrollBar.LocationChanged += new EventHandler(HScrollBar_LocationChanged);

            //--------------------------------------------
            // 导航条的各按钮事件
            //--------------------------------------------
            this.navigationBar1.MoveFirstItem.MouseDown += new MouseEventHandler(MoveFirstItem_MouseDown);
            // First and Last act on mouse down. Previous and Next use the items' MoveTo and
            // EndMove events. The number box commits on Enter and reverts on leaving.
            this.navigationBar1.MoveLastItem.MouseDown += new MouseEventHandler(MoveLastItem_MouseDown);
            this.navigationBar1.MoveNextItem.MoveTo += new EventHandler(MoveNextItem_MoveTo);
            this.navigationBar1.MoveNextItem.EndMove += new EventHandler(MoveNextItem_EndMove);
            this.navigationBar1.MovePrevItem.MoveTo += new EventHandler(MovePrevItem_MoveTo);
            this.navigationBar1.MovePrevItem.EndMove += new EventHandler(MovePrevItem_EndMove);
            this.navigationBar1.EditItem.PreviewKeyDown += new PreviewKeyDownEventHandler(EditItem_PreviewKeyDown);
            this.navigationBar1.EditItem.Leave += new EventHandler(EditItem_Leave);

            //--------------------------------------------
            // dataGridView1的各事件
            //--------------------------------------------
            this.dataGridView1.CurrentCellChanged += new EventHandler(dataGridView1_CurrentCellChanged);

            // Grid changes flow into vScrollBar1 through ResetVScrollBar and ResetVScrollBarPos,
            // and user scrolling on vScrollBar1 flows back through vScrollBar1_Scroll.
            this.dataGridView1.VScrollBarRangeChanged += new EventHandler(dataGridView1_VScrollBarRangeChanged);
            this.dataGridView1.VScrollBarPosChanged += new EventHandler(dataGridView1_VScrollBarPosChanged);
            this.vScrollBar1.Scroll += new ScrollEventHandler(vScrollBar1_Scroll);
            this.dataGridView1.BlankAreaNeedRedrawed += new HandledEventHandler(dataGridView1_BlankAreaNeedRedrawed);

            // Horizontal counterpart: changes to the grid's HScrollBar are copied into ScrollItem,
            // and ScrollItem scrolling sets the grid's HorizontalScrollingOffset.
            this.dataGridView1.HScrollBarRangeChanged += new HScrollBarRangeChangedEventHandler(dataGridView1_HScrollBarRangeChanged);
            this.dataGridView1.HScrollBarPosChanged += new EventHandler(dataGridView1_HScrollBarPosChanged);
            this.navigationBar1.ScrollItem.Scroll += new ScrollEventHandler(ScrollItem_Scroll);
        }

        /// <summary>
        /// Runs the base scaling first and then hands the same factor to
        /// ContainerExtensions.OnScaleControl, alongside the DPI auto-scale mode set in
        /// InitializeComponent.
        /// </summary>
        protected override void ScaleControl(SizeF factor, BoundsSpecified specified)
        {
            base.ScaleControl(factor, specified);
            ContainerExtensions.OnScaleControl(this, factor);
        }

        /// <summary>
        /// Places label1 over the grid's BlankBounds, painted in the grid background colour, and
        /// hides it when the grid has no rows or BlankBounds is empty. It runs after vertical range
        /// and position changes so the cover follows the rows.
        /// </summary>
        private void CleanBlankArea()
        {
            // 清除空白处增加的控件
            if (this.dataGridView1.RowCount <= 0)
            {
                this.label1.Visible = false;
                return;
            }
            Rectangle bounds = this.dataGridView1.BlankBounds;
            if (bounds.IsEmpty)
            {
                this.label1.Visible = false;
                return;
            }
            this.dataGridView1.RectangleToScreen(bounds);
            this.label1.BackColor = this.dataGridView1.BackgroundColor;
            this.RectangleToClient(bounds);
            this.label1.Bounds = bounds;
            this.label1.Visible = true;
        }

        /// <summary>
        /// A hidden label has nothing to redraw, so only a visible label1 is invalidated.
        /// </summary>
        private void InvalidateBlankArea()
        {
            // 刷新空白区

            if (this.label1.Visible)
                this.label1.Invalidate();
        }

        /// <summary>
        /// The request is taken only if no earlier subscriber has handled it, and it is marked
        /// handled so later subscribers see it done.
        /// </summary>
        private void dataGridView1_BlankAreaNeedRedrawed(object? sender, HandledEventArgs e)
        {
            if (!e.Handled)
            {
                InvalidateBlankArea();
                e.Handled = true;
            }
        }

        /// <summary>
        /// A range change resets the minimum, maximum, page size and position of vScrollBar1
        /// together, then re-places label1 because the blank area below the last row can change.
        /// </summary>
        private void dataGridView1_VScrollBarRangeChanged(object? sender, EventArgs e)
        {
            ResetVScrollBar();

            CleanBlankArea();
        }

        /// <summary>
        /// Skipped while vScrollBar1_Scroll is driving the grid, since that handler sets the bar
        /// itself through e.NewValue.
        /// </summary>
        private void dataGridView1_VScrollBarPosChanged(object? sender, EventArgs e)
        {
            if (!this.isUserDoVScroll)
            {
                ResetVScrollBarPos();

                CleanBlankArea();
            }
        }

        /// <summary>
        /// Arrows step one row and page clicks one page. Thumb, Home, End and end-of-scroll jump to
        /// the grid position equal to the bar value.
        /// </summary>
        private void vScrollBar1_Scroll(object? sender, ScrollEventArgs e)
        {
            // Until the grid has set up its scroll metrics, user scrolling is ignored and the flag
            // stays clear.
            if (!this.dataGridView1.IsScrollBarsInit)
                return;

            // Set before calling the grid, so any VScrollBarPosChanged raised during the scroll is
            // ignored instead of rewriting the bar mid-event.
            this.isUserDoVScroll = true;

            int newValue = 0;
            switch (e.Type)
            {
                case ScrollEventType.SmallDecrement:// 点击向上的箭头
                    this.dataGridView1.ScrollToPrevRow();
                    break;
                case ScrollEventType.LargeDecrement:// 上一页
                    this.dataGridView1.ScrollToPrevPage();
                    break;
                case ScrollEventType.SmallIncrement:// 点击向下的箭头
                    this.dataGridView1.ScrollToNextRow();
                    break;
                case ScrollEventType.LargeIncrement:// 下一页
                    this.dataGridView1.ScrollToNextPage();
                    break;
                case ScrollEventType.First:// Home
                case ScrollEventType.Last:// End
                case ScrollEventType.ThumbPosition:// 点击拖动
                case ScrollEventType.ThumbTrack:// 边拖边动
                case ScrollEventType.EndScroll:// 改变鼠标在滚动条的点击位置后释放
                    this.dataGridView1.ScrollToRowAtPos(e.NewValue);
                    break;
                default:
                    //不处理
                    break;
            }
            // The bar takes the grid's resulting position rather than the requested one, clamped
            // to the reachable range; e.g. with Maximum 999 and LargeChange 200, a grid position
            // of 850 becomes 800.
            newValue = TestScrollBarPos(this.vScrollBar1, this.dataGridView1.VScrolBarPos);
            e.NewValue = newValue;

            this.CleanBlankArea();

            // Cleared only after the blank area is updated, so the whole handler runs with echo
            // suppressed.
            this.isUserDoVScroll = false;
        }

        /// <summary>
        /// After columns are unfrozen, only the range is copied; ScrollItem keeps its own position
        /// and that position is pushed to the grid. Any other reason copies both range and position
        /// from the grid's bar.
        /// </summary>
        private void dataGridView1_HScrollBarRangeChanged(object? sender, HScrollBarRangeChangedEventArgs e)
        {
            if (e.Reason == HScrollBarRangeChangedReason.ColumnUnfrozen)
            {
                // 冻结列取消后，hScrollBar的范围变化
                // 只调整范围，不调整位置
                ResetScrollItemRange();
            }
            else
                ResetScrollItem();
        }

        /// <summary>
        /// Skipped while ScrollItem_Scroll is moving the grid, so the user's drag is not
        /// overwritten by the grid's echo.
        /// </summary>
        private void dataGridView1_HScrollBarPosChanged(object? sender, EventArgs e)
        {
            if (!this.isUserDoHScroll)
            {
                ResetScrollItemPos();
            }
        }

        /// <summary>
        /// Arrow and page clicks both move exactly one column, and the thumb then shows the grid's
        /// resulting offset clamped to ScrollItem's range. Dragging, Home and End set the offset
        /// straight from the bar value, with negatives raised to 0.
        /// </summary>
        private void ScrollItem_Scroll(object? sender, ScrollEventArgs e)
        {
            if (!this.dataGridView1.IsScrollBarsInit)
                return;

            // Set before any grid call, so HScrollBarPosChanged from the grid is ignored until
            // this handler ends.
            this.isUserDoHScroll = true;

            int newValue = 0;
            switch (e.Type)
            {
                case ScrollEventType.SmallDecrement: // 点击向左的箭头
                case ScrollEventType.LargeDecrement: // 上一页
                    this.dataGridView1.ScrollToPrevColumn();
                    newValue = TestScrollBarPos(this.navigationBar1.ScrollItem, this.dataGridView1.HorizontalScrollingOffset);
                    e.NewValue = newValue;
                    break;
                case ScrollEventType.SmallIncrement: // 点击向右的箭头
                case ScrollEventType.LargeIncrement: // 下一页
                    this.dataGridView1.ScrollToNextColumn();
                    newValue = TestScrollBarPos(this.navigationBar1.ScrollItem, this.dataGridView1.HorizontalScrollingOffset);
                    e.NewValue = newValue;
                    break;
                case ScrollEventType.First: // Home
                case ScrollEventType.Last: // End
                case ScrollEventType.ThumbPosition: // 点击拖动
                case ScrollEventType.ThumbTrack: // 边拖边动
                case ScrollEventType.EndScroll: // 改变鼠标在滚动条的点击位置后释放
                    this.dataGridView1.HorizontalScrollingOffset = (e.NewValue >= 0) ? e.NewValue : 0;
                    break;
                default:
                    //不处理
                    break;
            }

            this.isUserDoHScroll = false;
        }

        /// <summary>
        /// Maps content to the bar unit for unit: Maximum is requested - 1 and LargeChange is the
        /// visible amount avail. When nothing is visible or everything fits, the bar collapses to
        /// 0..0 with value 0. Example: avail 200 and requested 1000 give range 0..999, page 200 and
        /// a highest reachable value of 800; requested 200 collapses the bar.
        /// </summary>
        private static void SetScrollBarRangePos(ScrollBar? scrollBar, int avail, int requested, int pos)
        {
            if (scrollBar != null)
            {
                if ((avail <= 0) || ((requested - avail) <= 0))
                {
                    scrollBar.Minimum = 0;
                    scrollBar.Maximum = 0;
                    scrollBar.SmallChange = 1;
                    scrollBar.LargeChange = 1;
                    scrollBar.Value = 0;

                    return;
                }

                // Minimum and Maximum are set before the position is clamped and assigned, so it
                // is checked against the new range.
                scrollBar.Minimum = 0;
                scrollBar.Maximum = (requested - 1);
                scrollBar.SmallChange = 1;
                scrollBar.LargeChange = avail;

                SetScrollBarPos(scrollBar, pos);
            }
        }

        /// <summary>
        /// Re-ranges a bar while keeping its current value, which SetScrollBarRangePos then clamps
        /// to the new limits.
        /// </summary>
        private static void SetScrollBarRange(ScrollBar? scrollBar, int avail, int requested)
        {
            if (scrollBar != null)
            {
                int pos = scrollBar.Value;
                SetScrollBarRangePos(scrollBar, avail, requested, pos);
            }
        }

        /// <summary>
        /// Clamps before assigning, since ScrollBar.Value throws ArgumentOutOfRangeException
        /// outside Minimum..Maximum.
        /// </summary>
        private static void SetScrollBarPos(ScrollBar? scrollBar, int pos)
        {
            if (scrollBar != null)
            {
                pos = TestScrollBarPos(scrollBar, pos);
                scrollBar.Value = pos;
            }
        }

        /// <summary>
        /// Clamps pos to Minimum..Maximum - LargeChange + 1, the highest value a WinForms scroll
        /// bar reaches through user interaction. The lower bound is applied last, so it wins when
        /// the page is larger than the range. A null bar returns pos unchanged. Example: Minimum 0,
        /// Maximum 99 and LargeChange 10 turn 95 into 90 and -3 into 0.
        /// </summary>
        private static int TestScrollBarPos(ScrollBar? scrollBar, int pos)
        {
            if (scrollBar != null)
            {
                if (pos > (scrollBar.Maximum - scrollBar.LargeChange + 1))
                {
                    pos = (scrollBar.Maximum - scrollBar.LargeChange) + 1;
                }
                if (pos < scrollBar.Minimum)
                {
                    pos = scrollBar.Minimum;
                }
            }
            return pos;
        }

        /// <summary>
        /// Takes the visible height, total height and current position from the grid, so
        /// vScrollBar1 spans the grid's full content height with one page equal to the visible
        /// height.
        /// </summary>
        private void ResetVScrollBar()
        {
            SetScrollBarRangePos(this.vScrollBar1, this.dataGridView1.AvailDispHeight, this.dataGridView1.RequestedDispHeight, this.dataGridView1.VScrolBarPos);
        }

        /// <summary>
        /// Only moves the thumb; the range stays as the last range change set it.
        /// </summary>
        private void ResetVScrollBarPos()
        {
            SetScrollBarPos(this.vScrollBar1, this.dataGridView1.VScrolBarPos);
        }

        /// <summary>
        /// While the grid's horizontal bar is visible, ScrollItem copies its range, steps and value
        /// one to one. When it is hidden, ScrollItem collapses to 0..0 so it cannot scroll.
        /// </summary>
        private void ResetScrollItem()
        {
            ScrollBar? scrollItme = this.navigationBar1.ScrollItem;
            ScrollBar? hScrollBar = this.dataGridView1.HScrollBar;
            if ((scrollItme != null) && (hScrollBar != null))
            {
                if (hScrollBar.Visible)
                {
                    scrollItme.Minimum = hScrollBar.Minimum;
                    scrollItme.Maximum = hScrollBar.Maximum;
                    scrollItme.SmallChange = hScrollBar.SmallChange;
                    scrollItme.LargeChange = hScrollBar.LargeChange;
                    scrollItme.Value = hScrollBar.Value;
                }
                else
                {
                    SetScrollBarRangePos(scrollItme, 0, 0, 0);
                }
            }
        }

        /// <summary>
        /// Like ResetScrollItem, but ScrollItem's previous value survives the range copy, clamped
        /// to the new limits. The grid's offset is then set from it, so here the grid follows the
        /// navigation bar instead of the other way round.
        /// </summary>
        private void ResetScrollItemRange()
        {
            ScrollBar? scrollItme = this.navigationBar1.ScrollItem;
            ScrollBar? hScrollBar = this.dataGridView1.HScrollBar;
            if ((scrollItme != null) && (hScrollBar != null))
            {
                if (hScrollBar.Visible)
                {
                    int pos = scrollItme.Value;

                    scrollItme.Minimum = hScrollBar.Minimum;
                    scrollItme.Maximum = hScrollBar.Maximum;
                    scrollItme.SmallChange = hScrollBar.SmallChange;
                    scrollItme.LargeChange = hScrollBar.LargeChange;

                    SetScrollBarPos(scrollItme, pos);

                    int value = scrollItme.Value;
                    this.dataGridView1.HorizontalScrollingOffset = (value >= 0) ? value : 0;
                }
                else
                {
                    SetScrollBarRangePos(scrollItme, 0, 0, 0);
                }
            }
        }

        /// <summary>
        /// Copies the grid's horizontal bar value into ScrollItem, clamped to ScrollItem's range;
        /// the range itself is untouched.
        /// </summary>
        private void ResetScrollItemPos()
        {
            ScrollBar? scrollItme = this.navigationBar1.ScrollItem;
            ScrollBar? hScrollBar = this.dataGridView1.HScrollBar;
            if ((scrollItme != null) && (hScrollBar != null))
            {
                SetScrollBarPos(scrollItme, hScrollBar.Value);
            }
        }

        // 因为View上的滚动条出现或者消失时，DataGridView的大小也会随之改变，
        // 所以按当前客户区重新计算DataGridView的大小，大小有变化时sizeChanged为true
        private void RelayoutDataGridView(out bool sizeChanged)
        {
            sizeChanged = false;

            Size totalbounds = this.ClientSize;
            int navigatBarHight = this.navigationBar1.Height;
            int scrollBarWidth = this.vScrollBar1.Width;
            
            // The grid fills the width left of vScrollBar1 and the height above the navigation
            // bar, plus the height of its own horizontal bar when visible. The navigation bar,
            // added to Controls before the grid, is above it in z-order where they overlap.
            // Example: client 400x300, navigation bar 25, scroll bar 17 and a visible horizontal
            // bar 17 give 383x292.
            int newWidth = totalbounds.Width - scrollBarWidth;
            int newHeight = totalbounds.Height - navigatBarHight;
            if ((this.dataGridView1.HScrollBar != null) && this.dataGridView1.HScrollBar.Visible)
            {
                newHeight += this.dataGridView1.HScrollBar.Height;
            }

            // Negative sizes from a client area smaller than the bars are raised to 0.
            if (newWidth <= 0)
                newWidth = 0;
            if (newHeight <= 0)
                newHeight = 0;
            
            // Sizes are written only when they differ, so sizeChanged reports whether this pass
            // changed anything; timer1_Tick stops once it is false.
            if (newWidth != this.dataGridView1.Width)
            {
                this.dataGridView1.Width = newWidth;
                sizeChanged = true;
            }
            
            if (newHeight != this.dataGridView1.Height)
            {
                this.dataGridView1.Height = newHeight;
                sizeChanged = true;
            }
        }

        /// <summary>
        /// Puts the navigation bar along the bottom, its width short of vScrollBar1, and
        /// vScrollBar1 in the top right corner down to the navigation bar's top; the grid is then
        /// sized by RelayoutDataGridView. SuspendLayout and ResumeLayout batch the moves into one
        /// layout pass.
        /// </summary>
        private void ConDataGridControl_ClientSizeChanged(object? sender, EventArgs e)
        {
            this.SuspendLayout();

            Size totalbounds = this.ClientSize;
            int navigatBarHight = this.navigationBar1.Height;
            int scrollBarWidth = this.vScrollBar1.Width;

            int x = 0;
            int y = 0;

            // 导航条
            y = totalbounds.Height - navigatBarHight;

            int width = totalbounds.Width - scrollBarWidth;
            if (width < 0)
                width = 0;

            this.navigationBar1.Location = new Point(x, y);
            this.navigationBar1.Width = width;

            // scrollBar
            x = totalbounds.Width - scrollBarWidth;
            y = 0;

            int height = totalbounds.Height - navigatBarHight;
            if (height < 0)
                height = 0;

            this.vScrollBar1.Location = new Point(x, y);
            this.vScrollBar1.Height = height;

            // dataGridView
            bool sizeChanged;
            // The sizeChanged result is not used here; repeated passes are left to timer1 when the
            // horizontal bar toggles.
            RelayoutDataGridView(out sizeChanged);

            this.ResumeLayout();
        }

        /// <summary>
        /// While the grid's horizontal bar is visible, label2 takes that bar's bounds and the grid
        /// background colour; otherwise label2 is hidden.
        /// </summary>
        private void ShowLabel2()
        {
            if (this.dataGridView1.HScrollBar.Visible)
            {
                this.SuspendLayout();

                this.label2.BackColor = this.dataGridView1.BackgroundColor;

                Rectangle bounds = this.dataGridView1.HScrollBar.Bounds;
                this.dataGridView1.RectangleToScreen(bounds);
                this.RectangleToClient(bounds);
                this.label2.Bounds = bounds;
                this.label2.Visible = true;

                this.ResumeLayout();
            }
            else
                this.label2.Visible = false;
        }

        /// <summary>
        /// Besides repositioning label2, a visibility change alters the height RelayoutDataGridView
        /// computes, so the relayout is started on timer1 rather than done inside the grid's event.
        /// </summary>
        private void HScrollBar_VisibleChanged(object? sender, EventArgs e)
        {
            ShowLabel2();

            this.timer1.Start();
        }

        private void HScrollBar_LocationChanged(object? sender, EventArgs e)
        {
            ShowLabel2();
        }

        private void HScrollBar_SizeChanged(object? sender, EventArgs e)
        {
            ShowLabel2();
        }

        /// <summary>
        /// Re-sizes the grid on each 10 ms tick and stops once a pass changes nothing. Resizing can
        /// toggle the horizontal bar again, which restarts the cycle through
        /// HScrollBar_VisibleChanged.
        /// </summary>
        private void timer1_Tick(object? sender, EventArgs e)
        {
            this.SuspendLayout();

            bool sizeChanged;
            RelayoutDataGridView(out sizeChanged);

            this.ResumeLayout();

            if (!sizeChanged)
                this.timer1.Stop();
        }

        /// <summary>
        /// Shows curRowIndex + 1, so 0 means no current row and row index 4 shows as 5. Without a
        /// current row, Prev and Next are off and First and Last are on only if rows exist. Row 0
        /// turns First and Prev off, and the last row turns Next and Last off. Indexes below -1, or
        /// at or past RowCount, leave the bar untouched.
        /// </summary>
        private void SetEditItem(int curRowIndex)
        {
            // 不能修改
            if ((curRowIndex < -1) || (curRowIndex >= this.dataGridView1.RowCount))
            {
                return;
            }

            this.navigationBar1.CurrentIndex = curRowIndex + 1;

            // DataGridView没有当前行
            if (curRowIndex == -1)
            {
                this.navigationBar1.EnablePrevNextItem(false);
                if (this.dataGridView1.RowCount <= 0)
                {
                    this.navigationBar1.EnableFirstLastItem(false);
                }
                else
                {
                    this.navigationBar1.EnableFirstLastItem(true);
                }
            }
            // DataGridView的第一个有值行
            else if (curRowIndex == 0)
            {
                this.navigationBar1.EnableFirstPrevItem(false);
                if (this.dataGridView1.RowCount > 1)
                {
                    this.navigationBar1.EnableNextLastItem(true);
                }
                else
                {
                    this.navigationBar1.EnableNextLastItem(false);
                }
            }
            // DataGridView的最后一行
            else if (curRowIndex == (this.dataGridView1.RowCount - 1))
            {
                this.navigationBar1.EnableNextLastItem(false);
                if (this.dataGridView1.RowCount > 1)
                {
                    this.navigationBar1.EnableFirstPrevItem(true);
                }
                else
                {
                    this.navigationBar1.EnableFirstPrevItem(false);
                }
            }
            // DataGridView的其它有值的行
            else
            {
                this.navigationBar1.EnableFirstPrevItem(true);
                this.navigationBar1.EnableNextLastItem(true);
            }
        }

        /// <summary>
        /// Calls SetEditItem only when the row index changes, so moving between cells of one row
        /// leaves the navigation bar alone; a null current row is recorded as -1.
        /// </summary>
        private void dataGridView1_CurrentCellChanged(object? sender, EventArgs e)
        {
            DataGridViewRow? row = this.dataGridView1.CurrentRow;
            if (row == null)
            {
                if (this.curRowIndex != -1)
                {
                    this.curRowIndex = -1;

                    SetEditItem(this.curRowIndex);
                }
            }
            else
            {
                if (this.curRowIndex != row.Index)
                {
                    this.curRowIndex = row.Index;

                    SetEditItem(this.curRowIndex);
                }
            }
        }

        /// <summary>
        /// On Enter, CurrentIndex is read as a 1-based row number. With 10 rows, 4 moves to row
        /// index 3, 0 redisplays the current cell if there is one, and a negative number or
        /// anything from 10 up goes to the last row. Focus then returns to the grid.
        /// </summary>
        private void EditItem_PreviewKeyDown(object? sender, PreviewKeyDownEventArgs e)
        {
            if (e.KeyCode == Keys.Enter)
            {
                int rowIndex = this.navigationBar1.CurrentIndex;

                if ((rowIndex < 0) || (rowIndex >= this.dataGridView1.RowCount))
                {
                    this.dataGridView1.MoveLast();
                }
                else if (rowIndex == 0)
                {
                    if (this.dataGridView1.CurrentRow != null)
                        this.dataGridView1.DisplayCurrentCell();
                }
                else
                {
                    this.dataGridView1.MoveTo(rowIndex - 1);
                }

                if (this.dataGridView1.CanFocus)
                    this.dataGridView1.Focus();
            }
        }

        /// <summary>
        /// Leaving the number box without Enter resets it to the current row's 1-based number.
        /// </summary>
        private void EditItem_Leave(object? sender, EventArgs e)
        {
            this.navigationBar1.CurrentIndex = this.curRowIndex + 1;
        }

        /// <summary>
        /// Each MoveTo from the previous button steps the grid back through MovePrev; the
        /// current-cell handler then updates the number and buttons.
        /// </summary>
        private void MovePrevItem_MoveTo(object? sender, EventArgs e)
        {
            this.dataGridView1.MovePrev();
        }

        /// <summary>
        /// When the button's move ends, keyboard focus goes back to the grid.
        /// </summary>
        private void MovePrevItem_EndMove(object? sender, EventArgs e)
        {
            if (this.dataGridView1.CanFocus)
                this.dataGridView1.Focus();
        }

        /// <summary>
        /// Each MoveTo from the next button steps the grid forward through MoveNext.
        /// </summary>
        private void MoveNextItem_MoveTo(object? sender, EventArgs e)
        {
            this.dataGridView1.MoveNext();
        }

        /// <summary>
        /// Same as MovePrevItem_EndMove: focus returns to the grid when the move ends.
        /// </summary>
        private void MoveNextItem_EndMove(object? sender, EventArgs e)
        {
            if (this.dataGridView1.CanFocus)
                this.dataGridView1.Focus();
        }

        /// <summary>
        /// The mask test accepts any press that includes the left button.
        /// </summary>
        private void MoveLastItem_MouseDown(object? sender, MouseEventArgs e)
        {
            // 其它的鼠标状态为没点击鼠标左键或者点击了多次
            if ((e.Button & MouseButtons.Left) == MouseButtons.Left)
            {
                // 定位到最后一条数据
                this.dataGridView1.MoveLast();

                // 设置表格焦点
                if (this.dataGridView1.CanFocus)
                    this.dataGridView1.Focus();
            }
        }

        /// <summary>
        /// Mirror of MoveLastItem_MouseDown for the first row, with the same left-button mask test.
        /// </summary>
        private void MoveFirstItem_MouseDown(object? sender, MouseEventArgs e)
        {
            // 其它的鼠标状态为没点击鼠标左键或者点击了多次
            if ((e.Button & MouseButtons.Left) == MouseButtons.Left)
            {
                // 定位到第一条数据
                this.dataGridView1.MoveFirst();

                // 设置表格焦点
                if (this.dataGridView1.CanFocus)
                    this.dataGridView1.Focus();
            }
        }

        /// <summary>
        /// True only for the duration of vScrollBar1_Scroll; while set, grid vertical position
        /// changes are not copied back into vScrollBar1.
        /// </summary>
        private bool isUserDoVScroll = false;
        /// <summary>
        /// Horizontal counterpart, set only inside ScrollItem_Scroll and checked by
        /// dataGridView1_HScrollBarPosChanged.
        /// </summary>
        private bool isUserDoHScroll = false;

		#region 控件释放
		/// <summary> 
		/// 清理所有正在使用的资源。
		/// </summary>
		/// <param name="disposing">如果应释放托管资源，为 true；否则为 false。</param>
		protected override void Dispose(bool disposing)
		{
			// The designer container disposes the components registered with it, including timer1;
			// child controls are disposed by the base class.
			if( disposing && (components != null) )
			{
				components.Dispose();
			}
			base.Dispose( disposing );
		}
		#endregion

		#region 窗体设计器生成的代码

		/// <summary> 
		/// 设计器支持所需的方法 - 不要使用
		/// 代码编辑器修改此方法的内容。
		/// </summary>
		private void InitializeComponent()
		{
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ConDataGridControl));
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle1 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle2 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle3 = new System.Windows.Forms.DataGridViewCellStyle();
            this.vScrollBar1 = new System.Windows.Forms.VScrollBar();
            this.label1 = new System.Windows.Forms.Label();
            this.timer1 = new System.Windows.Forms.Timer(this.components);
            this.label2 = new System.Windows.Forms.Label();
            this.navigationBar1 = new ConDataGrid.NavigationBar();
            this.dataGridView1 = new ConDataGrid.ConDataGridView();
            ((System.ComponentModel.ISupportInitialize)(this.dataGridView1)).BeginInit();
            this.SuspendLayout();
            // 
            // vScrollBar1
            // 
            resources.ApplyResources(this.vScrollBar1, "vScrollBar1");
            this.vScrollBar1.Name = "vScrollBar1";
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // timer1
            // 
            this.timer1.Interval = 10;
            this.timer1.Tick += new System.EventHandler(this.timer1_Tick);
            // 
            // label2
            // 
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            // 
            // navigationBar1
            // 
            resources.ApplyResources(this.navigationBar1, "navigationBar1");
            this.navigationBar1.BackColor = System.Drawing.SystemColors.ButtonFace;
            this.navigationBar1.CurrentIndex = 0;
            this.navigationBar1.Name = "navigationBar1";
            // 
            // dataGridView1
            // 
            this.dataGridView1.AllowUserToAddRows = false;
            resources.ApplyResources(this.dataGridView1, "dataGridView1");
            this.dataGridView1.BackgroundColor = System.Drawing.SystemColors.ButtonFace;
            this.dataGridView1.BorderStyle = System.Windows.Forms.BorderStyle.None;
            dataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter;
            dataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold);
            dataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.ControlText;
            dataGridViewCellStyle1.SelectionBackColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(0)))));
            dataGridViewCellStyle1.SelectionForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(255)))), ((int)(((byte)(255)))));
            dataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
            this.dataGridView1.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle1;
            this.dataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            dataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window;
            dataGridViewCellStyle2.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText;
            dataGridViewCellStyle2.SelectionBackColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(0)))));
            dataGridViewCellStyle2.SelectionForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(255)))), ((int)(((byte)(255)))));
            dataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
            this.dataGridView1.DefaultCellStyle = dataGridViewCellStyle2;
            this.dataGridView1.DefaultStyleFont = null;
            this.dataGridView1.GridHeaderModified = false;
            this.dataGridView1.IsGridCanAppend = false;
            this.dataGridView1.IsGridReadOnly = false;
            this.dataGridView1.MarkedRowStyle = null;
            this.dataGridView1.ModifiedImage = null;
            this.dataGridView1.Name = "dataGridView1";
            dataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle3.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle3.SelectionBackColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(0)))));
            dataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dataGridView1.RowHeadersDefaultCellStyle = dataGridViewCellStyle3;
            this.dataGridView1.StyleBackColor = System.Drawing.SystemColors.Window;
            this.dataGridView1.StyleFont = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.dataGridView1.StyleForeColor = System.Drawing.SystemColors.ControlText;
            // 
            // $this
            // 
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.vScrollBar1);
            this.Controls.Add(this.navigationBar1);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.dataGridView1);
            this.Name = "ConDataGridControl";
            Autodesk.Windows.Forms.ContainerExtensions.EnableDefaultAutoScale(this, System.Windows.Forms.AutoScaleMode.Dpi);
            ((System.ComponentModel.ISupportInitialize)(this.dataGridView1)).EndInit();
            this.ResumeLayout(false);

		}
		#endregion

        private System.Windows.Forms.VScrollBar vScrollBar1;
        /// <summary>
        /// Covers the grid's blank area in the grid background colour; positioned by
        /// CleanBlankArea.
        /// </summary>
        private System.Windows.Forms.Label label1;
        /// <summary>
        /// Drives repeated grid relayout after the horizontal bar toggles; its 10 ms interval is
        /// set in InitializeComponent.
        /// </summary>
        private System.Windows.Forms.Timer timer1;
        /// <summary>
        /// Covers the grid's horizontal scroll bar area in the grid background colour; positioned
        /// by ShowLabel2.
        /// </summary>
        private System.Windows.Forms.Label label2;

        private System.ComponentModel.IContainer? components;

        private ConDataGridView dataGridView1;
        private NavigationBar navigationBar1;

        /// <summary>
        /// Last row index passed to SetEditItem. -1 means no current row and is also the starting
        /// value, so the first real row change always updates the navigation bar.
        /// </summary>
        private int curRowIndex = -1;

        /// <summary>
        /// Exposes the hosted grid; range and position changes made through it are mirrored into
        /// this control's bars by the handlers above.
        /// </summary>
        public ConDataGridView GetGridViewControl()
        {
            return (this.dataGridView1);
        }
    }

    // 用于通知
    internal class HScrollBarRangeChangedEventArgs : EventArgs
    {
        /// <summary>
        /// Carries why the grid's horizontal range changed; dataGridView1_HScrollBarRangeChanged
        /// treats ColumnUnfrozen specially and any other reason as a full resync.
        /// </summary>
        public HScrollBarRangeChangedEventArgs(HScrollBarRangeChangedReason reason)
            : base()
        {
            this.reason = reason;
        }

        public HScrollBarRangeChangedReason Reason
        {
            get => this.reason;
            set => this.reason = value;
        }

        private HScrollBarRangeChangedReason reason;
    }

    /// <summary>
    /// Event data for a user sort on a column, holding the column index and requested order.
    /// Handled starts false, or at the given default, so a subscriber can mark the sort as dealt
    /// with.
    /// </summary>
    public class UserSortingOnColumnEventArgs : HandledEventArgs
    {
        public UserSortingOnColumnEventArgs(int indexOfColumnSorted, SortOrder sortOrder)
            : base()
        {
            this.indexOfColumnSorted = indexOfColumnSorted;
            this.sortOrder = sortOrder;
        }

        public UserSortingOnColumnEventArgs(int indexOfColumnSorted, SortOrder sortOrder, bool defaultHandledValue)
            : base(defaultHandledValue)
        {
            this.indexOfColumnSorted = indexOfColumnSorted;
            this.sortOrder = sortOrder;
        }

        public int IndexOfColumnSorted
        {
            get => this.indexOfColumnSorted;
        }

        public SortOrder SortOrder
        {
            get => this.sortOrder;
        }

        private int indexOfColumnSorted;
        private SortOrder sortOrder;
    }

    public struct ColumnInfo
    {
        /// <summary>
        /// default(ColumnInfo) bypasses this constructor, so its name and default value are null
        /// and its length is 0.
        /// </summary>
        public ColumnInfo(string columnName, string defaultValue, int maxEditLength, ColumnValueType valueType, bool readOnly)
        {
            this.columnName = columnName;
            this.defaultVaue = defaultValue;
            this.valueType = valueType;
            // Negative lengths become 0, here and in the MaxEditLength setter; e.g. -5 is stored
            // as 0.
            this.maxEditLength = (maxEditLength >= 0) ? maxEditLength : 0;
            this.readOnly = readOnly;
        }

        public string ColumnName
        {
            get => this.columnName;
            set => this.columnName = value;
        }

        public string DefaultValue
        {
            get => this.defaultVaue;
            set => this.defaultVaue = value;
        }

        public int MaxEditLength
        {
            get => this.maxEditLength;
            set => this.maxEditLength = (value >= 0) ? value : 0;
        }

        public ColumnValueType ValueType
        {
            get => this.valueType;
            set => this.valueType = value;
        }

        public bool ReadOnly
        {
            get => this.readOnly;
            set => this.readOnly = value;
        }

        private string columnName;
        private string defaultVaue;
        private int maxEditLength;
        private ColumnValueType valueType;
        private bool readOnly;
    }

}
