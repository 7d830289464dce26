/*
 * Drives a plugin's multiline style and edit dialogs through a test host. It checks the controls
 * seen during each run and the records in the saved drawing. Run passes the drawing, the plugin
 * and the commands to HostRun and gives each window that opens the next action in order. The
 * helpers find controls by name, read list boxes and answer message boxes. Style extracts one
 * style's records from the saved text so a whole style can be compared as one string.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using Autodesk.AutoCAD.AltaTix;
using CadHostTests;
using Xunit;

namespace AltaTix.Tests
{
    /// <summary>
    /// MLSTYLE and MLEDIT run through the CadHost runner on mlines.dwg.txt; each dialog that opens is
    /// worked as a user would, from the host's message loop. A child dialog opens inside the action of
    /// the dialog that opened it, so the actions nest as the dialogs do.
    /// </summary>
    public class MlineTests
    {
        static readonly string Dir = AppDomain.CurrentDomain.BaseDirectory;
        static readonly string Plugin = Path.Combine(Dir, "Autodesk.AutoCAD.AltaTix.dll");

        /// <summary>Runs the commands; each window that opens gets the next action. Returns the saved drawing and the output.</summary>
        static (string drawing, string output) Run(string[] commands, string input, params Action<Form>[] users)
        {
            // The drawing and plugin come first, then the commands; input supplies the text the
            // commands read.
            var run = HostRun.Run(new[] { "--drawing", Path.Combine(Dir, "mlines.dwg.txt"), Plugin }.Concat(commands).ToArray(), input, true, users);
            Assert.True(run.code == 0, run.output);
            // A run must leave zero in unused.
            Assert.Equal(0, run.unused);
            return (run.drawing, run.output);
        }

        /// <summary>
        /// Runs MLSTYLE alone with no typed input and keeps only the saved drawing.
        /// </summary>
        static string MlStyle(params Action<Form>[] users) => Run(new[] { "MLSTYLE" }, "", users).drawing;

        /// <summary>
        /// Searches every nested control, and Single fails unless exactly one has the name.
        /// </summary>
        static T Find<T>(Form form, string name) where T : Control => (T)form.Controls.Find(name, true).Single();

        static void Click(Form form, string name) => Find<Button>(form, name).PerformClick();

        /// <summary>
        /// Sets the selection the way a click would, which also updates the buttons and the
        /// preview.
        /// </summary>
        static void Select(Form form, string style) => Find<ListBox>(form, "styleNamesListBox").SelectedItem = style;

        /// <summary>Answers a message box with the button of that result.</summary>
        static void Answer(Form box, DialogResult result) => box.Controls.OfType<Button>().Single(b => b.Text == result.ToString()).PerformClick();

        static string[] Items(Form form, string name) => Find<ListBox>(form, name).Items.Cast<object>().Select(o => o.ToString()).ToArray();

        /// <summary>The MLSTYLE record and the MLELEMENT records of the style in the saved drawing (handles left out).</summary>
        static string Style(string drawing, string name)
        {
            // Group 1 is the style record's handle and group 2 the rest of the line; returns null
            // when the drawing has no such style.
            Match m = Regex.Match(drawing, "^MLSTYLE (\\w+) " + name + " (.*)$", RegexOptions.Multiline);
            if (!m.Success)
                return null;
            // Element records name their style by that handle. With "MLSTYLE h PIPE 1632 45 135
            // Insulated pipe" and "MLELEMENT h 2 255,255,0", the result starts "1632 45 135
            // Insulated pipe | 2 255,255,0".
            var elements = Regex.Matches(drawing, "^MLELEMENT " + m.Groups[1].Value + " (.*)$", RegexOptions.Multiline).Cast<Match>().Select(e => e.Groups[1].Value.Trim());
            return m.Groups[2].Value.Trim() + " | " + string.Join(" | ", elements);
        }

        [Fact]
        public void MlStyleListsTheStylesAndSetCurrentMakesOneCurrent()
        {
            string[] listed = null;
            string label = null;
            bool enabledBefore = false, enabledAfter = true;
            string drawing = MlStyle(f =>
            {
                listed = Items(f, "styleNamesListBox");
                Select(f, "PIPE");
                enabledBefore = Find<Button>(f, "setCurrentButton").Enabled;
                Click(f, "setCurrentButton");
                enabledAfter = Find<Button>(f, "setCurrentButton").Enabled;
                label = Find<Label>(f, "currentStyleLabel").Text;
                Click(f, "okButton");
            });
            // The list is sorted by name.
            Assert.Equal(new[] { "PIPE", "STANDARD", "WALL" }, listed);
            Assert.True(enabledBefore);
            // The button is disabled once the selected style is the current one.
            Assert.False(enabledAfter);
            Assert.Equal("Current multiline style: PIPE", label);
            Assert.Contains("SYSVAR CMLSTYLE PIPE", drawing);

            // Cancel aborts the dialog's transaction, the current style with it.
            drawing = MlStyle(f =>
            {
                Select(f, "PIPE");
                Click(f, "setCurrentButton");
                Click(f, "cancelButton");
            });
            Assert.Contains("SYSVAR CMLSTYLE WALL", drawing);
        }

        [Fact]
        public void NewStyleStartsFromTheChosenStyleAndOkAddsIt()
        {
            string selected = null;
            // The three actions nest: the main dialog's click on New opens the name dialog, whose
            // Continue opens the element editor.
            string drawing = MlStyle(
                f =>
                {
                    Click(f, "newButton");
                    // Read after Click returns, when both child dialogs have closed and the new
                    // style is selected.
                    selected = (string)Find<ListBox>(f, "styleNamesListBox").SelectedItem;
                    Click(f, "okButton");
                },
                n =>
                {
                    Find<TextBox>(n, "nameTextBox").Text = "duct";
                    Find<ComboBox>(n, "startWithComboBox").SelectedItem = "PIPE";
                    Click(n, "continueButton");
                },
                e =>
                {
                    Find<TextBox>(e, "descriptionTextBox").Text = "Ducts";
                    Find<NumericUpDown>(e, "offsetUpDown").Value = 3;
                    Click(e, "okButton");
                });
            // The typed "duct" is stored in capitals.
            Assert.Equal("DUCT", selected);
            // DUCT copies PIPE's elements and flags; only the description and the first offset, 2
            // to 3, differ from PIPE below.
            Assert.Equal("1632 45 135 Ducts | 3 255,255,0 | 1 255,255,255 | -1 255,255,255 | -2 0,0,0", Style(drawing, "DUCT"));
            Assert.Equal("1632 45 135 Insulated pipe | 2 255,255,0 | 1 255,255,255 | -1 255,255,255 | -2 0,0,0", Style(drawing, "PIPE"));
        }

        [Fact]
        public void NewStyleNameMustBeValidAndUnusedAndCancellingTheEditAddsNothing()
        {
            var warnings = new List<bool>();
            string[] listed = null;
            // Records whether each warning box was visible and closes it with OK, so the name
            // dialog can go on.
            Action<Form> warned = box => { warnings.Add(box.Visible); Answer(box, DialogResult.OK); };
            string drawing = MlStyle(
                f =>
                {
                    Click(f, "newButton");
                    listed = Items(f, "styleNamesListBox");
                    Click(f, "okButton");
                },
                n =>
                {
                    // "wall" clashes with WALL in another case, "a<b" holds a character refused in
                    // names, and "" is empty; each opens one warning.
                    foreach (string name in new[] { "wall", "a<b", "" })
                    {
                        Find<TextBox>(n, "nameTextBox").Text = name;
                        Click(n, "continueButton");
                    }
                    // After three refusals the name dialog is still open and accepts the valid
                    // name.
                    Assert.True(n.Visible);
                    Find<TextBox>(n, "nameTextBox").Text = "duct";
                    Click(n, "continueButton");
                },
                warned, warned, warned,
                e => Click(e, "cancelButton"));
            Assert.Equal(3, warnings.Count);
            Assert.Equal(new[] { "PIPE", "STANDARD", "WALL" }, listed);
            Assert.Null(Style(drawing, "DUCT"));
        }

        [Fact]
        public void ModifyChangesTheStyleAndThePreviewFollowsTheEdit()
        {
            int previewed = 0;
            string drawing = MlStyle(
                f =>
                {
                    Select(f, "PIPE");
                    Click(f, "modifyButton");
                    Click(f, "okButton");
                },
                e =>
                {
                    Find<CheckBox>(e, "showMitersCheckBox").Checked = true;
                    Find<CheckBox>(e, "endRoundCheckBox").Checked = false;
                    Click(e, "addButton");
                    // The preview belongs to the MLSTYLE dialog underneath and already shows the
                    // edit: four elements plus the added one.
                    var main = Application.OpenForms.OfType<MlineStyleForm>().Single();
                    previewed = Find<MlineStylePreviewControl>(main, "mlineStylePreviewControl").PreviewStyle.Elements.Count;
                    Click(e, "okButton");
                });
            Assert.Equal(5, previewed);
            // The added element has offset 0 and sits between 1 and -1; the flag number changes
            // with the two check boxes.
            Assert.Equal("610 45 135 Insulated pipe | 2 255,255,0 | 1 255,255,255 | 0 255,255,255 | -1 255,255,255 | -2 0,0,0", Style(drawing, "PIPE"));
        }

        [Fact]
        public void StylesInUseStandardAndTheCurrentStyleAreProtected()
        {
            var states = new Dictionary<string, string>();
            string drawing = MlStyle(f =>
            {
                // Records Modify, Rename and Delete as "True"/"False" for each style in that
                // order.
                foreach (string style in new[] { "WALL", "STANDARD", "PIPE" })
                {
                    Select(f, style);
                    states[style] = string.Join(" ", new[] { "modifyButton", "renameButton", "deleteButton" }.Select(b => Find<Button>(f, b).Enabled));
                }
                Select(f, "STANDARD");
                Click(f, "deleteButton"); // STANDARD stays, and no question is asked
                Click(f, "okButton");
            });
            // Nothing can be changed on WALL.
            Assert.Equal("False False False", states["WALL"]); // in use by the multiline 50, and current
            // STANDARD can be modified, and Delete is enabled, but the style stays.
            Assert.Equal("True False True", states["STANDARD"]);
            Assert.Equal("True True True", states["PIPE"]);
            Assert.NotNull(Style(drawing, "STANDARD"));
        }

        [Fact]
        public void RenameInPlaceTakesAValidNewNameAndRefusesATakenOne()
        {
            var shown = new List<string>();
            string drawing = MlStyle(f =>
            {
                Select(f, "PIPE");
                Click(f, "setCurrentButton");
                Click(f, "renameButton");
                // The in-place editor is a child of the list box, not of the form.
                var edit = Find<ListBox>(f, "styleNamesListBox").Controls.OfType<Autodesk.AutoCAD.Internal.Forms.InPlaceEditControl>().Single();
                shown.Add(edit.Visible + " " + edit.Text);
                edit.Text = "tube";
                // Enter accepts the name, which is then capitalized; the list re-sorts and the
                // current-style label follows the rename.
                Press(edit, Keys.Enter);
                shown.Add(edit.Visible + " " + string.Join(",", Items(f, "styleNamesListBox")) + " " + Find<Label>(f, "currentStyleLabel").Text);
                Click(f, "renameButton");
                // "Wall" clashes with WALL, so the editor stays open and shows the style's name,
                // TUBE, again.
                edit.Text = "Wall";
                Press(edit, Keys.Enter);
                shown.Add(edit.Visible + " " + edit.Text);
                // Escape closes the editor without renaming.
                Press(edit, Keys.Escape);
                shown.Add(edit.Visible.ToString());
                Click(f, "okButton");
            });
            Assert.Equal(new[] { "True PIPE", "False STANDARD,TUBE,WALL Current multiline style: TUBE", "True TUBE", "False" }, shown);
            Assert.Null(Style(drawing, "PIPE"));
            Assert.Equal("1632 45 135 Insulated pipe | 2 255,255,0 | 1 255,255,255 | -1 255,255,255 | -2 0,0,0", Style(drawing, "TUBE"));
            Assert.Contains("SYSVAR CMLSTYLE TUBE", drawing);
        }

        /// <summary>
        /// OnKeyDown is protected, so it is invoked through reflection to simulate the key press.
        /// </summary>
        static void Press(Control c, Keys key)
        {
            typeof(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(c, new object[] { new KeyEventArgs(key) });
        }

        [Fact]
        public void DeleteAsksFirstAndCancelPutsTheStyleBack()
        {
            string question = null;
            string[] afterDelete = null;
            // The actions serve two MLSTYLE runs in turn: the first dialog and its question, then
            // the second dialog and its two questions.
            var (drawing, _) = Run(new[] { "MLSTYLE", "MLSTYLE" }, "",
                f =>
                {
                    Select(f, "PIPE");
                    Click(f, "deleteButton");
                    afterDelete = Items(f, "styleNamesListBox");
                    // Cancel restores PIPE, which the second run finds again.
                    Click(f, "cancelButton");
                },
                box => { question = box.Text; Answer(box, DialogResult.Yes); },
                f =>
                {
                    Select(f, "PIPE");
                    Click(f, "deleteButton");
                    Assert.Contains("PIPE", Items(f, "styleNamesListBox"));
                    // The first question is answered No, so PIPE stays; the second is answered
                    // Yes, and OK saves the deletion.
                    Click(f, "deleteButton");
                    Click(f, "okButton");
                },
                box => Answer(box, DialogResult.No),
                box => Answer(box, DialogResult.Yes));
            // The question box has the host's name as its title.
            Assert.Equal("CadHost", question);
            Assert.Equal(new[] { "STANDARD", "WALL" }, afterDelete);
            Assert.Null(Style(drawing, "PIPE"));
        }

        [Fact]
        public void SaveWritesTheStyleToAMlnFileAndLoadReadsItBack()
        {
            // A unique temporary file name keeps runs apart; the finally block deletes it.
            string mln = Path.Combine(Path.GetTempPath(), "saved" + Guid.NewGuid().ToString("N") + ".mln");
            string written = null;
            string[] offered = null;
            try
            {
                string drawing = MlStyle(
                    f =>
                    {
                        Select(f, "PIPE");
                        Click(f, "saveButton");
                        // Read right after Save returns, since the file dialog ran nested inside
                        // the click.
                        written = File.ReadAllText(mln);
                        Click(f, "deleteButton");
                        Click(f, "loadButton");
                        Click(f, "okButton");
                    },
                    save =>
                    {
                        // The file name box is the combo box whose text ends in ".mln".
                        save.Controls.OfType<ComboBox>().Single(c => c.Text.EndsWith(".mln")).Text = mln;
                        save.Controls.OfType<Button>().Single(b => b.Text == "Save").PerformClick();
                    },
                    box => Answer(box, DialogResult.Yes),
                    load =>
                    {
                        offered = Items(load, "stylesListBox");
                        Click(load, "okButton");
                    });
                // The file holds DXF-style pairs, a group code line followed by its value line.
                Assert.Contains("0\nMLINESTYLE\n2\nPIPE\n70\n1632\n3\nInsulated pipe\n51\n45\n52\n135\n71\n4\n49\n2\n420\n16776960\n", written);
                Assert.Equal(new[] { "PIPE" }, offered);
                // After deleting PIPE and loading it back from the file, its records match the
                // drawing's original PIPE.
                Assert.Equal("1632 45 135 Insulated pipe | 2 255,255,0 | 1 255,255,255 | -1 255,255,255 | -2 0,0,0", Style(drawing, "PIPE"));
            }
            finally
            {
                File.Delete(mln);
            }
        }

        [Fact]
        public void LoadOffersTheHostsStyleFileAndRefusesAStyleTheDrawingHas()
        {
            string[] offered = null;
            string warning = null;
            string drawing = MlStyle(
                f =>
                {
                    Click(f, "loadButton");
                    Click(f, "okButton");
                },
                load =>
                {
                    offered = Items(load, "stylesListBox");
                    Find<ListBox>(load, "stylesListBox").SelectedItem = "WALL";
                    // WALL already exists, so a warning opens and the load dialog stays open.
                    Click(load, "okButton");
                    Assert.True(load.Visible);
                    Find<ListBox>(load, "stylesListBox").SelectedItem = "DUCT";
                    Click(load, "okButton");
                },
                box => { warning = box.Text; Answer(box, DialogResult.OK); });
            Assert.Equal(new[] { "DUCT", "WALL" }, offered);
            Assert.Equal("Load Multiline Styles", warning);
            // DUCT comes from the host's style file with its two elements; WALL keeps the
            // drawing's own records.
            Assert.Equal("2 90 90 Air duct | 0.75 255,0,0 | -0.75 0,0,255", Style(drawing, "DUCT"));
            Assert.Equal("274 90 90 Outer wall | 1 255,0,0 | 0 0,255,0 | -1 0,0,255", Style(drawing, "WALL"));
        }

        /// <summary>The colours down the middle of the preview, one for each line met.</summary>
        static List<Color> Lines(MlineStylePreviewControl preview)
        {
            // Renders the preview offscreen and reads it from the bitmap.
            var bitmap = new Bitmap(preview.Width, preview.Height);
            preview.DrawToBitmap(bitmap, new Rectangle(0, 0, preview.Width, preview.Height));
            var lines = new List<Color>();
            bool inLine = false;
            // Walks down the middle column, skipping a few edge rows, and records the colour where
            // each run of non-black pixels begins; black is the background.
            for (int y = 3; y < bitmap.Height - 6; y++)
            {
                Color c = bitmap.GetPixel(bitmap.Width / 2, y);
                bool line = c.ToArgb() != Color.Black.ToArgb();
                if (line && !inLine)
                    lines.Add(c);
                inLine = line;
            }
            return lines;
        }

        [Fact]
        public void PreviewDrawsEachLineInItsColourAndALineLikeTheBackgroundInContrast()
        {
            var seen = new Dictionary<string, List<Color>>();
            MlStyle(f =>
            {
                var preview = Find<MlineStylePreviewControl>(f, "mlineStylePreviewControl");
                foreach (string style in new[] { "WALL", "PIPE" })
                {
                    Select(f, style);
                    seen[style] = Lines(preview);
                }
                Click(f, "cancelButton");
            });
            // WALL's three elements, red, green and blue, appear top to bottom in their own
            // colours.
            Assert.Equal(new[] { Color.Red, Color.Lime, Color.Blue }.Select(c => c.ToArgb()), seen["WALL"].Select(c => c.ToArgb()));
            // PIPE's last element is black, the background colour, so it is drawn white: yellow,
            // white, white, white.
            Assert.Equal(new[] { Color.Yellow, Color.White, Color.White, Color.White }.Select(c => c.ToArgb()), seen["PIPE"].Select(c => c.ToArgb()));
        }

        [Fact]
        public void MlEditHandsThePickedToolToTheEdit()
        {
            string help = null;
            // Four MLEDIT runs, each reading its own lines of input; tools 7, 8 and 0 are picked,
            // and the last dialog shows help and closes.
            var (drawing, output) = Run(new[] { "MLEDIT", "MLEDIT", "MLEDIT", "MLEDIT" }, "50\n50,1\n50\n100,49\n",
                f => Click(f, "toolButton7"),
                f => Click(f, "toolButton8"),
                f => Click(f, "toolButton0"),
                f => { Click(f, "helpButton"); Click(f, "closeButton"); });
            // Line endings are removed before comparing, so the check holds with CRLF or LF.
            Assert.Contains("MLINE 50 20 0,0,0 50,1,0 100,0,0\n", drawing.Replace("\r", ""));
            Assert.Contains("Add Vertex", output);
            Assert.Contains("Closed Cross", output);
            Assert.Contains("Help: #multiline_edit_tools_dialog", output);
        }
    }
}
