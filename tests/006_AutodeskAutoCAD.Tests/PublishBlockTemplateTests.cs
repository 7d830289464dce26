/*
 * Drives the publish-block-template plug-in end to end. Each test writes small text drawings into
 * a fresh temp folder, builds one or more (publishblocktemplate ...) calls, and hands them to
 * HostRun with a queue of user actions, one for each window in the order the windows open. The
 * helpers find controls by name, click them, read list views as sorted "+"/"-" strings and type
 * paths into file dialogs. The assertions then compare the dialog's lists, the host's printed
 * result and the saved template's lines. The last test calls the manager's static helpers
 * directly, without the host.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Autodesk.AutoCAD.AcDxPublishUi;
using CadHostTests;
using Xunit;

namespace AcDxPublishUi.Tests
{
    /// <summary>
    /// The host's publish call, (publishblocktemplate "template" edit "drawing"...), runs through the CadHost
    /// runner after the plug-in registered its dialog; each window that opens gets the next user action.
    /// </summary>
    public sealed class PublishBlockTemplateTests : IDisposable
    {
        /// <summary>
        /// The plug-in assembly must sit beside the test assembly; it is passed to the host as the
        /// first argument, ahead of the calls.
        /// </summary>
        static readonly string Plugin = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Autodesk.AutoCAD.AcDxPublishUi.dll");

        /// <summary>
        /// xUnit makes a new instance for each test, so each test gets its own folder: the
        /// constructor creates it and Dispose deletes it with its contents.
        /// </summary>
        readonly string dir = Path.Combine(Path.GetTempPath(), "pbt-" + Guid.NewGuid().ToString("N"));
        readonly string site, survey, template;

        public PublishBlockTemplateTests()
        {
            Directory.CreateDirectory(dir);
            // site holds DOOR, WALL and WINDOW, with WINDOW inserted only inside WALL. It also
            // holds an UNUSED block that has an attribute definition but no insert, and no test
            // expects UNUSED in any list. survey holds TREE, an xref-marked BASEMAP, and MARKER
            // inserted only inside BASEMAP.
            site = Write("site.dwg", "BLOCK 20 DOOR", "ATTDEF 21 DOOR NUMBER", "ATTDEF 22 DOOR FIRERATING", "BLOCK 30 WALL",
                "BLOCK 31 WINDOW", "ATTDEF 32 WINDOW WIDTH", "INSERT 33 WINDOW 1,0,0 0 0,0,1 WALL", "BLOCK 40 UNUSED", "ATTDEF 41 UNUSED TAG",
                "INSERT 100 DOOR 0,0,0", "INSERT 101 DOOR 5,0,0 90", "INSERT 102 WALL 10,0,0", "IMAGE 103 aerial.tif");
            survey = Write("survey.dwg", "BLOCK 20 TREE", "ATTDEF 21 TREE SPECIES", "BLOCK 30 BASEMAP XREF", "BLOCK 31 MARKER",
                "ATTDEF 32 MARKER LABEL", "INSERT 33 MARKER 0,0,0 0 0,0,1 BASEMAP", "INSERT 100 TREE 1,1,0", "INSERT 101 BASEMAP 0,0,0");
            // Only the path is set here; no template file exists until a Save writes it or a test
            // writes one itself.
            template = Path.Combine(dir, "blocks.dxex");
        }

        public void Dispose()
        {
            Directory.Delete(dir, true);
        }

        string Write(string name, params string[] lines)
        {
            string path = Path.Combine(dir, name);
            File.WriteAllLines(path, lines);
            return path;
        }

        static string Call(string template, bool edit, params string[] drawings)
        {
            // For example, Call("t", true, "a.dwg") gives (publishblocktemplate "t" T "a.dwg").
            // With no drawings, the call ends right after T or nil.
            return "(publishblocktemplate \"" + template + "\" " + (edit ? "T" : "nil") + string.Concat(drawings.Select(d => " \"" + d + "\"")) + ")";
        }

        /// <summary>Runs the host with the plug-in and the calls, each user acting once; returns what the host wrote.</summary>
        static string Run(string[] args, params Action<Form>[] users)
        {
            // Every user must be used, so a window that never opens fails the test.
            return Run(args, true, users);
        }

        static string Run(string[] args, bool allUsersAct, params Action<Form>[] users)
        {
            // The empty string is the host's standard input; the users are handed out in the order
            // the windows open.
            var run = HostRun.Run(new[] { Plugin }.Concat(args).ToArray(), "", false, users);
            // A non-zero exit code fails the test, with the host's output as the message.
            Assert.True(run.code == 0, run.output);
            // unused counts the actions that no window took. With allUsersAct false, a test can
            // expect that none of its actions run.
            Assert.True(!allUsersAct || run.unused == 0, "a window did not open");
            return run.output;
        }

        static T Find<T>(Form form, string name) where T : Control
        {
            // Single throws when the name matches no control or more than one, so a renamed or
            // duplicated control fails the test here.
            return (T)form.Controls.Find(name, true).Single();
        }

        static void Click(Form form, string button)
        {
            Find<Button>(form, button).PerformClick();
        }

        /// <summary>A click on the box: it turns the check over and raises Click.</summary>
        static void ClickCheckBox(Form form, string box)
        {
            // CheckBox has no public PerformClick, so its protected OnClick is invoked through
            // reflection.
            typeof(CheckBox).GetMethod("OnClick", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance)
                .Invoke(Find<CheckBox>(form, box), new object[] { EventArgs.Empty });
        }

        /// <summary>The list's items, "+" for a checked one, "-" for one not checked, sorted.</summary>
        static string Items(Form form, string list)
        {
            // Items are ordered by the text after the sign, using ordinal comparison, so upper
            // case sorts before lower case: "LABEL" comes before "Layer", and "Position Z" before
            // "Rotation".
            return string.Join(" ", Find<ListView>(form, list).Items.Cast<ListViewItem>().Select(i => (i.Checked ? "+" : "-") + i.Text).OrderBy(t => t.Substring(1), StringComparer.Ordinal));
        }

        static void Check(Form form, string list, string item, bool value)
        {
            // Setting Checked directly changes the item without a click; Single requires exactly
            // one item with that text.
            Find<ListView>(form, list).Items.Cast<ListViewItem>().Single(i => i.Text == item).Checked = value;
        }

        /// <summary>The user of a file dialog: types the files' names and opens or saves them.</summary>
        static Action<Form> Pick(params string[] files)
        {
            return f =>
            {
                // Only a combo box of exactly the ComboBox type, in drop-down style, is taken, so
                // derived combo types on the same dialog are skipped. One file is typed bare;
                // several are each quoted and joined by spaces, as in "a.dwg" "b.dwg".
                f.Controls.OfType<ComboBox>().Single(c => c.GetType() == typeof(ComboBox) && c.DropDownStyle == ComboBoxStyle.DropDown).Text =
                    files.Length == 1 ? files[0] : string.Join(" ", files.Select(n => "\"" + n + "\""));
                // The button is matched by its caption, so the same user serves both an open
                // dialog and a save dialog.
                f.Controls.OfType<Button>().Single(b => b.Text == "Open" || b.Text == "Save").PerformClick();
            };
        }

        /// <summary>
        /// The blocks that both sample drawings yield when nested and xref blocks are included, all
        /// of them checked.
        /// </summary>
        const string AllBlocks = "+DOOR +MARKER +TREE +WALL +WINDOW";

        /// <summary>
        /// The call names no drawings, so Add and the file dialog supply both. The properties list
        /// merges the attributes of both drawings with the general properties. Save makes the host
        /// print the quoted path.
        /// </summary>
        [Fact]
        public void TheHostsCallOpensTheDialogAddScanAndSaveWriteTheTemplate()
        {
            string blocks = null, props = null;
            string output = Run(new[] { Call(template, false) },
                f =>
                {
                    Assert.Equal("Current block template: blocks.dxex", Find<Label>(f, "CurrentTmplLabel").Text);
                    Click(f, "AddButton");
                    Click(f, "ScanBlksButton");
                    blocks = Items(f, "BlksListView");
                    props = Items(f, "BlkPropsListView");
                    Click(f, "BlkTmplSaveButton");
                },
                Pick(site, survey));
            Assert.Equal(AllBlocks, blocks);
            Assert.Equal("+AcDxObjectTypeName +Color +FIRERATING +LABEL +Layer +LineWeight +Linetype +NUMBER +PlotStyleName +Position X +Position Y +Position Z "
                + "+Rotation +SPECIES +ScaleFactors X +ScaleFactors Y +ScaleFactors Z +WIDTH", props);
            Assert.Contains("\"" + template + "\"", output);
            string[] saved = File.ReadAllLines(template);
            Assert.Contains("EXTRACTFLAGS FileReference, Line, Header", saved);
            Assert.Contains("FILE site.dwg", saved);
            Assert.Contains("FILE survey.dwg", saved);
            Assert.Contains("TYPE WINDOW", saved);
            Assert.Contains("PROPERTY SPECIES", saved);
            Assert.Contains("COLUMN DOOR NUMBER", saved);
        }

        [Fact]
        public void TheOptionsSetTheNestedAndXrefFlagsThatTheScanFollows()
        {
            string before = null, after = null, reopened = null;
            // Windows open in this order: the first call's dialog, its options twice, then the
            // edit call's dialog and its options. The second call only checks that the cleared
            // options were saved.
            Run(new[] { Call(template, false, site, survey), Call(template, true) },
                f =>
                {
                    // The first options visit keeps both settings on, so the scan finds WINDOW and
                    // MARKER, which are inserted only inside WALL and inside the xref BASEMAP.
                    Click(f, "BlkTmplOptsButton");
                    Click(f, "ScanBlksButton");
                    before = Items(f, "BlksListView");
                    Click(f, "BlkTmplOptsButton");
                    Click(f, "ScanBlksButton");
                    after = Items(f, "BlksListView");
                    Click(f, "BlkTmplSaveButton");
                },
                options =>
                {
                    Assert.Equal("+Include blocks in external references +Include blocks nested in other blocks", Items(options, "BlkSettingsListView"));
                    Click(options, "BlkTmplOptsOkButton");
                },
                options =>
                {
                    Check(options, "BlkSettingsListView", "Include blocks nested in other blocks", false);
                    Check(options, "BlkSettingsListView", "Include blocks in external references", false);
                    Click(options, "BlkTmplOptsOkButton");
                },
                f =>
                {
                    Click(f, "BlkTmplOptsButton");
                    Click(f, "BlkTmplCancelButton");
                },
                options =>
                {
                    reopened = Items(options, "BlkSettingsListView");
                    Click(options, "BlkTmplOptsCancelButton");
                });
            Assert.Equal(AllBlocks, before);
            Assert.Equal("+DOOR +TREE +WALL", after);
            // Clearing both options leaves FilePath as the saved extract flags.
            Assert.Contains("EXTRACTFLAGS FilePath", File.ReadAllLines(template));
            Assert.Equal("-Include blocks in external references -Include blocks nested in other blocks", reopened);
        }

        [Fact]
        public void ASecondCallWithEditLoadsTheTemplateAgain()
        {
            string drawings = null, label = null, blocks = null, props = null;
            // The first call saves a template with TREE and FIRERATING unchecked. The edit call
            // reloads the drawings, label and checks, and its Cancel makes it print nil, so the
            // output holds the quoted path and then nil.
            string output = Run(new[] { Call(template, false, site, survey), Call(template, true) },
                f =>
                {
                    Click(f, "ScanBlksButton");
                    Check(f, "BlksListView", "TREE", false);
                    Check(f, "BlkPropsListView", "FIRERATING", false);
                    Click(f, "BlkTmplSaveButton");
                },
                f =>
                {
                    // Each drawing is shown as its file name and its item's image index.
                    drawings = string.Join(" ", Find<ListView>(f, "BlkSrcDwgsListView").Items.Cast<ListViewItem>().Select(i => Path.GetFileName(i.Text) + ":" + i.ImageIndex));
                    label = Find<Label>(f, "CurrentTmplLabel").Text;
                    Click(f, "ScanBlksButton");
                    blocks = Items(f, "BlksListView");
                    props = Items(f, "BlkPropsListView");
                    Click(f, "BlkTmplCancelButton");
                });
            Assert.Equal("site.dwg:0 survey.dwg:0", drawings);
            Assert.Equal("Current block template: blocks.dxex", label);
            // The first Save gave the new template the default flags, without nested blocks and xrefs.
            Assert.Equal("+DOOR -TREE +WALL", blocks);
            Assert.Contains("-FIRERATING", props);
            Assert.Contains("+NUMBER", props);
            // SPECIES comes only from TREE, which was saved unchecked, and it is not listed.
            Assert.DoesNotContain("SPECIES", props);
            Assert.Equal(new[] { "\"" + template + "\"", "nil" }, output.Split('\n').Select(l => l.Trim()).Where(l => l.StartsWith("\"") || l == "nil"));
            Assert.DoesNotContain("TYPE TREE", File.ReadAllLines(template));
        }

        [Fact]
        public void AnUnnamedTemplateIsSavedWhereTheHostsSaveDialogSays()
        {
            // An empty template name makes the label read Unnamed, and Save then asks for a path
            // through a save dialog, which Pick answers.
            string output = Run(new[] { Call("", false, site) },
                f =>
                {
                    Assert.Equal("Current block template: Unnamed", Find<Label>(f, "CurrentTmplLabel").Text);
                    Click(f, "ScanBlksButton");
                    Click(f, "BlkTmplSaveButton");
                },
                Pick(template));
            Assert.Contains("\"" + template + "\"", output);
            Assert.Contains("TYPE DOOR", File.ReadAllLines(template));
        }

        [Fact]
        public void TheExcludeBoxesLeaveOutPlainBlocksAndGeneralProperties()
        {
            string blocks = null, props = null;
            Run(new[] { Call(template, false, site) },
                f =>
                {
                    Click(f, "ScanBlksButton");
                    // Excluding plain blocks keeps only blocks with attribute definitions, DOOR
                    // and WINDOW, since WALL has none. Excluding general properties leaves the
                    // attributes plus AcDxObjectTypeName.
                    ClickCheckBox(f, "ExcludeBlksCheckBox");
                    ClickCheckBox(f, "ExcludeGeneralBlkPropsCheckBox");
                    blocks = Items(f, "BlksListView");
                    props = Items(f, "BlkPropsListView");
                    Click(f, "BlkTmplSaveButton");
                });
            Assert.Equal("+DOOR +WINDOW", blocks);
            Assert.Equal("+AcDxObjectTypeName +FIRERATING +NUMBER +WIDTH", props);
            // A save made with both boxes set writes this display-options line.
            Assert.Contains("DISPLAYOPTIONS SubEntityHierarchy, CurrentDisplay", File.ReadAllLines(template));
        }

        [Fact]
        public void DrawingsWithoutBlocksLeaveSaveOffAndCancelSavesNothing()
        {
            string message = null;
            bool save = true;
            // A drawing holding only an image and no block.
            string image = Write("image.dwg", "IMAGE 2A aerial.tif");
            string output = Run(new[] { Call(template, false, image) },
                f =>
                {
                    Click(f, "ScanBlksButton");
                    message = Find<Label>(f, "NoBlksMsg").Text;
                    save = Find<Button>(f, "BlkTmplSaveButton").Enabled;
                    Click(f, "BlkTmplCancelButton");
                });
            Assert.Equal("No blocks with properties were found.", message);
            Assert.False(save);
            // Cancel makes the call return nil, and no template file is written.
            Assert.EndsWith("nil", output.Trim());
            Assert.False(File.Exists(template));
        }

        [Fact]
        public void AddSkipsDrawingsListedAndWarnsOfOtherFilesAndRemoveScansAgain()
        {
            string notes = Write("notes.txt", "not a drawing");
            string listed = null, blocks = null, warning = null;
            // The call already lists site. Add picks site, a text file and survey. site is
            // skipped, the text file raises a message box (the third user records its title and
            // closes it), and survey is added.
            Run(new[] { Call(template, false, site) },
                f =>
                {
                    Click(f, "AddButton");
                    listed = string.Join(" ", Find<ListView>(f, "BlkSrcDwgsListView").Items.Cast<ListViewItem>().Select(i => Path.GetFileName(i.Text)));
                    Click(f, "ScanBlksButton");
                    // Removing site, the first entry, triggers a new scan, which leaves only
                    // survey's blocks.
                    Find<ListView>(f, "BlkSrcDwgsListView").Items[0].Selected = true;
                    Click(f, "RemoveButton");
                    blocks = Items(f, "BlksListView");
                    Click(f, "BlkTmplCancelButton");
                },
                Pick(site, notes, survey),
                box =>
                {
                    warning = box.Text;
                    box.Close();
                });
            Assert.Equal("site.dwg survey.dwg", listed);
            Assert.Equal("Publish Block Template", warning);
            Assert.Equal("+MARKER +TREE", blocks);
        }

        [Fact]
        public void ATemplateThatCantBeReadOpensNoDialog()
        {
            // An EXTRACTFLAGS value the plug-in cannot read. The edit call opens no window and
            // prints nil, so this Run does not require its user to act.
            Write("blocks.dxex", "EXTRACTFLAGS Sideways");
            string opened = null;
            string output = Run(new[] { Call(template, true) }, false,
                f =>
                {
                    opened = f.Name;
                    f.Close();
                });
            Assert.Null(opened);
            Assert.EndsWith("nil", output.Trim());
        }

        [Fact]
        public void ATemplatesDrawingTemplateStandsForTheOpenDrawingWhichTheScanReads()
        {
            Write("blocks.dxex", "EXTRACTFLAGS FileReference", "FILE plan.dwt", "TYPE DOOR");
            Write("plan.dwt", "; a drawing template: a template's reference resolves to a file that is there");
            string listed = null, blocks = null;
            // The template names only plan.dwt, which must exist. With site open in the host, the
            // list shows site.dwg in its place. The scan checks DOOR, which a TYPE line names, and
            // finds WALL but leaves it unchecked.
            Run(new[] { "--drawing", site, Call(template, true) },
                f =>
                {
                    listed = string.Join(" ", Find<ListView>(f, "BlkSrcDwgsListView").Items.Cast<ListViewItem>().Select(i => i.Text + ":" + i.ImageIndex));
                    Click(f, "ScanBlksButton");
                    blocks = Items(f, "BlksListView");
                    Click(f, "BlkTmplCancelButton");
                });
            Assert.Equal("site.dwg:0", listed);
            Assert.Equal("+DOOR -WALL", blocks);
        }

        [Fact]
        public void TheOptionsHelpWorksWithoutSettings()
        {
            Exception error = null;
            string output = Run(new[] { Call(template, false, site) },
                f =>
                {
                    try
                    {
                        // The options dialog is made with null settings, outside any host call,
                        // and its help button is clicked through reflection. Invoke wraps an
                        // exception thrown inside it, so the inner exception is the one kept.
                        using (var options = new PublishBlockTemplateOptionsDialog(null, false))
                            typeof(Button).GetMethod("OnClick", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance)
                                .Invoke(Find<Button>(options, "BlkTmplOptsHelpButton"), new object[] { EventArgs.Empty });
                    }
                    catch (Exception e)
                    {
                        error = e.InnerException ?? e;
                    }
                    // The host's own dialog still has to be closed for the call to end.
                    Click(f, "BlkTmplCancelButton");
                });
            Assert.Null(error);
            // The help request shows up in the host's output with this topic.
            Assert.Contains("Help: #BLOCKTEMPLATEOPTIONSdialog", output);
        }

        [Fact]
        public void DrawingNamesAndTheTemplatesFolder()
        {
            // isDwgName accepts an existing .dwg and the bare name "Drawing3.DWG" with an
            // upper-case extension. It refuses a missing .dwg in this folder, a .dxf path and an
            // empty string. GetRootDirectory gives the template's folder, or the current directory
            // for an empty path.
            Assert.True(BlockTemplateDialogMgr.isDwgName(site));
            Assert.True(BlockTemplateDialogMgr.isDwgName("Drawing3.DWG"));
            Assert.False(BlockTemplateDialogMgr.isDwgName(Path.Combine(dir, "missing.dwg")));
            Assert.False(BlockTemplateDialogMgr.isDwgName(Path.ChangeExtension(site, ".dxf")));
            Assert.False(BlockTemplateDialogMgr.isDwgName(""));
            Assert.Equal(dir, BlockTemplateDialogMgr.GetRootDirectory(template));
            Assert.Equal(Environment.CurrentDirectory, BlockTemplateDialogMgr.GetRootDirectory(""));
        }
    }
}
