/*
 * Runs the block table dialog through HostRun and checks what the grid shows and what the block
 * keeps. Each lambda passed to HostRun serves the next form that opens, and modal dialogs nest.
 * The parameter picker or message box opened from the editor is served before the click that
 * opened it returns. The first two tests pass (btable) twice, so the last handler reads back the
 * table the first dialog committed. The helpers reuse LookupTableTests for paths, control lookup
 * and the grid dump. The asserted strings show rows joined by " / " and cells by "|".
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using CadHostTests;
using Xunit;

namespace AuthoringEnvironment.Tests
{
    /// <summary>
    /// The block properties table dialog, opened through the callback that the plug-in registers with the
    /// host, as the block editor's (btable) calls it, on the door block of door.block.txt.
    /// </summary>
    public class PropertiesTableTests
    {
        /// <summary>
        /// Shared with LookupTableTests, so both test classes load the same plug-in and the same
        /// block file.
        /// </summary>
        static readonly string Plugin = LookupTableTests.Plugin;
        static readonly string Block = LookupTableTests.Block;

        static T Find<T>(Form form, string name) where T : Control => LookupTableTests.Find<T>(form, name);

        static string Dump(DataGridView grid) => LookupTableTests.Dump(grid);

        /// <summary>
        /// Columns are ordered by DisplayIndex, where the user sees them, not by collection order.
        /// Each entry is the header and the column's runtime type, e.g. "Width:ListValueSetColumn".
        /// </summary>
        static string Headers(DataGridView grid) => string.Join("|", grid.Columns.Cast<DataGridViewColumn>().OrderBy(c => c.DisplayIndex).Select(c => c.HeaderText + ":" + c.GetType().Name));

        /// <summary>
        /// Find with true also searches submenus, and Single throws unless exactly one item has
        /// that name, so a missing or repeated item fails the test instead of clicking something
        /// else.
        /// </summary>
        static void Click(DataGridView grid, string menuItem) => grid.ContextMenuStrip.Items.Find(menuItem, true).Single().PerformClick();

        /// <summary>
        /// The first listed column becomes the current cell, where a paste starts, and the others
        /// are only added to the selection; columns needs at least one entry since columns[0] is
        /// read.
        /// </summary>
        static void Select(DataGridView grid, int row, params int[] columns)
        {
            // Clearing first keeps an earlier selection from joining the next copy or paste.
            grid.ClearSelection();
            grid.CurrentCell = grid[columns[0], row];
            foreach (int column in columns)
                grid[column, row].Selected = true;
        }

        [Fact]
        public void EditsTheTableThroughTheHostsCallback()
        {
            // Filled inside the form handlers and asserted only after HostRun returns.
            string before = null, picked = null, audit = null, after = null, second = null;
            var run = HostRun.Run(new[] { Plugin, Block, "(btable)", "(btable)" }, "", false, f =>
            {
                var grid = Find<DataGridView>(f, "mMainGrid");
                before = Headers(grid) + " " + Dump(grid);
                var tools = Find<ToolStrip>(f, "toolStrip1");
                // Opens the picker, served by the second handler, and adds a third column at index
                // 2 for the picked parameter.
                tools.Items["mAddPropBtn"].PerformClick();
                // The leaf's values pasted into its new column, then the first row copied and pasted as a new row.
                Clipboard.SetText("40\r\n50\r\n");
                // The two clipboard lines start at row 0 of column 2, so rows 0 and 1 get 40 and
                // 50.
                Select(grid, 0, 2);
                Click(grid, "pasteToolStripMenuItem");
                // Row 0's three cells are copied and pasted at row 2 column 0, the new row, which
                // the after dump shows as a third data row equal to the first.
                Select(grid, 0, 0, 1, 2);
                Click(grid, "copyToolStripMenuItem");
                Select(grid, 2, 0);
                Click(grid, "pasteToolStripMenuItem");
                after = Dump(grid);
                // The audit's message box is served by the third handler before this click
                // returns.
                tools.Items["mAuditBtn"].PerformClick();
                Select(grid, 1, 0);
                Find<Button>(f, "mOkBtn").PerformClick();
            }, f =>
            {
                var list = Find<ListView>(f, "ParameterList");
                // Each picker entry is read as its text and second column, e.g. "Leaf:Real".
                picked = string.Join(",", list.Items.Cast<ListViewItem>().Select(i => i.Text + ":" + i.SubItems[1].Text));
                Find<Button>(f, "OkBtn").PerformClick();
            }, f =>
            {
                audit = Find<Label>(f, "contentLabel").Text.Trim();
                // Dismissing the message lets the first handler go on to OK.
                Find<Button>(f, "button2401").PerformClick();
            }, f =>
            {
                second = Dump(Find<DataGridView>(f, "mMainGrid"));
                f.Close();
            });
            Assert.Equal(0, run.unused);
            Assert.Contains("Command: (btable)\n\"T\"", run.output.Replace("\r", ""));
            // Two list columns and two rows before any edit; the trailing "|" is the empty new
            // row.
            Assert.Equal("Width:ListValueSetColumn|Swing:ListValueSetColumn 800|Not Flipped / 900|Flipped / |", before);
            // The width and the swing are columns already, the size is set by the lookup action: the leaf is offered.
            Assert.Equal("Leaf:Real", picked);
            Assert.Equal("800|Not Flipped|40 / 900|Flipped|50 / 800|Not Flipped|40 / ||", after);
            Assert.Equal("The table has duplicate rows.", audit);
            // The table read back by the second (btable) has two rows; the duplicate third row is
            // not in it.
            Assert.Equal("800|Not Flipped|40 / 900|Flipped|50 / ||", second);
        }

        [Fact]
        public void EditsTheCellsOfValueSetColumns()
        {
            string edited = null, warning = null, second = null;
            // Handler order here: editor, picker, the value warning, then the editor again for the
            // read-back.
            var run = HostRun.Run(new[] { Plugin, Block, "(btable)", "(btable)" }, "", false, f =>
            {
                var grid = Find<DataGridView>(f, "mMainGrid");
                Find<ToolStrip>(f, "toolStrip1").Items["mAddPropBtn"].PerformClick();
                // The leaf's column steps by 10 from 20 to 80: 74 is not in it, and is warned of and set to 70.
                // A width from its list too.
                foreach (var (row, column, value) in new[] { (0, 2, "60"), (1, 2, "74"), (1, 0, "1000") })
                {
                    // Each value goes through a real edit session so the column's own checks run:
                    // BeginEdit(true) opens the editor, its text is set and EndEdit commits it.
                    Select(grid, row, column);
                    grid.BeginEdit(true);
                    grid.EditingControl.Text = value;
                    // For 74 the warning box opens inside EndEdit and is closed by the third
                    // handler.
                    grid.EndEdit();
                }
                edited = Headers(grid) + " " + Dump(grid);
                Select(grid, 0, 0);
                Find<Button>(f, "mOkBtn").PerformClick();
            }, f =>
            {
                var list = Find<ListView>(f, "ParameterList");
                // Only the Leaf entry is left selected; every other entry is deselected.
                foreach (ListViewItem item in list.Items)
                    item.Selected = item.Text == "Leaf";
                Find<Button>(f, "OkBtn").PerformClick();
            }, f =>
            {
                warning = Find<Label>(f, "contentLabel").Text.Trim();
                f.Close();
            }, f =>
            {
                second = Dump(Find<DataGridView>(f, "mMainGrid"));
                f.Close();
            });
            Assert.Equal(0, run.unused);
            // The leaf became an increment column, and the width cell took 1000 from its list.
            Assert.Equal("Width:ListValueSetColumn|Swing:ListValueSetColumn|Leaf:IncrementValueSetColumn 800|Not Flipped|60 / 1000|Flipped|70 / ||", edited);
            Assert.StartsWith("The value is not in the value set", warning);
            Assert.Equal("800|Not Flipped|60 / 1000|Flipped|70 / ||", second);
        }

        [Fact]
        public void NewParameterRefusesABadNameAndAddsItsColumn()
        {
            string headers = null;
            bool stayed = false;
            // Only one (btable) here: the editor, then the new-parameter dialog opened from it.
            var run = HostRun.Run(new[] { Plugin, Block, "(btable)" }, "", false, f =>
            {
                ((ToolStrip)f.Controls.Find("toolStrip1", true).Single()).Items["mNewPropBtn"].PerformClick();
                // The nested dialog has already closed here, so the headers include the column it
                // added.
                headers = Headers(Find<DataGridView>(f, "mMainGrid"));
                Find<Button>(f, "mCancelBtn").PerformClick();
            }, f =>
            {
                var type = Find<ComboBox>(f, "mTypeComboBox");
                type.SelectedItem = type.Items.Cast<object>().Single(i => i.ToString() == "Distance");
                // A name starting with a digit is refused: the dialog stays visible and the host
                // output gets the message asserted below.
                Find<TextBox>(f, "textBox1").Text = "2nd leaf";
                Find<TextBox>(f, "textBox2").Text = "2100";
                Find<Button>(f, "button1").PerformClick();
                stayed = f.Visible;
                // A valid name on the second try closes the dialog and adds the column.
                Find<TextBox>(f, "textBox1").Text = "Height";
                Find<Button>(f, "button1").PerformClick();
            });
            Assert.Equal(0, run.unused);
            Assert.True(stayed);
            Assert.Contains("Invalid or duplicate parameter name: 2nd leaf", run.output);
            // The new Height column is a paste text box column, after the two list columns.
            Assert.Equal("Width:ListValueSetColumn|Swing:ListValueSetColumn|Height:DataGridViewPasteTextBoxColumn", headers);
        }
    }
}
