/*
 * Drives the ConDataGrid control as a host application would, through a Host that puts the grid on
 * a shown form in virtual mode and feeds it from its own string table. Edits pushed by the grid
 * land back in that table, so find and replace results are checked there. Mouse, key and scroll
 * input is raised by calling the controls' protected handlers through reflection. Printing is
 * checked by drawing pages into bitmaps through the host's PrintPage handler until it reports no
 * more pages.
 */
using System;
using System.Drawing;
using System.Drawing.Printing;
using System.Reflection;
using System.Windows.Forms;
using ConDataGrid;
using Xunit;
using Result = ConDataGrid.ConDataGridView.FindReplaceResult;

// Mono's WinForms keeps to one thread.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace ConDataGrid.Tests
{
    /// <summary>
    /// A host as the README example sets one up: a form with the grid, columns added, rows given
    /// through the virtual-mode events from the host's own table.
    /// </summary>
    sealed class Host : IDisposable
    {
        /// <summary>
        /// Row i holds "item"+i, i*7 and "red apple" on even rows or "blue" on odd rows; for
        /// example row 3 is "item3", "21", "blue".
        /// </summary>
        public readonly string[,] Rows;
        public readonly Form Form = new Form { ClientSize = new Size(500, 300) };
        public readonly ConDataGridControl Control = new ConDataGridControl { Dock = DockStyle.Fill };
        /// <summary>
        /// Read from the control on each use rather than stored.
        /// </summary>
        public ConDataGridView View => Control.GetGridViewControl();

        public Host(int count)
        {
            Rows = new string[count, 3];
            for (int i = 0; i < count; i++)
            {
                Rows[i, 0] = "item" + i;
                Rows[i, 1] = (i * 7).ToString();
                Rows[i, 2] = i % 2 == 0 ? "red apple" : "blue";
            }
            View.AddColumn(new ColumnInfo("Name", "", 50, ColumnValueType.Text, false));
            View.AddColumn(new ColumnInfo("Size", "0", 10, ColumnValueType.Numeric, false));
            View.AddColumn(new ColumnInfo("Note", "", 80, ColumnValueType.Text, false));
            View.CellValueNeeded += (s, e) => e.Value = Rows[e.RowIndex, e.ColumnIndex];
            // The cast means only string values can be pushed back into the table.
            View.CellValuePushed += (s, e) => Rows[e.RowIndex, e.ColumnIndex] = (string)e.Value;
            // Columns and both value handlers are in place before Init and LoadAllRows(count),
            // which sets the row count the grid asks values for.
            View.Init();
            View.LoadAllRows(count);
            Form.Controls.Add(Control);
            // Showing the form and pumping events gives the grid its size and layout, which the
            // later displayed-row and scroll-bar checks read.
            Form.Show();
            Application.DoEvents();
        }

        /// <summary>
        /// Found by its control name; the cast fails if that child is not a NavigationBar.
        /// </summary>
        public NavigationBar Bar => (NavigationBar)Control.Controls["navigationBar1"];

        /// <summary>Column header selection, as the host's freeze command needs.</summary>
        public ConDataGridView SelectColumns(params int[] columns)
        {
            // WinForms refuses ColumnHeaderSelect while any column can still be sorted
            // automatically, so sorting is turned off first.
            foreach (DataGridViewColumn c in View.Columns)
                c.SortMode = DataGridViewColumnSortMode.NotSortable;
            View.SetSelectionMode(DataGridViewSelectionMode.ColumnHeaderSelect);
            // Clears any earlier selection so only the listed columns end up selected.
            View.ClearSelection();
            foreach (int c in columns)
                View.Columns[c].Selected = true;
            return View;
        }

        /// <summary>A left press and release, as the mouse gives it.</summary>
        public static void Click(Control c)
        {
            // Left button, one click, at (2, 2) inside the control, with no wheel movement.
            var e = new MouseEventArgs(MouseButtons.Left, 1, 2, 2, 0);
            Invoke(c, "OnMouseDown", e);
            Invoke(c, "OnMouseUp", e);
            Application.DoEvents();
        }

        /// <summary>
        /// The method is looked up on Control, but the call is virtual, so an override in the
        /// control's own type runs.
        /// </summary>
        public static void Invoke(Control c, string method, EventArgs e) =>
            typeof(Control).GetMethod(method, BindingFlags.Instance | BindingFlags.NonPublic)
                .Invoke(c, new object[] { e });

        /// <summary>
        /// The host's PrintDocument.PrintPage handler: the grid splits itself into pages for the
        /// paper and draws the one asked for.
        /// </summary>
        int page;
        /// <summary>
        /// page counts the pages already printed in this job and is reset whenever the grid has no
        /// print setup.
        /// </summary>
        public void PrintPage(object sender, PrintPageEventArgs e)
        {
            // The first call of a job sets up the page split for this paper's margins, with
            // "Items" as the title.
            if (!View.IsPrintInit)
            {
                View.InitPrint(e.MarginBounds, "Items");
                page = 0;
            }
            page++;
            View.DrawPage(e.Graphics, e.MarginBounds, page, false);
            // With NumPages 3, calls one and two set HasMorePages and the third clears it and ends
            // the job through TermPrint, so the next print starts a new setup.
            e.HasMorePages = page < View.NumPages;
            if (!e.HasMorePages)
                View.TermPrint();
        }

        public void Dispose() => Form.Dispose();
    }

    public class GridTests
    {
        /// <summary>
        /// With 40 rows the grid needs more than one screen, which gives the scroll bar a range to
        /// check.
        /// </summary>
        [Fact]
        public void GridShowsTheRowsItsHostSupplies()
        {
            using (var host = new Host(40))
            {
                Assert.Equal(40, host.View.RowCount);
                // The indexer is [column, row], so [1, 3] reads the Size of row 3, 3*7 = 21.
                Assert.Equal("item3", host.View[0, 3].FormattedValue);
                Assert.Equal("21", host.View[1, 3].FormattedValue);
                // The grid's vertical range went to the control's own bar.
                var bar = (VScrollBar)host.Control.Controls["vScrollBar1"];
                Assert.True(bar.Maximum > 0);
                int shown = host.View.DisplayedRowCount(false);
                Assert.True(shown > 5);
                // A page down on that bar scrolls the grid by the rows it shows.
                typeof(ScrollBar).GetMethod("OnScroll", BindingFlags.Instance | BindingFlags.NonPublic)
                    .Invoke(bar, new object[] { new ScrollEventArgs(ScrollEventType.LargeIncrement, 0, bar.LargeChange) });
                // After one large increment the first row shown must be the one just past the rows
                // that were shown, so the step equals the displayed row count.
                Assert.Equal(shown, host.View.FirstDisplayedScrollingRowIndex);
            }
        }

        [Fact]
        public void NavigationBarMovesTheCurrentRow()
        {
            // Ten rows, so the last row index is 9 while the bar counts from one and shows 10.
            using (var host = new Host(10))
            {
                var bar = host.Bar;
                Host.Click(bar.MoveLastItem);
                Assert.Equal(9, host.View.CurrentCell.RowIndex);
                Assert.Equal(10, bar.CurrentIndex);
                Assert.False(bar.MoveNextItem.Enabled);
                Assert.True(bar.MovePrevItem.Enabled);

                Host.Click(bar.MovePrevItem);
                Assert.Equal(8, host.View.CurrentCell.RowIndex);

                Host.Click(bar.MoveFirstItem);
                Assert.Equal(0, host.View.CurrentCell.RowIndex);
                Assert.False(bar.MoveFirstItem.Enabled);

                Host.Click(bar.MoveNextItem);
                Assert.Equal(1, host.View.CurrentCell.RowIndex);
                // The edit box shows the record number counting from one, so row index 1 shows
                // "2".
                Assert.Equal("2", bar.EditItem.Text);
            }
        }

        [Theory]
        [InlineData("4", 3)]   // one-based
        [InlineData("99", 9)]  // past the end: the last row
        [InlineData("abc", 5)] // unreadable: 0, which only shows the current row
        public void TypedRecordNumberMovesTheGrid(string typed, int row)
        {
            using (var host = new Host(10))
            {
                // Starts from row 5, which is where an unreadable entry leaves the grid.
                host.View.MoveTo(5);
                host.Bar.EditItem.Text = typed;
                // Enter is raised through the box's protected preview-key handler, the path a
                // typed record number takes.
                Host.Invoke(host.Bar.EditItem, "OnPreviewKeyDown", new PreviewKeyDownEventArgs(Keys.Enter));
                Assert.Equal(row, host.View.CurrentCell.RowIndex);
            }
        }

        [Fact]
        public void FindsAndReplacesInTheCurrentColumn()
        {
            using (var host = new Host(6))
            {
                var view = host.View;
                // The search runs in the column of the current cell, here column 0.
                view.CurrentCell = view[0, 0];
                Assert.Equal(Result.Find, view.FindNext("item4", StringComparison.Ordinal, true));
                Assert.Equal(4, view.CurrentCell.RowIndex);
                // From row 4 with true no later row holds item1; with false the search reaches row
                // 1, which lies above, so the flag sets which way it goes.
                Assert.Equal(Result.NotFind, view.FindNext("item1", StringComparison.Ordinal, true));
                Assert.Equal(Result.Find, view.FindNext("ITEM1", StringComparison.OrdinalIgnoreCase, false));
                Assert.Equal(1, view.CurrentCell.RowIndex);
                // A find leaves the matched cell in edit mode; ending the edit lets the current
                // cell be moved.
                view.EndEdit();

                view.CurrentCell = view[0, 2];
                // The result is NotFind here, yet the replaced text still has to reach Rows[2, 0]
                // through CellValuePushed once the edit is ended.
                Assert.Equal(Result.NotFind, view.ReplaceCurrent("item2", "thing2", StringComparison.Ordinal, true));
                view.EndEdit();
                Assert.Equal("thing2", host.Rows[2, 0]);

                view.CurrentCell = view[0, 0];
                // Row 2 already reads thing2, so it holds no "item" and stays as it is while every
                // other row loses "em".
                Assert.Equal(Result.Find, view.ReplaceAll("item", "it", StringComparison.Ordinal, true));
                Assert.Equal(new[] { "it0", "it1", "thing2", "it3", "it4", "it5" },
                    new[] { host.Rows[0, 0], host.Rows[1, 0], host.Rows[2, 0], host.Rows[3, 0], host.Rows[4, 0], host.Rows[5, 0] });
            }
        }

        [Fact]
        public void FindSelectsTheMatchInTheTextThatTheColumnsFormatShows()
        {
            using (var host = new Host(6))
            {
                var view = host.View;
                // Added after the host's handler, so it overwrites column 1's string with an int
                // that the format can apply to.
                view.CellValueNeeded += (s, e) => { if (e.ColumnIndex == 1) e.Value = int.Parse(host.Rows[e.RowIndex, 1]); };
                view.Columns[1].DefaultCellStyle.Format = "0000";
                view.CurrentCell = view[1, 0];
                // With the "0000" format rows 0 to 3 show 0000, 0007, 0014 and 0021, so the first
                // match of "21" is row 3.
                Assert.Equal(Result.Find, view.FindNext("21", StringComparison.Ordinal, true));
                Assert.Equal(3, view.CurrentCell.RowIndex);
                var box = (DataGridViewTextBoxEditingControl)view.EditingControl;
                Assert.Equal("0021", box.Text);
                // The selection covers the matched text inside the formatted string, not the raw
                // value 21.
                Assert.Equal("21", box.SelectedText);
            }
        }

        [Fact]
        public void ReplaceIsRefusedOnAReadOnlyGridAndLeavesTheRows()
        {
            using (var host = new Host(3))
            {
                host.View.CurrentCell = host.View[2, 0];
                host.View.IsGridReadOnly = true;
                // Both replace calls must report ReadOnly, and the table row that holds "red"
                // keeps its text.
                Assert.Equal(Result.ReadOnly, host.View.ReplaceAll("red", "green", StringComparison.Ordinal, true));
                Assert.Equal(Result.ReadOnly, host.View.ReplaceCurrent("red", "green", StringComparison.Ordinal, true));
                Assert.Equal("red apple", host.Rows[0, 2]);
            }
        }

        [Fact]
        public void ReplaceAllReplacesEveryMatchInACell()
        {
            using (var host = new Host(2))
            {
                host.Rows[0, 2] = "a-a";
                host.View.CurrentCell = host.View[2, 0];
                // "ab" contains the search text "a", yet each of the two original matches is
                // replaced once: "a-a" becomes "ab-ab".
                host.View.ReplaceAll("a", "ab", StringComparison.Ordinal, true);
                Assert.Equal("ab-ab", host.Rows[0, 2]);
            }
        }

        [Fact]
        public void FreezesTheSelectedColumnsAndUnfreezesThem()
        {
            using (var host = new Host(5))
            {
                var view = host.SelectColumns(0, 1);

                // Columns 0 and 1 are side by side, so they can be frozen; once frozen, only
                // unfreezing is offered.
                Assert.True(view.CanFreezeCols());
                view.OnFreezeColumns();
                Assert.True(view.Columns[0].Frozen && view.Columns[1].Frozen);
                Assert.False(view.Columns[2].Frozen);
                Assert.True(view.CanUnfreezeCols());
                Assert.False(view.CanFreezeCols());

                view.OnUnFreezeColumns();
                Assert.False(view.CanUnfreezeCols());
                Assert.True(view.CanFreezeCols());
            }
        }

        [Fact]
        public void ColumnsThatAreNotSideBySideCannotBeFrozen()
        {
            using (var host = new Host(5))
            {
                var view = host.SelectColumns(0, 2);
                // Columns 0 and 2 have column 1 between them; once column 1 is hidden they count
                // as neighbours.
                Assert.False(view.CanFreezeCols());
                // A hidden column between them doesn't count.
                view.Columns[1].Visible = false;
                Assert.True(view.CanFreezeCols());
            }
        }

        [Fact]
        public void MarksRowsAndGivesBackTheirStyle()
        {
            using (var host = new Host(6))
            {
                var view = host.View;
                view.MarkedRowStyle = new DataGridViewCellStyle { BackColor = Color.Yellow };
                view.AddMarkedRow(1);
                view.AddMarkedRow(4);
                // Only rows 0 to 5 exist, so this mark is dropped and the count stays at 2.
                view.AddMarkedRow(6); // no such row
                Assert.Equal(2, view.MarkedRowsCount);
                Assert.Equal(Color.Yellow, view.Rows[4].InheritedStyle.BackColor);

                view.MarkedRowStyle = new DataGridViewCellStyle { BackColor = Color.Pink };
                // Setting a new style also restyles rows that were marked before.
                Assert.Equal(Color.Pink, view.Rows[1].InheritedStyle.BackColor);

                view.RemoveMarkedRow(1);
                Assert.Equal(1, view.MarkedRowsCount);
                Assert.NotEqual(Color.Pink, view.Rows[1].InheritedStyle.BackColor);
                view.ClearMarkedRows();
                Assert.Equal(0, view.MarkedRowsCount);
                Assert.NotEqual(Color.Pink, view.Rows[4].InheritedStyle.BackColor);
            }
        }

        [Fact]
        public void MarksFollowTheirRowsWhenRowsBeforeThemAreDeleted()
        {
            using (var host = new Host(6))
            {
                var view = host.View;
                view.MarkedRowStyle = new DataGridViewCellStyle { BackColor = Color.Yellow };
                view.AddMarkedRow(1);
                view.AddMarkedRow(3);
                view.AddMarkedRow(5);
                // Rows 3 and 0 are deleted: the mark on row 3 goes, row 1 moves to 0 with one
                // deleted row before it, and row 5 moves to 3 with two.
                view.ChangeMarkedRows(new[] { 3, 0 });
                view.SaveAllMarkedRows(out int[] rows);
                Assert.Equal(new[] { 0, 3 }, rows);
            }
        }

        [Fact]
        public void CopiesTheSelectionToTheClipboard()
        {
            using (var host = new Host(4))
            {
                var view = host.View;
                view.SetSelectionMode(DataGridViewSelectionMode.CellSelect);
                view.ClearSelection();
                view[0, 1].Selected = true;
                view[1, 1].Selected = true;
                view.OnEditCopy();
                // Row 1's two cells are copied tab-separated; Trim drops the line break after
                // them.
                Assert.Equal("item1\t7", Clipboard.GetText().Trim());
            }
        }

        [Fact]
        public void PrintsPagesThroughThePrintPageHandler()
        {
            using (var host = new Host(40))
            {
                // A 400x300 page: one column page, the 40 rows over several row pages.
                var paper = new Rectangle(0, 0, 400, 300);
                var pages = new System.Collections.Generic.List<Bitmap>();
                bool more = true;
                while (more)
                {
                    var bmp = new Bitmap(400, 300);
                    using (var g = Graphics.FromImage(bmp))
                    {
                        g.Clear(Color.White);
                        var e = new PrintPageEventArgs(g, paper, paper, new PageSettings());
                        host.PrintPage(host, e);
                        more = e.HasMorePages;
                    }
                    pages.Add(bmp);
                }
                var view = host.View;
                // The expected page count takes both header lines of text, 60 pixels and the
                // column header off the height. For example, with a font 13 high, headers 23 and
                // rows 22, that leaves 191 pixels, 8 rows per page and (40+7)/8 = 5 pages.
                int rowsPerPage = (300 - view.Font.Height * 2 - 60 - view.ColumnHeadersHeight) / view.Rows[0].Height;
                Assert.Equal((40 + rowsPerPage - 1) / rowsPerPage, pages.Count);
                // The last page ended the print job, so no setup is left over.
                Assert.False(view.IsPrintInit);
                // The table's frame and text are on each page.
                foreach (var page in pages)
                {
                    // Every second pixel in each direction is sampled, 200 by 150 points, and more
                    // than 100 of them must be dark.
                    int dark = 0;
                    for (int x = 0; x < 400; x += 2)
                        for (int y = 0; y < 300; y += 2)
                            if (page.GetPixel(x, y).GetBrightness() < 0.5) dark++;
                    Assert.True(dark > 100, dark.ToString());
                }
            }
        }

        [Fact]
        public void APageTooSmallForHeaderAndFooterIsNotPrinted()
        {
            using (var host = new Host(3))
            {
                // At 60 pixels high the page has no room left for rows, so no print setup is made
                // and there are no pages.
                host.View.InitPrint(new Rectangle(0, 0, 400, 60), "Items");
                Assert.False(host.View.IsPrintInit);
                Assert.Equal(0, host.View.NumPages);
            }
        }
    }
}
