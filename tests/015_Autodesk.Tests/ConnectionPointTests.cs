/*
 * Runs the connection point command and its tooltip command in the CadHost runner on small text
 * drawings, then checks the saved drawing text. Run builds the argument list and requires a zero
 * exit code and zero run.unused. Xdata, Property and Placement then read that text with regular
 * expressions. XDATA lines with code 1000 hold property names and values in turn. INSERT lines
 * hold each insert's position and normal. Each command's prompts are answered by newline-separated
 * input that starts with a subcommand. The Edit tests also work the property grid through form
 * handlers, and one test changes a private static table of the plug-in by reflection.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Threading;
using System.Windows.Forms;
using CadHostTests;
using Xunit;

namespace ConnectionPoint.Tests
{
    /// <summary>
    /// ACPTOOLTIPS and AUTODESKCONNECTIONPOINT run through the CadHost runner on drawings made for them;
    /// the answers to the prompts are the lines of the input, and the drawing is read back after --save.
    /// </summary>
    public class ConnectionPointTests
    {
        static readonly string Dir = AppDomain.CurrentDomain.BaseDirectory;
        static readonly string Plugin = Path.Combine(Dir, "Autodesk.Interop.ConnectionPoint.dll");
        static readonly string Plant = Path.Combine(Dir, "plant.dwg.txt");
        const string Cmd = "AUTODESKCONNECTIONPOINT";

        /// <summary>Runs the commands on the drawing with the input; each dialog that opens gets the next user action.</summary>
        static (string output, string drawing) Run(string drawing, string[] commands, string input, params Action<Form>[] users)
        {
            // Arguments go in order: --drawing with its path, the plug-in, then each command; one
            // input string answers the prompts of all the commands.
            var run = HostRun.Run(new[] { "--drawing", drawing, Plugin }.Concat(commands).ToArray(), input, true, users);
            Assert.Equal(0, run.code);
            Assert.Equal(0, run.unused);
            return (run.output, run.drawing);
        }

        static string TempDrawing(string text)
        {
            // GetTempFileName creates an empty file, overwritten here; each test deletes it after
            // the run.
            string path = Path.GetTempFileName();
            File.WriteAllText(path, text);
            return path;
        }

        static string[] Xdata(string drawing, string handle)
        {
            // Multiline makes ^ and $ match at every line, and TrimEnd drops the \r that CRLF text
            // leaves before $. Only code 1000 records are taken, in drawing order.
            return Regex.Matches(drawing, "^XDATA " + handle + " 1000 (.*)$", RegexOptions.Multiline).Cast<Match>().Select(m => m.Groups[1].Value.TrimEnd('\r')).ToArray();
        }

        static string Property(string drawing, string handle, string name)
        {
            string[] x = Xdata(drawing, handle);
            int i = Array.IndexOf(x, name);
            // Names sit at even indices with their value at the next one, e.g. [GUID, g, DWG
            // Handle, 40] gives 40 for DWG Handle. A match at an odd index is a value, not a name,
            // so it gives null, and only the first match is looked at.
            return i < 0 || i % 2 != 0 ? null : x[i + 1];
        }

        /// <summary>The insert's position and normal, rounded.</summary>
        static string Placement(string drawing, string handle)
        {
            // Groups 1 and 2 are the second and fourth fields after the handle: "INSERT 50
            // JALRANIX_CONNECTION_POINT 10,0,0 0 1,0,0" gives 10,0,0 and 1,0,0.
            Match m = Regex.Match(drawing, "^INSERT " + handle + @" \S+ (\S+) \S+ (\S+)", RegexOptions.Multiline);
            // Rounds each coordinate to 6 decimals, and adding 0.0 turns -0 into 0 so a tiny
            // negative value prints as 0.
            Func<string, string> round = s => string.Join(",", s.Split(',').Select(v => Math.Round(double.Parse(v, CultureInfo.InvariantCulture), 6) + 0.0));
            return round(m.Groups[1].Value) + " " + round(m.Groups[2].Value);
        }

        static T Find<T>(Form form, string name) where T : Control
        {
            // Single throws unless exactly one control anywhere below the form has that name.
            return (T)form.Controls.Find(name, true).Single();
        }

        [Fact]
        public void InsertCreatesTheBlockTheFirstTimeAndTurnsEachConnectionPointToItsDirection()
        {
            string dwg = TempDrawing("SYSVAR INSUNITS 4\nBLOCK 30 PUMP\nINSERT 40 PUMP 0,0,0\nINSERT 41 PUMP 50,0,0\n");
            // Each Insert answers with the block's handle, a point, two points whose difference
            // gives the direction, then Yes or No. The second run's 3,3,3 to 3,3,-7 is a
            // difference of 0,0,-10, which is asserted below as 0,0,-1.
            var (output, drawing) = Run(dwg, new[] { Cmd, Cmd }, "Insert\n40\n10,0,0\n0,0,0\n0,1,0\nYes\nInsert\n41\n50,0,-5\n3,3,3\n3,3,-7\nNo\n");
            File.Delete(dwg);

            // Two inserts, yet the block definition is created only once.
            Assert.Single(Regex.Matches(drawing, "^BLOCK [0-9A-F]+ JALRANIX_CONNECTION_POINT", RegexOptions.Multiline).Cast<Match>());
            Assert.Contains("REGAPP JALRANIX_CONNECTION_POINT", drawing);
            // Millimetre drawing: scale 25; the head is the upper half of the sphere.
            Assert.Contains(" -25,-25,0 25,25,25 intersect(sphere(25) box(50 50 50))", drawing);
            // Inserts are taken in drawing order, so index 0 is the one made for handle 40.
            var inserts = Regex.Matches(drawing, @"^INSERT ([0-9A-F]+) JALRANIX_CONNECTION_POINT", RegexOptions.Multiline).Cast<Match>().Select(m => m.Groups[1].Value).ToList();
            Assert.Equal(2, inserts.Count);
            Assert.Equal("10,0,0 0,1,0", Placement(drawing, inserts[0]));
            Assert.Equal("40", Property(drawing, inserts[0], "DWG Handle"));
            Assert.Equal("2", Property(drawing, inserts[0], "Pipe Size"));
            Assert.Equal("Piping", Property(drawing, inserts[0], "Domain"));
            Assert.Equal("50,0,-5 0,0,-1", Placement(drawing, inserts[1]));
            Assert.Equal("41", Property(drawing, inserts[1], "DWG Handle"));
            // The second insert, answered No, has no Pipe Size while the first has 2.
            Assert.Null(Property(drawing, inserts[1], "Pipe Size"));
            // Each insert gets its own GUID.
            Assert.NotEqual(Property(drawing, inserts[0], "GUID"), Property(drawing, inserts[1], "GUID"));
        }

        [Fact]
        public void InsertEndedAtThePointPromptLeavesTheDrawingAsItWas()
        {
            string dwg = TempDrawing("BLOCK 30 PUMP\nINSERT 40 PUMP 0,0,0\n");
            // The input ends after the handle, so the point prompt gets no answer and the command
            // ends.
            var (_, drawing) = Run(dwg, new[] { Cmd }, "Insert\n40\n");
            File.Delete(dwg);
            Assert.DoesNotContain("JALRANIX_CONNECTION_POINT", drawing);
        }

        [Fact]
        public void EditShowsTheListsFromTheXmlFileAndOkSavesTheProperties()
        {
            string sizes = null, ends = null, guid = null;
            var (_, drawing) = Run(Plant, new[] { Cmd }, "Edit\n50\n", f =>
            {
                var grid = Find<DataGridView>(f, "_myDataGridView");
                // Rows are keyed by the name in column 0; the new row is skipped since its null
                // name would make ToDictionary throw.
                var rows = grid.Rows.Cast<DataGridViewRow>().Where(r => !r.IsNewRow).ToDictionary(r => (string)r.Cells[0].Value);
                // Value cells are combo cells whose DataSource is a list of BindingObject;
                // DisplayMember is the shown text and ValueMember the stored code, as ends reads
                // e.g. FL=Flanged.
                sizes = string.Join("|", ((List<Autodesk.Interop.ConnectionPoint.BindingObject>)((DataGridViewComboBoxCell)rows["Pipe Size"].Cells[1]).DataSource).Select(b => b.DisplayMember));
                ends = string.Join("|", ((List<Autodesk.Interop.ConnectionPoint.BindingObject>)((DataGridViewComboBoxCell)rows["End Type"].Cells[1]).DataSource).Select(b => b.ValueMember + "=" + b.DisplayMember));
                rows["Facing"].Cells[1].Value = "FF";
                // The GUID label is read after Advanced is clicked; "hidden" is recorded if it
                // stays invisible.
                Find<Button>(f, "AdvancedBtn").PerformClick();
                guid = Find<Label>(f, "GUIDLable").Visible ? Find<Label>(f, "GUIDLable").Text : "hidden";
                Find<Button>(f, "buttonOK").PerformClick();
            });
            Assert.Equal("0.5 \"|0.75 \"|1 \"|1.5 \"|2 \"|3 \"|4 \"|6 \"|8 \"", sizes);
            Assert.Equal("FL=Flanged|BW=Butt weld|SW=Socket weld|THD=Threaded", ends);
            Assert.Equal("11111111-1111-1111-1111-111111111111", guid);
            Assert.Equal("FF", Property(drawing, "50", "Facing"));
            // Only Facing was changed, so Pipe Size keeps 2.
            Assert.Equal("2", Property(drawing, "50", "Pipe Size"));
        }

        /// <summary>Opens the cell's drop-down as a click does; returns the texts it shows after picking the entry that shows pick.</summary>
        static string[] Pick(DataGridView grid, string property, string pick)
        {
            // The matching row's value cell becomes current, so BeginEdit opens its combo box.
            grid.CurrentCell = grid.Rows.Cast<DataGridViewRow>().Single(r => (string)r.Cells[0].Value == property).Cells[1];
            grid.BeginEdit(true);
            var combo = (ComboBox)grid.EditingControl;
            // GetItemText gives the text each item shows, which the asserts below read as display
            // names, not codes.
            string[] shown = combo.Items.Cast<object>().Select(combo.GetItemText).ToArray();
            // A pick not in the list gives IndexOf -1, which leaves nothing selected.
            combo.SelectedIndex = Array.IndexOf(shown, pick);
            grid.EndEdit();
            return shown;
        }

        [Fact]
        public void EditPicksAPipeSizeAndAnEndTypeFromTheirLists()
        {
            string[] sizes = null, ends = null;
            var (_, drawing) = Run(Plant, new[] { Cmd }, "Edit\n50\n", f =>
            {
                var grid = Find<DataGridView>(f, "_myDataGridView");
                sizes = Pick(grid, "Pipe Size", "3 \"");
                ends = Pick(grid, "End Type", "Butt weld");
                Find<Button>(f, "buttonOK").PerformClick();
            });
            Assert.Equal("0.5 \"|0.75 \"|1 \"|1.5 \"|2 \"|3 \"|4 \"|6 \"|8 \"", string.Join("|", sizes));
            Assert.Equal("Flanged|Butt weld|Socket weld|Threaded", string.Join("|", ends));
            // The picks are saved as codes: "3 \"" as 3 and Butt weld as BW.
            Assert.Equal("3", Property(drawing, "50", "Pipe Size"));
            Assert.Equal("BW", Property(drawing, "50", "End Type"));
        }

        [Fact]
        public void EditSavesAPropertyShownUnderAnotherDisplayNameUnderItsOwnName()
        {
            // The display names as a translated resource set gives them: Facing is shown as "Flange facing".
            var table = typeof(Autodesk.Interop.ConnectionPoint.ConnectorUtils).GetField("propertyNameGTL", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Static);
            typeof(Autodesk.Interop.ConnectionPoint.ConnectorUtils).GetMethod("GetPropertyNameDisplayName", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Static).Invoke(null, new object[] { "Facing" });
            var names = (Dictionary<string, string>)table.GetValue(null);
            // The table is static, so the change reaches the plug-in in the run below; finally
            // restores the entry so other tests see the usual name.
            names["Facing"] = "Flange facing";
            try
            {
                var (_, drawing) = Run(Plant, new[] { Cmd }, "Edit\n50\n", f =>
                {
                    var grid = Find<DataGridView>(f, "_myDataGridView");
                    // The row is found by its shown name; the asserts check the value is still
                    // saved under the key Facing.
                    grid.Rows.Cast<DataGridViewRow>().Single(r => (string)r.Cells[0].Value == "Flange facing").Cells[1].Value = "FF";
                    Find<Button>(f, "buttonOK").PerformClick();
                });
                Assert.Equal("FF", Property(drawing, "50", "Facing"));
                Assert.Null(Property(drawing, "50", "Flange facing"));
            }
            finally
            {
                names["Facing"] = "Facing";
            }
        }

        [Fact]
        public void EditChangesThePipeUnitsOfAConnectionPointWithoutAPipeSize()
        {
            // Point 50 here has GUID, DWG Handle and Pipe Units records but no Pipe Size.
            string dwg = TempDrawing("REGAPP JALRANIX_CONNECTION_POINT\nBLOCK 30 PUMP\nBLOCK 32 JALRANIX_CONNECTION_POINT\nINSERT 40 PUMP 0,0,0\nINSERT 50 JALRANIX_CONNECTION_POINT 10,0,0 0 1,0,0\n"
                + "XDATA 50 1001 JALRANIX_CONNECTION_POINT\nXDATA 50 1000 GUID\nXDATA 50 1000 11111111-1111-1111-1111-111111111111\nXDATA 50 1000 DWG Handle\nXDATA 50 1000 40\nXDATA 50 1000 Pipe Units\nXDATA 50 1000 Imperial\n");
            var (_, drawing) = Run(dwg, new[] { Cmd }, "Edit\n50\n", f =>
            {
                Pick(Find<DataGridView>(f, "_myDataGridView"), "Pipe Units", "Metric");
                Find<Button>(f, "buttonOK").PerformClick();
            });
            File.Delete(dwg);
            Assert.Equal("Metric", Property(drawing, "50", "Pipe Units"));
            // Changing the units adds no Pipe Size.
            Assert.Null(Property(drawing, "50", "Pipe Size"));
        }

        [Fact]
        public void EditOfAConnectionPointFromAnExternalReferenceIsReadOnlyWithMetricSizes()
        {
            bool readOnly = false;
            string sizes = null;
            Run(Plant, new[] { Cmd }, "Edit\n60>62\n", f =>
            {
                var grid = Find<DataGridView>(f, "_myDataGridView");
                readOnly = grid.ReadOnly;
                var row = grid.Rows.Cast<DataGridViewRow>().Single(r => (string)r.Cells[0].Value == "Pipe Size");
                // Only the first three entries are compared, enough to show the list is metric.
                sizes = string.Join("|", ((List<Autodesk.Interop.ConnectionPoint.BindingObject>)((DataGridViewComboBoxCell)row.Cells[1]).DataSource).Select(b => b.DisplayMember).Take(3));
                Find<Button>(f, "buttonCancel").PerformClick();
            });
            Assert.True(readOnly);
            Assert.Equal("15 mm|20 mm|25 mm", sizes);
        }

        [Fact]
        public void ChangeTurnsTheConnectionPointAndKeepsItsPosition()
        {
            // Change answers with the handle and two points giving direction 0,0,1; the position
            // 10,0,0 stays.
            var (_, drawing) = Run(Plant, new[] { Cmd }, "Change\n50\n0,0,0\n0,0,1\n");
            Assert.Equal("10,0,0 0,0,1", Placement(drawing, "50"));
        }

        [Fact]
        public void ChangeTurnsTheConnectionPointToANearlyUprightDirection()
        {
            // 1,0,100 has length sqrt(10001) ≈ 100.005, giving about 0.0099995000 and 0.9999500,
            // which round to 0.01 and 0.99995.
            var (_, drawing) = Run(Plant, new[] { Cmd }, "Change\n50\n0,0,0\n1,0,100\n");
            Assert.Equal("10,0,0 0.01,0,0.99995", Placement(drawing, "50"));
        }

        [Fact]
        public void ConnectGivesBothTheSameGuidAndDisconnectGivesANewOne()
        {
            // Three runs: Connect 51 to 50, List 51, then Disconnect 50.
            var (output, drawing) = Run(Plant, new[] { Cmd, Cmd, Cmd }, "Connect\n51\n50\nList\n51\nDisconnect\n50\n");
            Assert.Contains("The connection points are connected.", output);
            // Only text after the List prompt is searched, so the GUID must come from the listing.
            Assert.Contains(" GUID: 11111111-1111-1111-1111-111111111111", output.Substring(output.IndexOf("List the properties", StringComparison.Ordinal)));
            Assert.Contains("The connection point is disconnected.", output);
            // After the disconnect 51 keeps the shared GUID and 50 gets a fresh one.
            Assert.Equal("11111111-1111-1111-1111-111111111111", Property(drawing, "51", "GUID"));
            string fresh = Property(drawing, "50", "GUID");
            Assert.True(Guid.TryParse(fresh, out _));
            Assert.NotEqual("11111111-1111-1111-1111-111111111111", fresh);
        }

        [Fact]
        public void ConnectToAConnectionPointWithoutItsAttachedBlockFailsAndChangesNothing()
        {
            var (output, drawing) = Run(Plant, new[] { Cmd }, "Connect\n50\n52\n");
            Assert.Contains("The connection points could not be connected.", output);
            // 50 keeps its GUID: the failed connect writes nothing.
            Assert.Equal("11111111-1111-1111-1111-111111111111", Property(drawing, "50", "GUID"));
        }

        [Fact]
        public void ListWritesThePropertiesOfAConnectionPointAndNothingForAnIncompleteOne()
        {
            var (output, _) = Run(Plant, new[] { Cmd, Cmd }, "List\n50\nList\n52\n");
            // Splitting at each "Command: " prompt gives one piece per command run, in order.
            string[] runs = output.Split(new[] { "Command: " }, StringSplitOptions.RemoveEmptyEntries);
            Assert.Contains(" JALRANIX_CONNECTION_POINT\r\n GUID: 11111111-1111-1111-1111-111111111111\r\n DWG Handle: 40\r\n Pipe Size: 2\r\n Pipe Units: Imperial\r\n End Type: FL\r\n Facing: RF\r\n", runs[0]);
            Assert.DoesNotContain("GUID:", runs[1]);
        }

        [Fact]
        public void ExportWritesTheConnectionPointWithItsPlaceToXml()
        {
            // The export goes to a folder named after the current UI culture beside the tests, in
            // a file named after the point's GUID; it is deleted before and after.
            string file = Path.Combine(Dir, Thread.CurrentThread.CurrentUICulture.Name, "JalranixConnectionPoint_11111111-1111-1111-1111-111111111111.xml");
            File.Delete(file);
            Run(Plant, new[] { Cmd }, "Export\n50\n");
            var props = System.Xml.Linq.XDocument.Load(file).Descendants("Attribute").ToDictionary(a => (string)a.Attribute("name"), a => (string)a.Attribute("value"));
            File.Delete(file);
            Assert.Equal("(10,0,0)", props["Location"]);
            Assert.Equal("(1,0,0)", props["Direction"]);
            Assert.Equal("40", props["DWG Handle"]);
            Assert.Equal("RF", props["Facing"]);
        }

        [Fact]
        public void HighlightShowsTheConnectedConnectionPointsAndTheirBlocks()
        {
            // The empty last line ends the Highlight prompt.
            var (output, _) = Run(Plant, new[] { Cmd, Cmd }, "Connect\n51\n50\nHighlight\n50\n\n");
            string shown = output.Substring(output.LastIndexOf("Highlight a connection point", StringComparison.Ordinal));
            // Every handle marked as highlighted after the last Highlight prompt, deduplicated and
            // sorted: the two connected points and the blocks 40 and 41.
            var highlighted = Regex.Matches(shown, @"\[highlighted ([0-9A-F>]+)\]").Cast<Match>().Select(m => m.Groups[1].Value).Distinct().OrderBy(h => h);
            Assert.Equal(new[] { "40", "41", "50", "51" }, highlighted);
        }

        [Fact]
        public void HighlightOfAConnectionPointWhoseBlockIsGoneSaysSo()
        {
            var (output, _) = Run(Plant, new[] { Cmd }, "Highlight\n53\n\n");
            Assert.Contains("The connection point could not be highlighted: eUnknownHandle", output);
        }

        [Fact]
        public void TooltipsOnShowTheVisiblePropertiesOfAConnectionPointAndOffStopsThem()
        {
            // On, List, Off, List: only the first List may show a tooltip.
            var (output, _) = Run(Plant, new[] { "ACPTOOLTIPS", Cmd, "ACPTOOLTIPS", Cmd }, "On\nList\n50\nOff\nList\n50\n");
            Assert.Contains("Connection point tooltips [On/Off] <On>: Off", output);
            Assert.Single(Regex.Matches(output, @"\[tooltip").Cast<Match>());
            // The tooltip leaves out GUID and DWG Handle.
            Assert.Contains("[tooltip: Connection point\nPipe Size:  2\nPipe Units:  Imperial\nEnd Type:  FL\nFacing:  RF]", output);
        }
    }
}
