/*
 * Tests the data-extraction plug-in through the host runner, in a temporary folder that each test
 * instance builds and deletes: two drawings copied into dwgs, plus a host drawing holding a single
 * SYSVAR line. Template writes text templates made of TYPE, PROPERTY, FILE and OUTPUT lines, with
 * optional report lines, that send CSV output to out.csv. Command-line tests answer prompts with
 * input lines. Wizard tests pass form actions in the order the dialogs open, find controls with
 * the recursive All, Button and Named, and use reflection to raise a right mouse-down on a grid
 * cell or to clear a static field. Assertions read the CSV, the saved templates and the drawing
 * text that the runner returns.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using CadHostTests;
using Xunit;

namespace DataExtractionWizard.Tests
{
    /// <summary>
    /// -DATAEXTRACTION runs through the CadHost runner on two drawings made for it (doors and a
    /// window with attributes, lines and circles): the template's answers are the lines of the input.
    /// </summary>
    public class DataExtractionTests : IDisposable
    {
        static readonly string Dir = AppDomain.CurrentDomain.BaseDirectory;
        static readonly string Plugin = Path.Combine(Dir, "Autodesk.AutoCAD.DataExtractionWizard.dll");
        /// <summary>
        /// xUnit builds a new instance for each test, and the Guid in "N" form (32 hex digits)
        /// gives each test its own folder.
        /// </summary>
        readonly string work = Path.Combine(Path.GetTempPath(), "p021-" + Guid.NewGuid().ToString("N"));

        public DataExtractionTests()
        {
            Directory.CreateDirectory(Path.Combine(work, "dwgs"));
            // The copies are renamed a.dwg and b.dwg, because templates name them relatively as
            // dwgs/a.dwg and dwgs/b.dwg.
            File.Copy(Path.Combine(Dir, "doors-a.dwg"), Path.Combine(work, "dwgs", "a.dwg"));
            File.Copy(Path.Combine(Dir, "doors-b.dwg"), Path.Combine(work, "dwgs", "b.dwg"));
            // The host drawing holds only this line; extraction tables are written into it.
            File.WriteAllText(Path.Combine(work, "host.dwg"), "SYSVAR INSUNITS 4\n");
        }

        public void Dispose()
        {
            // The recursive delete also removes every template, CSV and drawing a test wrote.
            Directory.Delete(work, true);
        }

        /// <summary>A template of the doors and windows of the drawings, output to out.csv beside it.</summary>
        string Template(string name, string drawingB = "dwgs/b.dwg", string extra = "")
        {
            string path = Path.Combine(work, name);
            // FILE paths stay relative to the template's folder, while the CSV path is absolute.
            // extra comes after the OUTPUT lines and must end in \n itself.
            File.WriteAllText(path, "TYPE DOOR\nTYPE WINDOW\nPROPERTY WIDTH\nPROPERTY MAKER\nFILE dwgs/a.dwg\nFILE " + drawingB + "\n"
                + "OUTPUT OuputFlags ExportFile\nOUTPUT FileName " + Path.Combine(work, "out.csv") + "\nOUTPUT FileOutputType CSV_SYSTEMDEFAULT\n" + extra);
            return path;
        }

        string Run(string input)
        {
            // No form actions are passed, so only the exit code is checked, not the unused count.
            var run = HostRun.Run(new[] { "--drawing", Path.Combine(work, "host.dwg"), Plugin, "-DATAEXTRACTION" }, input, false);
            Assert.Equal(0, run.code);
            return run.output;
        }

        /// <summary>
        /// Stripping \r lets expectations use \n whatever line endings the plug-in writes; this
        /// throws if out.csv was never written.
        /// </summary>
        string Csv => File.ReadAllText(Path.Combine(work, "out.csv")).Replace("\r", "");

        /// <summary>
        /// Depth-first: each control comes before its descendants, so a form holding a panel with a
        /// button yields [panel, button].
        /// </summary>
        static Control[] All(Control parent) => parent.Controls.Cast<Control>().SelectMany(c => new[] { c }.Concat(All(c))).ToArray();

        /// <summary>Clicks the button of the form whose text (without its mnemonic) is the text.</summary>
        static Action<Form> Click(string text) => f => Button(f, text).PerformClick();

        /// <summary>Types the file name into the file dialog and saves.</summary>
        static Action<Form> SaveAs(string file) => f =>
        {
            // In the file dialog the name box is taken to be the first editable (DropDown) combo
            // box.
            All(f).OfType<ComboBox>().First(c => c.DropDownStyle == ComboBoxStyle.DropDown).Text = file;
            Click("Save")(f);
        };

        [Fact]
        public void ContextMenuUpgradesALegacyTableToOneLinkedToASavedTemplate()
        {
            string drawing = Path.Combine(work, "legacy.dwg");
            // A table 300 carrying XDATA under the ACDXLEGACY app, whose strings are the template
            // lines, makes the table count as a legacy extraction.
            File.WriteAllText(drawing, "REGAPP ACDXLEGACY\nTABLE 300 20,20,0 3 3 Standard\nCELL 300 0 0 Doors\nCELL 300 2 1 DOOR\nXDATA 300 1001 ACDXLEGACY\n"
                + "XDATA 300 1000 TYPE DOOR\nXDATA 300 1000 PROPERTY WIDTH\nXDATA 300 1000 FILE dwgs/a.dwg\nXDATA 300 1000 FILE dwgs/b.dwg\nXDATA 300 1000 OUTPUT TableTitle Doors\n");
            string dxex = Path.Combine(work, "upgraded.dxex");
            // The plug-in registers its menu once a process, as the host loads it once; the runs before this one ended it.
            typeof(Autodesk.AutoCAD.DataExtractionWizard.MyApplication).GetField("m_menu", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Static).SetValue(null, null);

            // The input picks table 300 and then item 1 of its menu. The actions answer Yes to the
            // upgrade question, then save the new template as upgraded.dxex.
            var run = HostRun.Run(new[] { "--drawing", drawing, Plugin, "CONTEXTMENU" }, "300\n1\n", true, Click("Yes"), SaveAs(dxex));

            Assert.True(run.code == 0, run.output);
            Assert.Equal(0, run.unused);
            Assert.Contains("1 Data Extraction > Upgrade Data Extraction Table", run.output);
            Assert.Contains("TYPE DOOR", File.ReadAllText(dxex));
            // The path is escaped because its backslashes and dots would otherwise act as regex
            // syntax.
            Assert.Matches("DATALINK [0-9A-F]+ Data_Extraction_-_upgraded.dxex " + System.Text.RegularExpressions.Regex.Escape(dxex), run.drawing);
            // After the upgrade the XDATA is gone, the title and DOOR cells stay, a Count header
            // appears, and the widths 900 and 800 fill column 2 of rows 2 and 3.
            Assert.DoesNotContain("XDATA 300", run.drawing);
            Assert.Contains("CELL 300 0 0 Doors", run.drawing);
            Assert.Contains("CELL 300 1 0 Count", run.drawing);
            Assert.Contains("CELL 300 2 1 DOOR", run.drawing);
            Assert.Contains("CELL 300 2 2 900", run.drawing);
            Assert.Contains("CELL 300 3 2 800", run.drawing);
        }

        [Fact]
        public void TheWizardOpensOnItsFirstPageAndCancelEndsIt()
        {
            string title = null;
            // The only action records the first page's title and cancels, so no other dialog is
            // expected.
            var run = HostRun.Run(new[] { "--drawing", Path.Combine(work, "host.dwg"), Plugin, "DATAEXTRACTION" }, "", false, f =>
            {
                title = f.Text;
                Click("Cancel")(f);
            });
            Assert.Equal(0, run.unused);
            Assert.Equal("Data Extraction - Begin (Page 1 of 8)", title);
        }

        [Fact]
        public void CommandLineExtractsTheTemplatesBlocksFromBothDrawingsIntoCsv()
        {
            // The template path is the only answer the command reads.
            string output = Run(Template("doors.dxex") + "\n");

            Assert.Contains("The data was written to", output);
            // Rows are grouped per block and values; the two identical 900/Acme doors merge into a
            // count of 2, and the window's empty MAKER leaves a trailing comma.
            Assert.Equal("Count,Name,WIDTH,MAKER\n2,DOOR,900,Acme\n1,WINDOW,1200,\n1,DOOR,800,Bolt\n", Csv);
        }

        [Fact]
        public void OlderTemplateIsSavedAsDxexThatASecondRunLoads()
        {
            string dxex = Path.Combine(work, "saved.dxex");
            // An older .dxe template is read first; the second answer is where the plug-in saves
            // it as .dxex.
            Run(Template("doors.dxe") + "\n" + dxex + "\n");
            string first = Csv;
            // Deleting the CSV ensures the second run's output is freshly written before it is
            // compared with the first.
            File.Delete(Path.Combine(work, "out.csv"));

            Run(dxex + "\n");

            // The saved FILE line stays relative and uses the platform's separator.
            Assert.Contains("FILE dwgs" + Path.DirectorySeparatorChar + "b.dwg", File.ReadAllText(dxex));
            Assert.Equal(first, Csv);
        }

        [Fact]
        public void RefinedReportKeepsIdenticalRowsApartSortsAndFilters()
        {
            // RAGGREGATE 0 keeps identical rows apart, and RSORT orders by WIDTH descending.
            // RCOLUMN fields are tab-separated; the WIDTH line's sixth field is the filter
            // ([WIDTH]<>'1200'), which drops the window.
            Run(Template("refined.dxex", extra: "RAGGREGATE 0\nRSORT [WIDTH] DESC\nRCOLUMN AcDxCount\t1\t0\t0\tCount\nRCOLUMN AcDxObjectTypeName\t0\t0\t0\tName\n"
                + "RCOLUMN WIDTH\t0\t0\t0\tWidth\t([WIDTH]<>'1200')\nRCOLUMN MAKER\t0\t0\t0\tMaker\n") + "\n");

            // Trace: 900/Acme twice, then 800/Bolt, in descending width. The Count column, whose
            // first flag is 1, is absent from the CSV.
            Assert.Equal("Name,Width,Maker\nDOOR,900,Acme\nDOOR,900,Acme\nDOOR,800,Bolt\n", Csv);
        }

        [Fact]
        public void TemplateWithAMissingDrawingIsRefusedAndAMissingTemplateAskedAgain()
        {
            // The missing template name is refused and the prompt repeats; the next answer is a
            // template that names dwgs/missing.dwg.
            string output = Run("nothere.dxex\n" + Template("missing.dxex", "dwgs/missing.dwg") + "\n");

            Assert.Contains("The name is not valid.", output);
            Assert.Contains("The template names drawings that are not found.", output);
        }

        [Fact]
        public void ExistingOutputFileIsKeptWhenOverwriteIsDeclined()
        {
            File.WriteAllText(Path.Combine(work, "out.csv"), "old");

            // No answers the overwrite prompt, so out.csv must keep its old text.
            string output = Run(Template("doors.dxex") + "\nNo\n");

            Assert.Contains("Overwrite it?", output);
            Assert.Equal("old", Csv);
        }

        /// <summary>
        /// Removing &amp; drops mnemonic markers, so "&amp;Next &gt;" matches "Next &gt;"; First
        /// throws when nothing matches.
        /// </summary>
        static Button Button(Form f, string text) => All(f).OfType<Button>().First(b => b.Text.Replace("&", "") == text);

        /// <summary>
        /// Takes the first control with exactly that Name, in All's depth-first order.
        /// </summary>
        static T Named<T>(Form f, string name) where T : Control => All(f).OfType<T>().First(c => c.Name == name);

        /// <summary>Keeps checked the rows of the page's grid that the test names (the others are unchecked).</summary>
        static void Keep(Form f, Func<DataGridViewRow, bool> keep)
        {
            // The first visible grid is taken as the current page's grid. Instead of clicking
            // cells, the check state is written into the bound DataRow under column 0's property,
            // so the grid must be bound to DataRowView items with column 0 as the check column.
            var grid = All(f).OfType<DataGridView>().First(g => g.Visible);
            foreach (DataGridViewRow row in grid.Rows)
                ((System.Data.DataRowView)row.DataBoundItem).Row[grid.Columns[0].DataPropertyName] = keep(row);
        }

        /// <summary>
        /// Non-string cell values become null through as, so only string cells can match.
        /// </summary>
        static bool Holds(DataGridViewRow row, string text) => row.Cells.Cast<DataGridViewCell>().Any(c => c.Value as string == text);

        /// <summary>
        /// DATAEXTRACTION from its first page: a new extraction saved as doors.dxex, drawing A.dwg and the folder
        /// More (B.dwg), names with capitals as the user chose them, the blocks DOOR and WINDOW, their attributes, sorted by WIDTH descending, the width 1200
        /// filtered out, identical rows combined, output to a table (its point from the input) and to doors.csv.
        /// </summary>
        (int code, string output, string drawing, int unused) RunNewExtraction()
        {
            // After these moves, the constructor's dwgs/a.dwg and dwgs/b.dwg no longer exist under
            // those names, so this instance cannot use Template's default paths afterwards.
            Directory.CreateDirectory(Path.Combine(work, "More"));
            File.Move(Path.Combine(work, "dwgs", "b.dwg"), Path.Combine(work, "More", "B.dwg"));
            File.Move(Path.Combine(work, "dwgs", "a.dwg"), Path.Combine(work, "dwgs", "A.dwg"));
            // The clicks here open the other dialogs in this order: the first Next (save-as), Add
            // drawings (open), Add folder, Sort, then the filter menu item. The trailing actions
            // of the run are listed in that same order.
            Action<Form> wizard = f =>
            {
                Button(f, "Next >").PerformClick();
                Named<CheckBox>(f, "includeCurrentDrawingCheckBox").Checked = false;
                Button(f, "Add drawings...").PerformClick();
                Button(f, "Add folder...").PerformClick();
                Button(f, "Next >").PerformClick();
                Keep(f, r => Holds(r, "DOOR") || Holds(r, "WINDOW"));
                Button(f, "Next >").PerformClick();
                Keep(f, r => Holds(r, "Attribute"));
                Button(f, "Next >").PerformClick();
                Button(f, "Sort").PerformClick();
                var grid = All(f).OfType<DataGridView>().First(g => g.Visible);
                // The column is found by header text, so a change in column order does not move
                // the filter to another column.
                int width = grid.Columns.Cast<DataGridViewColumn>().First(c => c.HeaderText == "WIDTH").Index;
                // The right button on a cell of the column, then the filter item of its menu.
                typeof(DataGridView).GetMethod("OnCellMouseDown", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance)
                    .Invoke(grid, new object[] { new DataGridViewCellMouseEventArgs(width, 0, 0, 0, new MouseEventArgs(MouseButtons.Right, 1, 0, 0, 0)) });
                // The menu item is found by Name, not by text.
                grid.ContextMenuStrip.Items.Cast<ToolStripItem>().First(i => i.Name == "filterOptionsMenuItem").PerformClick();
                Button(f, "Next >").PerformClick();
                // The table's insertion point is not set in the wizard; it is read from the run's
                // input "10,20".
                Named<CheckBox>(f, "autocadTableCheckBox").Checked = true;
                Named<CheckBox>(f, "exportFileCheckBox").Checked = true;
                Named<TextBox>(f, "fileNameTextBox").Text = Path.Combine(work, "doors.csv");
                Button(f, "Next >").PerformClick();
                Button(f, "Next >").PerformClick();
                Button(f, "Finish").PerformClick();
            };
            Action<Form> folder = f =>
            {
                // The folder dialog's first text box takes the path.
                All(f).OfType<TextBox>().First().Text = Path.Combine(work, "More");
                Click("OK")(f);
            };
            Action<Form> sort = f =>
            {
                // One sort row: the column, then the direction.
                All(f).OfType<DataGridView>().First().Rows.Add("WIDTH", "Descending");
                Click("OK")(f);
            };
            Action<Form> filter = f =>
            {
                // The dialog's controls each have their own place.
                var controls = All(f);
                // Only siblings are compared. Rectangle.IntersectsWith uses strict comparisons, so
                // controls whose edges only touch still pass.
                Assert.DoesNotContain(controls, c => controls.Any(o => o != c && o.Parent == c.Parent && o.Bounds.IntersectsWith(c.Bounds)));
                Named<ComboBox>(f, "conditionComboBox").SelectedItem = "not equal to";
                Named<ComboBox>(f, "firstValueComboBox").SelectedItem = "1200";
                All(f).OfType<ListView>().First().Items.Cast<ListViewItem>().First(i => i.Text == "1200").Checked = false;
                Click("OK")(f);
            };
            // The input's only line is the table point.
            return HostRun.Run(new[] { "--drawing", Path.Combine(work, "host.dwg"), Plugin, "DATAEXTRACTION" }, "10,20\n", true,
                wizard, SaveAs(Path.Combine(work, "doors.dxex")), Open(Path.Combine(work, "dwgs", "A.dwg")), folder, sort, filter);
        }

        /// <summary>Types the file name into the file dialog and opens it.</summary>
        static Action<Form> Open(string file) => f =>
        {
            All(f).OfType<ComboBox>().First(c => c.DropDownStyle == ComboBoxStyle.DropDown).Text = file;
            Click("Open")(f);
        };

        /// <summary>
        /// Expected CSV for the new extraction: the window is filtered out and the identical doors
        /// are combined.
        /// </summary>
        const string Doors = "Count,Name,WIDTH,MAKER\n2,DOOR,900,Acme\n1,DOOR,800,Bolt\n";

        string DoorsCsv => File.ReadAllText(Path.Combine(work, "doors.csv")).Replace("\r", "");

        [Fact]
        public void WizardRunsThroughItsPagesToATableAndACsvFile()
        {
            var run = RunNewExtraction();

            Assert.True(run.code == 0 && run.unused == 0, run.output);
            Assert.Equal(Doors, DoorsCsv);
            Assert.Contains("RSORT [WIDTH] DESC", File.ReadAllText(Path.Combine(work, "doors.dxex")));
            Assert.Contains("([WIDTH] <> '1200' AND ([WIDTH]<>'1200'))", File.ReadAllText(Path.Combine(work, "doors.dxex")));
            // 4 rows and 4 columns at the point from the input; row 2 column 1 and row 3 column 3
            // hold a door and its maker.
            Assert.Matches("TABLE ([0-9A-F]+) 10,20,0 4 4 Standard", run.drawing);
            Assert.Contains(" 2 1 DOOR\n", run.drawing);
            Assert.Contains(" 3 3 Bolt\n", run.drawing);
        }

        [Fact]
        public void TemplateSavedByTheWizardIsEditedForASecondRun()
        {
            // The first run creates doors.dxex; removing its CSV proves that the edit run writes
            // the file again.
            RunNewExtraction();
            File.Delete(Path.Combine(work, "doors.csv"));
            Action<Form> wizard = f =>
            {
                Named<RadioButton>(f, "editButton").Checked = true;
                Named<Button>(f, "editBrowseButton").PerformClick();
                // The loop stops after at most 8 presses, so a wizard that never shows Finish
                // cannot loop forever.
                for (int page = 0; page < 8 && !Button(f, "Finish").Visible; page++)
                    Button(f, "Next >").PerformClick();
                Button(f, "Finish").PerformClick();
            };

            // A new point, 30,40, shows that the table comes from this run.
            var run = HostRun.Run(new[] { "--drawing", Path.Combine(work, "host.dwg"), Plugin, "DATAEXTRACTION" }, "30,40\n", true,
                wizard, Open(Path.Combine(work, "doors.dxex")));

            Assert.True(run.code == 0 && run.unused == 0, run.output);
            Assert.Equal(Doors, DoorsCsv);
            Assert.Matches("TABLE ([0-9A-F]+) 30,40,0 4 4 Standard", run.drawing);
        }

        [Fact]
        public void NoDrawingChosenIsRefused()
        {
            string template = Path.Combine(work, "missing.dxex");
            File.WriteAllText(template, "TYPE DOOR\nPROPERTY WIDTH\nFILE dwgs/missing.dwg\n");
            string message = null, title = null;
            // next starts true, so the false assertion proves Enabled was actually read as false.
            bool next = true;
            Action<Form> wizard = f =>
            {
                Named<RadioButton>(f, "editButton").Checked = true;
                Named<Button>(f, "editBrowseButton").PerformClick();
                Button(f, "Next >").PerformClick();
                // The first Next raises the not-found prompt, which notFound answers; the recorded
                // state is whether Next stays enabled once the only drawing is dropped.
                next = Button(f, "Next >").Enabled;
                Button(f, "Next >").PerformClick();
                title = f.Text;
                Button(f, "Cancel").PerformClick();
            };
            Action<Form> notFound = f =>
            {
                // The message is gathered from all labels, since its text may be split over
                // several.
                message = string.Join("\n", All(f).OfType<Label>().Select(l => l.Text));
                Click("Yes")(f);
            };

            // The last Click("Yes") answers the question that Cancel raises.
            var run = HostRun.Run(new[] { "--drawing", Path.Combine(work, "host.dwg"), Plugin, "DATAEXTRACTION" }, "", false,
                wizard, Open(template), notFound, Click("Yes"));

            // The template's drawing is not found: the wizard says so and drops it; with no drawing left, Next stays off.
            Assert.Equal(0, run.unused);
            // The message may show the resource name rather than a translated text, so the test
            // matches that name plus the missing path.
            Assert.Contains("AcDxWizardDataExtractionFilesNotFound", message);
            Assert.Contains(Path.Combine(work, "dwgs", "missing.dwg"), message);
            Assert.False(next);
            Assert.Equal("Data Extraction - Define Data Source (Page 2 of 8)", title);
        }

        [Fact]
        public void NewExtractionAfterGoingBackFromAnEditAsksForItsOwnFile()
        {
            string edited = Template("doors.dxex");
            // The edited template's text is kept to show that it is never overwritten.
            string before = File.ReadAllText(edited);
            string dialog = null;
            Action<Form> wizard = f =>
            {
                Named<RadioButton>(f, "editButton").Checked = true;
                Named<Button>(f, "editBrowseButton").PerformClick();
                Button(f, "Next >").PerformClick();
                Button(f, "< Back").PerformClick();
                Named<RadioButton>(f, "createButton").Checked = true;
                Button(f, "Next >").PerformClick();
                Button(f, "Cancel").PerformClick();
            };
            Action<Form> save = f =>
            {
                dialog = f.Text;
                if (dialog == "Save Data Extraction As")
                    SaveAs(Path.Combine(work, "new.dxex"))(f);
                else
                    Click("Yes")(f);
            };

            var run = HostRun.Run(new[] { "--drawing", Path.Combine(work, "host.dwg"), Plugin, "DATAEXTRACTION" }, "", false,
                wizard, Open(edited), save, Click("Yes"));

            // The new extraction is saved under a name of its own; the edited template stays as it was.
            Assert.Equal(0, run.unused);
            Assert.Equal("Save Data Extraction As", dialog);
            Assert.Equal(before, File.ReadAllText(edited));
        }

        /// <summary>
        /// Edits the template in the wizard: on the Refine Data page the filter of the column opens (the
        /// filter action takes it), then Finish writes out.csv.
        /// </summary>
        (int code, string output, string drawing, int unused) EditFilter(string template, string column, Action<Form> filter)
        {
            Action<Form> wizard = f =>
            {
                // The template is chosen by editBrowseButton through the Open action; the filter
                // action receives the dialog that the menu item opens.
                Named<RadioButton>(f, "editButton").Checked = true;
                Named<Button>(f, "editBrowseButton").PerformClick();
                for (int page = 0; page < 8 && !f.Text.Contains("Refine"); page++)
                    Button(f, "Next >").PerformClick();
                var grid = All(f).OfType<DataGridView>().First(g => g.Visible);
                int index = grid.Columns.Cast<DataGridViewColumn>().First(c => c.HeaderText == column).Index;
                typeof(DataGridView).GetMethod("OnCellMouseDown", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance)
                    .Invoke(grid, new object[] { new DataGridViewCellMouseEventArgs(index, 0, 0, 0, new MouseEventArgs(MouseButtons.Right, 1, 0, 0, 0)) });
                // Same right-click path as the new extraction: a right mouse-down on row 0 of the
                // column sets up the grid's context menu before its filter item is clicked.
                grid.ContextMenuStrip.Items.Cast<ToolStripItem>().First(i => i.Name == "filterOptionsMenuItem").PerformClick();
                for (int page = 0; page < 8 && !Button(f, "Finish").Visible; page++)
                    Button(f, "Next >").PerformClick();
                Button(f, "Finish").PerformClick();
            };
            return HostRun.Run(new[] { "--drawing", Path.Combine(work, "host.dwg"), Plugin, "DATAEXTRACTION" }, "", false, wizard, Open(template), filter);
        }

        /// <summary>
        /// Shared report lines: aggregation on, with Count and Name columns; each test appends its
        /// own WIDTH and MAKER lines.
        /// </summary>
        const string Columns = "RAGGREGATE 1\nRCOLUMN AcDxCount\t0\t0\t0\tCount\nRCOLUMN AcDxObjectTypeName\t0\t0\t0\tName\n";

        [Fact]
        public void FilterWithAConditionAndOneUntickedValueOpensAsSaved()
        {
            // WIDTH carries a saved filter (equal to 900, and not 800), which the dialog must show
            // again on reopening.
            string template = Template("doors.dxex", extra: Columns + "RCOLUMN WIDTH\t0\t0\t0\tWIDTH\t([WIDTH] = '900' AND ([WIDTH]<>'800'))\nRCOLUMN MAKER\t0\t0\t0\tMAKER\n");
            string condition = null, value = null;

            var run = EditFilter(template, "WIDTH", f =>
            {
                condition = Named<ComboBox>(f, "conditionComboBox").Text;
                value = Named<ComboBox>(f, "firstValueComboBox").Text;
                Click("OK")(f);
            });

            Assert.True(run.code == 0 && run.unused == 0, run.output);
            Assert.Equal("equal to", condition);
            Assert.Equal("900", value);
            // Only the 900/Acme row passes the filter, with its two doors combined.
            Assert.Equal("Count,Name,WIDTH,MAKER\n2,DOOR,900,Acme\n", Csv);
        }

        [Fact]
        public void UntickedValueWithBracesIsFilteredOut()
        {
            // The drawing is text, so the maker can be renamed by string replacement to a value
            // with braces.
            File.WriteAllText(Path.Combine(work, "dwgs", "b.dwg"), File.ReadAllText(Path.Combine(work, "dwgs", "b.dwg")).Replace("MAKER Bolt", "MAKER {Bolt}"));
            string template = Template("doors.dxex", extra: Columns + "RCOLUMN WIDTH\t0\t0\t0\tWIDTH\nRCOLUMN MAKER\t0\t0\t0\tMAKER\n");

            var run = EditFilter(template, "MAKER", f =>
            {
                All(f).OfType<ListView>().First().Items.Cast<ListViewItem>().First(i => i.Text == "{Bolt}").Checked = false;
                Click("OK")(f);
            });

            Assert.True(run.code == 0 && run.unused == 0, run.output);
            // The braces are kept literally inside the quoted value of the saved filter.
            Assert.Contains("([MAKER]<>'{Bolt}')", File.ReadAllText(template));
            Assert.DoesNotContain("Bolt", Csv);
        }

        [Fact]
        public void EditOfAnExtractionTableUpdatesItThroughItsTemplate()
        {
            string drawing = Path.Combine(work, "placed.dwg");
            // A data link 101 points to doors.dxex, which Template creates in the same line; table
            // 102 has its cell 0,0 linked to it, which makes it an extraction table.
            File.WriteAllText(drawing, "DATALINK 101 Data_Extraction_-_doors.dxex " + Template("doors.dxex", extra: "OUTPUT TableStyleName Standard\n") + "\nTABLE 102 10,20,0 2 4 Standard\nCELL 102 0 0 Count\nCELLLINK 102 0 0 101\n");
            string title = null;
            Action<Form> wizard = f =>
            {
                title = f.Text;
                for (int page = 0; page < 8 && !Button(f, "Finish").Visible; page++)
                {
                    // Unticking grouping on the Refine page is what turns into RAGGREGATE 0 in the
                    // template.
                    if (f.Text.Contains("Refine"))
                        Named<CheckBox>(f, "groupCheckBox").Checked = false;
                    Button(f, "Next >").PerformClick();
                }
                Button(f, "Finish").PerformClick();
            };

            // The input picks table 102, then its menu item by text.
            var run = HostRun.Run(new[] { "--drawing", drawing, Plugin, "CONTEXTMENU" }, "102\nEdit Data Extraction\n", true, wizard);

            Assert.True(run.code == 0 && run.unused == 0, run.output);
            // Started from a table, the wizard starts at Define Data Source and counts 7 pages,
            // not 8.
            Assert.Equal("Data Extraction - Define Data Source (Page 1 of 7)", title);
            Assert.Contains("RAGGREGATE 0", File.ReadAllText(Path.Combine(work, "doors.dxex")));
            // The two identical doors of a.dwg now stand in two rows of the table.
            Assert.Contains("CELL 102 1 1 DOOR\nCELL 102 1 2 900\nCELL 102 1 3 Acme\nCELL 102 2 0 1\nCELL 102 2 1 DOOR\nCELL 102 2 2 900\n", run.drawing);
        }
    }
}
