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
        readonly string work = Path.Combine(Path.GetTempPath(), "p021-" + Guid.NewGuid().ToString("N"));

        public DataExtractionTests()
        {
            Directory.CreateDirectory(Path.Combine(work, "dwgs"));
            File.Copy(Path.Combine(Dir, "doors-a.dwg"), Path.Combine(work, "dwgs", "a.dwg"));
            File.Copy(Path.Combine(Dir, "doors-b.dwg"), Path.Combine(work, "dwgs", "b.dwg"));
            File.WriteAllText(Path.Combine(work, "host.dwg"), "SYSVAR INSUNITS 4\n");
        }

        public void Dispose()
        {
            Directory.Delete(work, true);
        }

        /// <summary>A template of the doors and windows of the drawings, output to out.csv beside it.</summary>
        string Template(string name, string drawingB = "dwgs/b.dwg", string extra = "")
        {
            string path = Path.Combine(work, name);
            File.WriteAllText(path, "TYPE DOOR\nTYPE WINDOW\nPROPERTY WIDTH\nPROPERTY MAKER\nFILE dwgs/a.dwg\nFILE " + drawingB + "\n"
                + "OUTPUT OuputFlags ExportFile\nOUTPUT FileName " + Path.Combine(work, "out.csv") + "\nOUTPUT FileOutputType CSV_SYSTEMDEFAULT\n" + extra);
            return path;
        }

        string Run(string input)
        {
            var run = HostRun.Run(new[] { "--drawing", Path.Combine(work, "host.dwg"), Plugin, "-DATAEXTRACTION" }, input, false);
            Assert.Equal(0, run.code);
            return run.output;
        }

        string Csv => File.ReadAllText(Path.Combine(work, "out.csv")).Replace("\r", "");

        static Control[] All(Control parent) => parent.Controls.Cast<Control>().SelectMany(c => new[] { c }.Concat(All(c))).ToArray();

        /// <summary>Clicks the button of the form whose text (without its mnemonic) is the text.</summary>
        static Action<Form> Click(string text) => f => All(f).OfType<Button>().First(b => b.Text.Replace("&", "") == text).PerformClick();

        /// <summary>Types the file name into the file dialog and saves.</summary>
        static Action<Form> SaveAs(string file) => f =>
        {
            All(f).OfType<ComboBox>().First(c => c.DropDownStyle == ComboBoxStyle.DropDown).Text = file;
            Click("Save")(f);
        };

        [Fact]
        public void ContextMenuUpgradesALegacyTableToOneLinkedToASavedTemplate()
        {
            string drawing = Path.Combine(work, "legacy.dwg");
            File.WriteAllText(drawing, "REGAPP ACDXLEGACY\nTABLE 300 20,20,0 3 3 Standard\nCELL 300 0 0 Doors\nCELL 300 2 1 DOOR\nXDATA 300 1001 ACDXLEGACY\n"
                + "XDATA 300 1000 TYPE DOOR\nXDATA 300 1000 PROPERTY WIDTH\nXDATA 300 1000 FILE dwgs/a.dwg\nXDATA 300 1000 FILE dwgs/b.dwg\nXDATA 300 1000 OUTPUT TableTitle Doors\n");
            string dxex = Path.Combine(work, "upgraded.dxex");
            // The plug-in registers its menu once a process, as the host loads it once; the runs before this one ended it.
            typeof(Autodesk.AutoCAD.DataExtractionWizard.MyApplication).GetField("m_menu", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Static).SetValue(null, null);

            var run = HostRun.Run(new[] { "--drawing", drawing, Plugin, "CONTEXTMENU" }, "300\n1\n", true, Click("Yes"), SaveAs(dxex));

            Assert.True(run.code == 0, run.output);
            Assert.Equal(0, run.unused);
            Assert.Contains("1 Data Extraction > Upgrade Data Extraction Table", run.output);
            Assert.Contains("TYPE DOOR", File.ReadAllText(dxex));
            Assert.Matches("DATALINK [0-9A-F]+ Data_Extraction_-_upgraded.dxex " + System.Text.RegularExpressions.Regex.Escape(dxex), run.drawing);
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
            string output = Run(Template("doors.dxex") + "\n");

            Assert.Contains("The data was written to", output);
            Assert.Equal("Count,Name,WIDTH,MAKER\n2,DOOR,900,Acme\n1,WINDOW,1200,\n1,DOOR,800,Bolt\n", Csv);
        }

        [Fact]
        public void OlderTemplateIsSavedAsDxexThatASecondRunLoads()
        {
            string dxex = Path.Combine(work, "saved.dxex");
            Run(Template("doors.dxe") + "\n" + dxex + "\n");
            string first = Csv;
            File.Delete(Path.Combine(work, "out.csv"));

            Run(dxex + "\n");

            Assert.Contains("FILE dwgs" + Path.DirectorySeparatorChar + "b.dwg", File.ReadAllText(dxex));
            Assert.Equal(first, Csv);
        }

        [Fact]
        public void RefinedReportKeepsIdenticalRowsApartSortsAndFilters()
        {
            Run(Template("refined.dxex", extra: "RAGGREGATE 0\nRSORT [WIDTH] DESC\nRCOLUMN AcDxCount\t1\t0\t0\tCount\nRCOLUMN AcDxObjectTypeName\t0\t0\t0\tName\n"
                + "RCOLUMN WIDTH\t0\t0\t0\tWidth\t([WIDTH]<>'1200')\nRCOLUMN MAKER\t0\t0\t0\tMaker\n") + "\n");

            Assert.Equal("Name,Width,Maker\nDOOR,900,Acme\nDOOR,900,Acme\nDOOR,800,Bolt\n", Csv);
        }

        [Fact]
        public void TemplateWithAMissingDrawingIsRefusedAndAMissingTemplateAskedAgain()
        {
            string output = Run("nothere.dxex\n" + Template("missing.dxex", "dwgs/missing.dwg") + "\n");

            Assert.Contains("The name is not valid.", output);
            Assert.Contains("The template names drawings that are not found.", output);
        }

        [Fact]
        public void ExistingOutputFileIsKeptWhenOverwriteIsDeclined()
        {
            File.WriteAllText(Path.Combine(work, "out.csv"), "old");

            string output = Run(Template("doors.dxex") + "\nNo\n");

            Assert.Contains("Overwrite it?", output);
            Assert.Equal("old", Csv);
        }
    }
}
