using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using CadHostTests;
using Xunit;

// The host runs one drawing at a time: the tests take turns.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace AuthoringEnvironment.Tests
{
    /// <summary>
    /// BLOOKUPTABLE through the CadHost runner, on the door block of door.block.txt opened in the block
    /// editor with (bedit ...): its lookup action (entity 60) maps the door's width to its size.
    /// </summary>
    public class LookupTableTests
    {
        static readonly string Dir = AppDomain.CurrentDomain.BaseDirectory;
        internal static readonly string Plugin = Path.Combine(Dir, "Autodesk.AutoCAD.AuthoringEnvironment.dll");
        internal static readonly string Block = "(bedit \"" + Path.Combine(Dir, "door.block.txt") + "\")";

        internal static T Find<T>(Form form, string name) where T : Control => (T)form.Controls.Find(name, true).Single();

        /// <summary>The grid's visible cells, row by row ("a|b / c|d").</summary>
        internal static string Dump(DataGridView grid) => string.Join(" / ", grid.Rows.Cast<DataGridViewRow>()
            .Select(r => string.Join("|", r.Cells.Cast<DataGridViewCell>().Where(c => c.OwningColumn.Visible).Select(c => c.FormattedValue))));

        static void Set(DataGridView grid, int column, int row, string value)
        {
            var cell = grid.Rows[row].Cells.Cast<DataGridViewCell>().Where(c => c.OwningColumn.Visible).ElementAt(column);
            grid.CurrentCell = cell;
            cell.Value = value;
        }

        static (string output, int unused) Run(string[] commands, string input, params Action<Form>[] users)
        {
            var run = HostRun.Run(new[] { Plugin }.Concat(commands).ToArray(), input, false, users);
            return (run.output, run.unused);
        }

        /// <summary>Types a value into a cell as a user does: an edit in the cell's text box, ended by moving to the cell below.</summary>
        static void Type(DataGridView grid, int column, int row, string value)
        {
            grid.CurrentCell = grid.Rows[row].Cells.Cast<DataGridViewCell>().Where(c => c.OwningColumn.Visible).ElementAt(column);
            grid.BeginEdit(true);
            grid.EditingControl.Text = value;
            grid.CurrentCell = grid[grid.CurrentCell.ColumnIndex, row + 1];
            Application.DoEvents();
        }

        [Fact]
        public void TypingIntoTheNewRowAddsARow()
        {
            string after = null, second = null;
            var run = Run(new[] { Block, "BLOOKUPTABLE", "BLOOKUPTABLE" }, "60\n60\n", f =>
            {
                DataGridView input = Find<DataGridView>(f, "InputGrid"), output = Find<DataGridView>(f, "OutputGrid");
                Type(input, 0, 2, "1000");
                Type(output, 0, 2, "Wide");
                Type(input, 0, 3, "1100");
                Type(output, 0, 3, "Widest");
                after = Dump(input) + " => " + Dump(output);
                Find<Button>(f, "OkBtn").PerformClick();
            }, f =>
            {
                second = Dump(Find<DataGridView>(f, "InputGrid")) + " => " + Dump(Find<DataGridView>(f, "OutputGrid"));
                Find<Button>(f, "CancelBtn").PerformClick();
            });
            Assert.Equal(0, run.unused);
            Assert.Equal("800 / 900 / 1000 / 1100 /  / Unmatched /  => Narrow / Standard / Wide / Widest /  / Custom / Allow reverse lookup", after);
            Assert.Equal(after, second);
        }

        [Fact]
        public void RefusedOutsideTheBlockEditor()
        {
            var run = Run(new[] { "BLOOKUPTABLE" }, "60\n", f => f.Close());
            Assert.Contains("only available in the block editor", run.output);
            Assert.DoesNotContain("Select a lookup action", run.output);
            Assert.Equal(1, run.unused);
        }

        /// <summary>The text of a message box (Mono's message box form draws it).</summary>
        static string MessageText(Form box) => (string)box.GetType().GetField("msgbox_text", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).GetValue(box);

        [Fact]
        public void EditsTheLookupTableAndWritesItBack()
        {
            string before = null, picked = null, audit = null, selected = null, second = null;
            var run = Run(new[] { Block, "BLOOKUPTABLE", "BLOOKUPTABLE" }, "60\n60\n", f =>
            {
                DataGridView input = Find<DataGridView>(f, "InputGrid"), output = Find<DataGridView>(f, "OutputGrid");
                before = Dump(input) + " => " + Dump(output);
                Find<Button>(f, "AddPropertyBtn").PerformClick();
                // The leaf's width is a new input column: each row gets its value.
                Set(input, 1, 0, "40");
                Set(input, 1, 1, "50");
                Set(input, 0, 2, "1000");
                Set(input, 1, 2, "60");
                Set(output, 0, 2, "Wide");
                // A row with the inputs of the first one: the audit finds it.
                Set(input, 0, 3, "800");
                Set(input, 1, 3, "40");
                Set(output, 0, 3, "Again");
                Find<Button>(f, "AuditBtn").PerformClick();
                selected = string.Join(",", input.SelectedRows.Cast<DataGridViewRow>().Select(r => r.Index).OrderBy(i => i));
                Set(input, 0, 3, "1100");
                Find<Button>(f, "OkBtn").PerformClick();
            }, f =>
            {
                var list = Find<ListView>(f, "ParameterList");
                picked = string.Join(",", list.Items.Cast<ListViewItem>().Select(i => i.Text + ":" + i.SubItems[1].Text));
                foreach (ListViewItem item in list.Items)
                    item.Selected = item.Text == "Leaf";
                Find<Button>(f, "OkBtn").PerformClick();
            }, f =>
            {
                audit = MessageText(f);
                f.Close();
            }, f =>
            {
                second = Dump(Find<DataGridView>(f, "InputGrid")) + " => " + Dump(Find<DataGridView>(f, "OutputGrid"));
                Find<Button>(f, "CancelBtn").PerformClick();
            });
            Assert.Equal(0, run.unused);
            Assert.Equal("800 / 900 /  / Unmatched /  => Narrow / Standard /  / Custom / Allow reverse lookup", before);
            // The width is in the table already, the swing in the block properties table: only the leaf is offered.
            Assert.Equal("Leaf:Leaf", picked);
            Assert.Equal("Two rows have the same input values.", audit);
            Assert.Equal("0,3", selected);
            Assert.Equal("800|40 / 900|50 / 1000|60 / 1100|40 / | / Unmatched| / | => Narrow / Standard / Wide / Again /  / Custom / Allow reverse lookup", second);
        }

        [Fact]
        public void AuditReportsAnIntegerTooLargeForItsInputColumn()
        {
            string block = Path.GetTempFileName(), audit = null;
            File.WriteAllText(block, "PARAM 1 USER Count\nPROP 1 Count Value INT32 0 3\nPARAM 3 LOOKUP Size\nPROP 3 Lookup Lookup TEXT 0 Few\n"
                + "LOOKUP 4 60 Lookup1\nLOOKUPCOL 4 1 Value IN\nLOOKUPCOL 4 3 Lookup OUT Custom\nLOOKUPROW 4 3|Few\n");
            var run = Run(new[] { "(bedit \"" + block + "\")", "BLOOKUPTABLE" }, "60\n", f =>
            {
                Set(Find<DataGridView>(f, "InputGrid"), 0, 0, "99999999999");
                try
                {
                    Find<Button>(f, "AuditBtn").PerformClick();
                }
                finally
                {
                    // Closed in any case, so that an audit that throws leaves no dialog open for the next test.
                    Find<Button>(f, "CancelBtn").PerformClick();
                }
            }, f =>
            {
                audit = MessageText(f);
                f.Close();
            });
            File.Delete(block);
            Assert.Equal(0, run.unused);
            Assert.Equal("A value of the input properties is not valid.", audit);
        }
    }
}
