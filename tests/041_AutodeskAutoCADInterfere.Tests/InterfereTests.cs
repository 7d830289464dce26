/*
 * Runs the plugin's INTERFERE and -INTERFERE commands through HostRun on a copy of the solids
 * drawing text. Each test feeds typed input and optional form handlers, then reads the console
 * output and the drawing text that comes back. Run appends extra records, such as SYSVAR lines, to
 * the fixture and writes the result to a unique temporary file, deleting it afterwards. A non-zero
 * exit code or leftover input fails the test. Interferences pulls the coordinate pairs of the kept
 * interference solids from the drawing. The dialog tests find controls by name, set them and click
 * a button to close the form.
 */
using System;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using CadHostTests;
using Microsoft.Win32;
using Xunit;

namespace Interfere.Tests
{
    /// <summary>
    /// INTERFERE and -INTERFERE through the CadHost runner on solids.dwg.txt: solids 20 and 21 overlap,
    /// 25 overlaps 21, 22 stands apart, 23 is a line.
    /// </summary>
    public class InterfereTests
    {
        /// <summary>
        /// The base directory holds the plugin dll and the solids.dwg.txt fixture next to the test
        /// assembly.
        /// </summary>
        static readonly string Dir = AppDomain.CurrentDomain.BaseDirectory;
        static readonly string Plugin = Path.Combine(Dir, "AcInterfere.dll");

        static (string drawing, string output) Run(string extraRecords, string input, string command, params Action<Form>[] users)
        {
            // A Guid name keeps each run's drawing apart from every other run's.
            string drawing = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".dwg.txt");
            // Extra records go after the fixture's text. For example, "SYSVAR CMDDIA 0\n" sets a
            // system variable in the drawing.
            File.WriteAllText(drawing, File.ReadAllText(Path.Combine(Dir, "solids.dwg.txt")) + extraRecords);
            try
            {
                // The arguments are the drawing, the plugin path and the command. Input lines are
                // fed as typed, and users handle each form the command shows.
                var run = HostRun.Run(new[] { "--drawing", drawing, Plugin, command }, input, true, users);
                // The run output is the assertion message, so a failure shows what the host
                // printed.
                Assert.True(run.code == 0, run.output);
                // The unused count must be zero, so each test's input has to be read to its end.
                Assert.Equal(0, run.unused);
                return (run.drawing, run.output);
            }
            finally
            {
                // The temporary input is deleted even when an assertion fails. The returned
                // drawing is text and does not depend on the file.
                File.Delete(drawing);
            }
        }

        /// <summary>
        /// Multiline makes ^ match at each line start. A line "SOLID 1F *Model_Space - 5,5,5
        /// 10,10,10 interference" yields "5,5,5 10,10,10".
        /// </summary>
        static string[] Interferences(string drawing) =>
            Regex.Matches(drawing, "^SOLID \\w+ \\*Model_Space - (\\S+ \\S+) interference", RegexOptions.Multiline).Cast<Match>().Select(m => m.Groups[1].Value).ToArray();

        [Fact]
        public void DashInterfereFindsTheOverlappingPairsAndKeepsTheirInterferenceObjects()
        {
            // Of the five handles typed, four are found. An empty line ends the selection, and the
            // answers that follow are read in order.
            var run = Run("", "20 21 22 25 23\n\nY\nY\nN\nX\n", "-INTERFERE");
            Assert.Contains("4 found", run.output);
            Assert.Contains("Interfering pairs: 2", run.output);
            Assert.Contains("[highlighted 21]\n[highlighted 25]", run.output.Replace("\r", ""));
            // The zoom to each pair reads the pair from the pickfirst set that the command sets.
            Assert.Contains("[zoom to the selected objects: 21 20]", run.output);
            Assert.Contains("[zoom to the selected objects: 21 25]", run.output);
            // Two interference solids are kept, in the order they appear in the drawing.
            Assert.Equal(new[] { "5,5,5 10,10,10", "12,12,12 15,15,15" }, Interferences(run.drawing));
        }

        [Fact]
        public void InterfereOnTheCommandLineComparesTwoSetsAndDropsTheObjectsNotKept()
        {
            // CMDDIA 0 keeps the command on the command line. Sets of 20 22 and 21 25 23 count as
            // 2 objects against 2, only 20 and 21 interfere, and N leaves no interference objects.
            var run = Run("SYSVAR CMDDIA 0\n", "20 22\n21 25 23\nN\n", "INTERFERE");
            Assert.Contains("Comparing 2 objects with 2 objects.", run.output);
            Assert.Contains("Interfering pairs: 1", run.output);
            Assert.Empty(Interferences(run.drawing));
        }

        [Fact]
        public void InterfereReportsSolidsThatDoNotInterfere()
        {
            // Solid 22 stands apart from 25, so there is no pair and nothing is written.
            var run = Run("", "22\n25\n", "-INTERFERE");
            Assert.Contains("Objects do not interfere.", run.output);
            Assert.Empty(Interferences(run.drawing));
        }

        [Fact]
        public void TheSettingsDialogSetsTheDrawingsInterferenceStylesAndKeepsTheHighlightModeInTheProfile()
        {
            string[] styles = null;
            var run = Run("", "S\n", "INTERFERE", f =>
            {
                // The style list is read before anything is changed, so it shows what the dialog
                // offered.
                styles = ((ComboBox)f.Controls.Find("comboBoxObjectsVisualStyle", true).Single()).Items.Cast<string>().ToArray();
                ((ComboBox)f.Controls.Find("comboBoxObjectsVisualStyle", true).Single()).SelectedItem = "3D Wireframe";
                ((ComboBox)f.Controls.Find("comboBoxViewportVisualStyle", true).Single()).SelectedItem = "Realistic";
                ((ComboBox)f.Controls.OfType<Control>().SelectMany(c => c.Controls.Cast<Control>()).SelectMany(c => c.Controls.Cast<Control>()).OfType<Autodesk.AutoCAD.Internal.TrueColorPicker>().Single()).SelectedItem = "Blue";
                ((RadioButton)f.Controls.Find("radioButtonHighlightInterference", true).Single()).Checked = true;
                ((Button)f.Controls.Find("buttonOK", true).Single()).PerformClick();
            });
            Assert.Equal(new[] { "3D Wireframe", "Realistic" }, styles);
            Assert.Contains("SYSVAR INTERFEREOBJVS 3D Wireframe", run.drawing);
            Assert.Contains("SYSVAR INTERFEREVPVS Realistic", run.drawing);
            // Choosing Blue is stored in the drawing as 5.
            Assert.Contains("SYSVAR INTERFERECOLOR 5", run.drawing);
            // The highlight choice goes to the current user's registry profile, not the drawing:
            // choosing interference highlighting stores False.
            using (RegistryKey key = Registry.CurrentUser.OpenSubKey(@"Software\CadHost\Profile\Dialogs\Autodesk.AutoCAD.Interfere.InterfereApplication"))
                Assert.Equal("False", key.GetValue("HighlightInterferingPairs"));

            // This starts as true, so the check only passes if the handler ran and read false.
            bool pairChecked = true;
            // The second run reopens the dialog to read the stored choice back, and Cancel closes
            // it without saving.
            Run("", "S\n", "INTERFERE", f =>
            {
                pairChecked = ((RadioButton)f.Controls.Find("radioButtonHighlightPair", true).Single()).Checked;
                ((Button)f.Controls.Find("buttonCancel", true).Single()).PerformClick();
            });
            Assert.False(pairChecked);
        }

        [Fact]
        public void TheResultsDialogStepsThroughThePairsWithNextAndBack()
        {
            var shown = new System.Collections.Generic.List<string>();
            // CMDDIA 1 shows the results dialog. Sets 20 25 against 21 give two pairs.
            var run = Run("SYSVAR CMDDIA 1\n", "20 25\n21\n", "INTERFERE", f =>
            {
                Control label = f.Controls.Find("labelCurrentIndex", true).Single();
                shown.Add(f.Controls.Find("labelResultsCount", true).Single().Text);
                foreach (string button in new[] { "btNext", "btNext", "btNext", "btBack" })
                {
                    ((Button)f.Controls.Find(button, true).Single()).PerformClick();
                    // A hidden index label means every pair is shown and is recorded as "all".
                    shown.Add(label.Visible ? label.Text : "all");
                }
                ((Button)f.Controls.Find("btClose", true).Single()).PerformClick();
            });
            // The count reads 2. Then Next shows 1 of 2, Next shows 2 of 2, Next shows all, and
            // Back returns to 2 of 2.
            Assert.Equal(new[] { "2", "1 of 2", "2 of 2", "all", "2 of 2" }, shown);
        }
    }
}
