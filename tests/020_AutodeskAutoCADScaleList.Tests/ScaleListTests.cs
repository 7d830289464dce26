/*
 * Drives the scale-list editor and the object-scale commands by starting the host runner on a text
 * drawing with the plug-in and one command, feeding command-line input and a chain of form
 * actions, then reading the drawing text it writes back. Run checks the exit code and the unused
 * count before any assertion sees the result. Scales and ScalesOf pull the SCALE and ANNOSCALE
 * lines out of that text in file order, so the assertions can check both content and order. One
 * test skips the runner for its dialog: it calls the command entry directly, answers the form from
 * Application.Idle, and reads the saved defaults back through a helper. Tests that depend on saved
 * defaults first delete the registry key that holds them.
 */
using System;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using CadHostTests;
using Xunit;

namespace ScaleList.Tests
{
    /// <summary>
    /// SCALELISTEDIT and OBJECTSCALE run through the CadHost runner on a drawing with four scales (1:50 and 1:100
    /// in use by two annotative texts, 2A and 2B; 2C is not annotative); each dialog gets the next user action.
    /// </summary>
    public class ScaleListTests
    {
        /// <summary>
        /// The plug-in and the drawing are resolved beside the test assembly, in its output folder.
        /// </summary>
        static readonly string Dir = AppDomain.CurrentDomain.BaseDirectory;
        static readonly string Plugin = Path.Combine(Dir, "Autodesk.AutoCAD.ScaleList.dll");
        /// <summary>
        /// The drawing is plain text; its SCALE, ANNOSCALE, XREFSCALE and SYSVAR lines are what the
        /// assertions match.
        /// </summary>
        static readonly string Drawing = Path.Combine(Dir, "scales.dwg.txt");

        static (string output, string drawing) Run(string command, string input, params Action<Form>[] users)
        {
            // Arguments go in the order the runner reads them: the drawing option and its path,
            // then the plug-in, then the command.
            var run = HostRun.Run(new[] { "--drawing", Drawing, Plugin, command }, input, true, users);
            // The failure message carries the unused count and the full output, so a failed run
            // shows how far the actions got.
            Assert.True(run.code == 0 && run.unused == 0, run.unused + " " + run.output);
            return (run.output, run.drawing);
        }

        /// <summary>
        /// The search is recursive. Single throws on zero or on several matches, and the cast
        /// throws on a different control type, so a renamed control fails at once.
        /// </summary>
        static T Find<T>(Form form, string name) where T : Control => (T)form.Controls.Find(name, true).Single();

        static void Click(Form form, string name) => Find<Button>(form, name).PerformClick();

        static void Select(Form form, string list, params string[] items)
        {
            var box = Find<ListBox>(form, list);
            // Clearing first leaves only the named items selected. A name missing from the list
            // gives IndexOf -1, and SetSelected then throws.
            box.ClearSelected();
            foreach (string item in items)
                box.SetSelected(box.Items.IndexOf(item), true);
        }

        static string[] Scales(string drawing) =>
            Regex.Matches(drawing, "^SCALE (.*)$", RegexOptions.Multiline).Cast<Match>().Select(m => m.Groups[1].Value.TrimEnd('\r')).ToArray();

        static string[] ScalesOf(string drawing, string handle) =>
            Regex.Matches(drawing, "^ANNOSCALE " + handle + " (.*)$", RegexOptions.Multiline).Cast<Match>().Select(m => m.Groups[1].Value.TrimEnd('\r')).ToArray();

        /// <summary>A button of a message box or task dialog, by its text.</summary>
        static Action<Form> Answer(string text) => f => f.Controls.OfType<Button>().First(b => b.Text.Replace("&", "") == text).PerformClick();

        /// <summary>
        /// With false as the second argument, a key that is already gone raises no error.
        /// </summary>
        static void ForgetSavedDefaults() => Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree(@"Software\CadHost\Scale List", false);

        [Fact]
        public void ScaleListEditAddsDeletesMovesAndWritesTheListAndAScaleInUseStays()
        {
            // The three actions serve, in turn, the list dialog, the add dialog it opens, and the
            // question about deleting a scale that is in use.
            var (_, drawing) = Run("SCALELISTEDIT", "", f =>
            {
                Select(f, "ScaleListBox", "1:1");
                Click(f, "Add");                               // the add dialog: 1:25 after 1:1
                Select(f, "ScaleListBox", "1:10", "1:50");
                Click(f, "Delete");                            // 1:50 is in use: asked, and it stays
                Select(f, "ScaleListBox", "1:100");
                Click(f, "Up");
                Click(f, "OK");
            }, add =>
            {
                Find<ComboBox>(add, "ScaleNameComboBox").Text = "1:25";
                Find<TextBox>(add, "PaperUnitsTextBox").Text = "1";
                Find<TextBox>(add, "DrawingUnitsTextBox").Text = "25";
                Click(add, "okButton");
            }, Answer("Yes"));
            // Start 1:1,1:10,1:50,1:100; adding after 1:1 gives 1:1,1:25,1:10,1:50,1:100; deleting
            // removes only 1:10; Up swaps 1:100 above 1:50.
            Assert.Equal(new[] { "1 1 1:1", "1 25 1:25", "1 100 1:100", "1 50 1:50" }, Scales(drawing));
            // The xref scale is kept in the drawing but is not one of the SCALE lines that the
            // list covers.
            Assert.Contains("XREFSCALE 1 200 1:200_xref", drawing);
        }

        [Fact]
        public void ScaleListEditRenamesAScaleThatObjectsKeepAndRefusesBadUnits()
        {
            // The first okButton click with 0 drawing units brings up a message box inside the
            // edit action; the third action closes it, and the second click with 20 is accepted.
            var (_, drawing) = Run("SCALELISTEDIT", "", f =>
            {
                Select(f, "ScaleListBox", "1:10");
                Click(f, "EditButton");                        // units of 0: refused, then right
                Click(f, "OK");
            }, edit =>
            {
                Find<TextBox>(edit, "ScaleNameTextBox").Text = "1:20";
                Find<TextBox>(edit, "DrawingUnitsTextBox").Text = "0";
                Click(edit, "okButton");
                Find<TextBox>(edit, "DrawingUnitsTextBox").Text = "20";
                Click(edit, "okButton");
            }, Answer("OK"));
            Assert.Equal(new[] { "1 1 1:1", "1 20 1:20", "1 50 1:50", "1 100 1:100" }, Scales(drawing));
            // Renaming 1:10 leaves 2A's own scales as they were.
            Assert.Equal(new[] { "1:50", "1:100" }, ScalesOf(drawing, "2A"));
        }

        [Fact]
        public void ResetGivesTheMetricDefaultsAndKeepsTheScalesInUse()
        {
            ForgetSavedDefaults();
            var (_, drawing) = Run("SCALELISTEDIT", "", f =>
            {
                // The reset asks a task dialog, and the second action picks its button by text.
                Click(f, "ResetButton");
                Click(f, "OK");
            }, Answer("Reset to metric scales"));
            string[] scales = Scales(drawing);
            // Only the first position is pinned; the other entries are checked by presence, so a
            // change in the reset list's length or order does not fail the test.
            Assert.Equal("1 1 1:1", scales[0]);
            Assert.Contains("1 100 1:100", scales);
            Assert.Contains("1 50 1:50", scales);
            Assert.Contains("1 2 1:2", scales);
        }

        [Fact]
        public void TheDefaultScaleListEditSavesTheUsersDefaults()
        {
            ForgetSavedDefaults();
            HostRun.Run(new[] { "--drawing", Drawing, Plugin }, "", false);
            // Application.Idle keeps firing inside the modal dialog's loop, so the handler clears
            // user before calling it; nested idle events then see null and the action runs only
            // once.
            Action<Form> user = f =>
            {
                Select(f, "ScaleListBox", "1:2");
                Click(f, "Delete");
                Click(f, "OK");
            };
            EventHandler idle = (s, e) =>
            {
                // Until the list form is visible, f is null and the idle event does nothing.
                Form f = Application.OpenForms.OfType<Autodesk.AutoCAD.ScaleList.ScaleListForm>().FirstOrDefault(x => x.Visible);
                if (f != null && user != null)
                {
                    Action<Form> u = user;
                    user = null;
                    u(f);
                }
            };
            Application.Idle += idle;
            try
            {
                // Returns only after the modal dialog closes, which the idle action triggers by
                // clicking OK.
                Autodesk.AutoCAD.ScaleList.Commands.DefaultScaleListEditCmd(1);
            }
            finally
            {
                // Removing the handler in finally keeps it from firing in later tests, even if the
                // command throws.
                Application.Idle -= idle;
            }
            var names = new System.Collections.Generic.List<string>();
            // The empty lists and the one-element array are output buffers; only the names are
            // checked: 1:5 stays and the deleted 1:2 is gone.
            Autodesk.AutoCAD.Internal.ScaleListHelpers.getDefaultScaleList(false, 1, names, new System.Collections.Generic.List<double>(), new System.Collections.Generic.List<double>(), new int[1]);
            Assert.Contains("1:5", names);
            Assert.DoesNotContain("1:2", names);
        }

        [Fact]
        public void ObjectScaleListsAddsAndDeletesScalesOnTheSelectedObjects()
        {
            string listed = null;
            // The input line picks two objects by handle.
            var (output, drawing) = Run("OBJECTSCALE", "2A 2B\n", f =>
            {
                // Read before any click, so it records the scales the objects had when the dialog
                // opened.
                listed = string.Join(",", Find<ListBox>(f, "ObjectScalesListBox").Items.Cast<string>());
                Click(f, "AddScaleButton");
                Select(f, "ObjectScalesListBox", "1:100");
                Click(f, "DeleteScaleButton");
                Click(f, "OK");
            }, add =>
            {
                Select(add, "AddObjectScalesListBox", "1:10");
                Click(add, "OK");
            });
            Assert.Equal("1:100,1:50", listed);
            // Deleting 1:100 and adding 1:10 is applied to both selected objects, each keeping
            // 1:50 with 1:10 after it.
            Assert.Equal(new[] { "1:50", "1:10" }, ScalesOf(drawing, "2A"));
            Assert.Equal(new[] { "1:50", "1:10" }, ScalesOf(drawing, "2B"));
            Assert.Contains("SYSVAR ANNOALLVISIBLE 0", drawing);
        }

        [Fact]
        public void ObjectScaleKeepsAScaleThatIsDeletedAndAddedBack()
        {
            // Within one session 1:100 is removed and then picked again in the add dialog; it ends
            // up after 1:50.
            var (_, drawing) = Run("OBJECTSCALE", "2A\n", f =>
            {
                Select(f, "ObjectScalesListBox", "1:100");
                Click(f, "DeleteScaleButton");
                Click(f, "AddScaleButton");
                Click(f, "OK");
            }, add =>
            {
                Select(add, "AddObjectScalesListBox", "1:100");
                Click(add, "OK");
            });
            Assert.Equal(new[] { "1:50", "1:100" }, ScalesOf(drawing, "2A"));
        }

        [Fact]
        public void ObjectScaleOnAnObjectThatIsNotAnnotativeSaysSo()
        {
            var (_, drawing) = Run("OBJECTSCALE", "2C\n", Answer("OK"));   // the message box, and no dialog
            // The object that is not annotative gains no ANNOSCALE line.
            Assert.Empty(ScalesOf(drawing, "2C"));
        }

        [Fact]
        public void ObjectScaleOnTheCommandLineAddsAndDeletesNamedScalesAndRefusesAnUnknownOne()
        {
            // Input trace: three handles, Add 1:10, Add the unknown 1:7 (refused), Delete 1:100,
            // Delete 1:50, then a blank line ends the command. Only 1:10 is left on 2A and 2B, and
            // 2C is reported.
            var (output, drawing) = Run("-OBJECTSCALE", "2A 2B 2C\nAdd\n1:10\nAdd\n1:7\nDelete\n1:100\nDelete\n1:50\n\n");
            Assert.Contains("1 object(s) are not annotative.", output);
            Assert.Contains("Scale \"1:7\" not found.", output);
            Assert.Equal(new[] { "1:10" }, ScalesOf(drawing, "2A"));
            Assert.Equal(new[] { "1:10" }, ScalesOf(drawing, "2B"));
        }
    }
}
