/*
 * Runs the layer commands and their "(C:…)" LISP forms through HostRun, each on a fresh temporary
 * copy of layers.dwg.txt with optional extra records appended, such as SYSVAR lines or layer
 * flags. Every run must exit with code 0 and returns both the console output and the text of the
 * saved drawing. The regex helpers read that text line by line: "LAYER <handle> <name> <flags>"
 * gives a layer's flags, and "LINE <handle> <space> <layer> <start> <end>" gives an entity's layer
 * and geometry. Within one run, the commands share a single input stream, so the answers are laid
 * out in the order the prompts appear.
 */
using System;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using CadHostTests;
using Xunit;

namespace LayerTools.Tests
{
    /// <summary>
    /// The layer commands (and LISP twins) run through the CadHost runner on layers.dwg.txt: layers Walls
    /// (lines 20, 21), Doors (22, red, 0.50 mm), Notes (23 with ByBlock colour and lineweight, 24); the
    /// paper layout's viewport 2 shows model space around 5,5 at scale 2.
    /// </summary>
    public class LayerToolsTests
    {
        /// <summary>
        /// The test binaries' folder, where the plugin DLL and the layers.dwg.txt fixture are
        /// expected to be.
        /// </summary>
        static readonly string Dir = AppDomain.CurrentDomain.BaseDirectory;
        static readonly string Plugin = Path.Combine(Dir, "Autodesk.AutoCAD.LayerTools.dll");

        /// <summary>
        /// The plain fixture with nothing appended.
        /// </summary>
        static (string drawing, string output) Run(string input, params string[] commands)
        {
            return RunWith("", input, commands);
        }

        /// <summary>Runs the commands on the drawing with the extra records; returns the saved drawing and the output.</summary>
        static (string drawing, string output) RunWith(string extraRecords, string input, params string[] commands)
        {
            // A GUID name keeps concurrent runs from sharing a file; the ".dwg.txt" suffix matches
            // the fixture's.
            string drawing = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".dwg.txt");
            // Extra records go after the fixture's own text, so a line such as "SYSVAR CLAYER
            // Notes" is in place before the commands run.
            File.WriteAllText(drawing, File.ReadAllText(Path.Combine(Dir, "layers.dwg.txt")) + extraRecords);
            try
            {
                // Passing true asks HostRun for the saved drawing's text as well as the output.
                var run = HostRun.Run(new[] { "--drawing", drawing, Plugin }.Concat(commands).ToArray(), input, true);
                // A non-zero exit code fails the test with the host's output as the message.
                Assert.True(run.code == 0, run.output);
                return (run.drawing, run.output);
            }
            finally
            {
                // The temporary file can go, because run.drawing already holds the saved text.
                File.Delete(drawing);
            }
        }

        /// <summary>The flags of the layer's record in the saved drawing ("" when none, null when the layer is gone).</summary>
        static string Layer(string drawing, string name)
        {
            // Group 1 is everything after the name. For example, "LAYER 42 Notes FROZEN OFF" gives
            // "FROZEN OFF", a bare "LAYER 40 Walls" gives "", and a missing layer gives null.
            Match m = Regex.Match(drawing, "^LAYER \\w+ " + name + "( .*)?$", RegexOptions.Multiline);
            return m.Success ? m.Groups[1].Value.Trim() : null;
        }

        /// <summary>The layer of the entity in the saved drawing (null when it is gone).</summary>
        static string LayerOf(string drawing, string handle)
        {
            Match m = Regex.Match(drawing, "^LINE " + handle + " \\S+ (\\S+)", RegexOptions.Multiline);
            return m.Success ? m.Groups[1].Value : null;
        }

        /// <summary>
        /// Everything after the handle, for example "Model Walls 0,0,0 10,0,0"; when nothing
        /// matches, the group value is "".
        /// </summary>
        static string Line(string drawing, string handle) => Regex.Match(drawing, "^LINE " + handle + " (.*)$", RegexOptions.Multiline).Groups[1].Value.Trim();

        [Fact]
        public void LayisoLocksTheOtherLayersAndLayunisoRestoresThem()
        {
            // Object 20 is picked, so Walls is isolated, and LAYUNISO clears the flags it set on
            // Doors and Notes.
            var run = Run("20\n", "(C:LAYISO)", "LAYUNISO");
            Assert.Contains("Layer Walls has been isolated.", run.output);
            Assert.Contains("Layers isolated by LAYISO have been restored.", run.output);
            Assert.Equal("", Layer(run.drawing, "Doors"));
            Assert.Equal("", Layer(run.drawing, "Notes"));

            // The answers before the picks choose locking with fade 30, as the saved
            // LAYLOCKFADECTL shows. Picks 20 and 22 keep Walls and Doors unlocked, and only Notes
            // is locked.
            var locked = Run("S\nL\n30\n20 22\n", "LAYISO");
            Assert.Equal("", Layer(locked.drawing, "Walls"));
            Assert.Equal("", Layer(locked.drawing, "Doors"));
            Assert.Equal("LOCKED", Layer(locked.drawing, "Notes"));
            Assert.Contains("SYSVAR LAYLOCKFADECTL 30", locked.drawing);

            // In the off mode, picking 22 leaves Doors on and makes it the current layer, and
            // Walls is turned off.
            var off = Run("S\nO\nO\n22\n", "LAYISO");
            Assert.Equal("OFF", Layer(off.drawing, "Walls"));
            Assert.Equal("", Layer(off.drawing, "Doors"));
            Assert.Contains("SYSVAR CLAYER Doors", off.drawing);
        }

        [Fact]
        public void LayunisoWithoutIsolationFails()
        {
            Assert.Contains("LAYUNISO: no layer state of LAYISO to restore.", Run("", "LAYUNISO").output);
        }

        [Fact]
        public void LayoffAndLayfrzActOnThePickedObjectsLayers()
        {
            // Each command picks one object, and an empty line ends that selection: 22 is on Doors
            // and 23 is on Notes.
            var run = Run("22\n\n23\n\n", "LAYOFF", "(C:LAYFRZ)");
            Assert.Equal("OFF", Layer(run.drawing, "Doors"));
            Assert.Equal("FROZEN", Layer(run.drawing, "Notes"));
            Assert.Equal("", Layer(run.drawing, "Walls"));
        }

        [Fact]
        public void LayfrzInAViewportOfTheLayoutFreezesTheLayerThereOnly()
        {
            // The paper layout is current with viewport 2 active, and the freeze is written to
            // that viewport's record (handle 31), not to the layer.
            var run = RunWith("SYSVAR TILEMODE 0\nSYSVAR CTAB Layout1\nSYSVAR CVPORT 2\n", "23\n\n", "LAYFRZ");
            Assert.Contains("VIEWPORT 31 Layout1 0 100,100,0 40 40 5,5 20 FROZEN=Notes", run.drawing);
            Assert.Equal("", Layer(run.drawing, "Notes"));
        }

        [Fact]
        public void LayfrzRefusesTheCurrentLayer()
        {
            // Object 23 lies on Notes, which is made the current layer, so the freeze is refused
            // and the layer keeps no flags.
            var run = RunWith("SYSVAR CLAYER Notes\n", "23\n\n", "LAYFRZ");
            Assert.Contains("Layer \"Notes\" is the current layer and cannot be frozen.", run.output);
            Assert.Equal("", Layer(run.drawing, "Notes"));
        }

        [Fact]
        public void LayonAndLaythwTurnOnAndThawAllLayers()
        {
            // The appended records start Doors off and Notes frozen and off. LAYON reports that
            // Notes is still frozen, and LAYTHW then thaws it.
            var run = RunWith("LAYER 41 Doors OFF\nLAYER 42 Notes FROZEN OFF\n", "", "LAYON", "(C:LAYTHW)");
            Assert.Contains("Layer \"Notes\" is frozen: its objects will not display.", run.output);
            Assert.Equal("", Layer(run.drawing, "Doors"));
            Assert.Equal("", Layer(run.drawing, "Notes"));
        }

        [Fact]
        public void LaycurMovesTheObjectsToTheCurrentLayer()
        {
            // Objects 20 and 22 move to the current layer Notes; object 21, not picked, stays on
            // Walls.
            var run = RunWith("SYSVAR CLAYER Notes\n", "20 22\n", "LAYCUR");
            Assert.Contains("2 object(s) changed to layer \"Notes\" (the current layer).", run.output);
            Assert.Equal("Notes", LayerOf(run.drawing, "20"));
            Assert.Equal("Notes", LayerOf(run.drawing, "22"));
            Assert.Equal("Walls", LayerOf(run.drawing, "21"));
        }

        [Fact]
        public void LaylckLocksAndLayulkUnlocksThePickedObjectsLayer()
        {
            // Both calls pick 21, so the second one finds Walls locked already.
            var run = Run("21\n21\n", "LAYLCK", "(C:LAYLCK)");
            Assert.Equal("LOCKED", Layer(run.drawing, "Walls"));
            Assert.Contains("Layer \"Walls\" is locked already.", run.output);

            // The appended record starts Walls locked, so the second LAYULK reports it unlocked
            // already.
            run = RunWith("LAYER 40 Walls LOCKED\n", "21\n21\n", "LAYULK", "LAYULK");
            Assert.Equal("", Layer(run.drawing, "Walls"));
            Assert.Contains("Layer \"Walls\" is unlocked already.", run.output);
        }

        [Fact]
        public void LaymchChangesTheObjectsToThePickedObjectsLayer()
        {
            // Objects 22 and 24 are selected first, then object 20 is picked as the target, giving
            // its layer Walls.
            var run = Run("22 24\n20\n", "-LAYMCH");
            Assert.Contains("2 objects changed to layer \"Walls\"", run.output);
            Assert.Equal("Walls", LayerOf(run.drawing, "22"));
            Assert.Equal("Walls", LayerOf(run.drawing, "24"));
        }

        [Fact]
        public void LaymchLeavesObjectsOnLockedLayersOut()
        {
            // N switches to entering a name (Walls). Object 24's layer, Notes, is locked, so only
            // 22 moves.
            var run = RunWith("LAYER 42 Notes LOCKED\n", "22 24\nN\nWalls\n", "(C:-LAYMCH)");
            Assert.Contains("1 were on a locked layer.", run.output);
            Assert.Equal("Walls", LayerOf(run.drawing, "22"));
            Assert.Equal("Notes", LayerOf(run.drawing, "24"));
        }

        [Fact]
        public void LaydelDeletesTheLayerWithItsObjects()
        {
            // N chooses a name, then Notes, Enter to end the names and Y to confirm. The layer's
            // objects, 23 and 24, are removed with it.
            var run = Run("N\nNotes\n\nY\n", "-LAYDEL");
            Assert.Null(Layer(run.drawing, "Notes"));
            Assert.Null(LayerOf(run.drawing, "23"));
            Assert.Null(LayerOf(run.drawing, "24"));
            Assert.Equal("Walls", LayerOf(run.drawing, "20"));
        }

        [Fact]
        public void LaydelRefusesTheCurrentLayerAndAPartlyOpenedDrawing()
        {
            // Doors is current, so deleting it is refused and the layer record stays.
            var run = RunWith("SYSVAR CLAYER Doors\n", "N\nDoors\n\n", "(C:-LAYDEL)");
            Assert.Contains("The current layer cannot be deleted.", run.output);
            Assert.Equal("", Layer(run.drawing, "Doors"));

            // With FULLOPEN 0, the refusal comes before any prompt, so no input is given.
            run = RunWith("SYSVAR FULLOPEN 0\n", "", "-LAYDEL");
            Assert.Contains("Layers cannot be deleted in a partially opened drawing.", run.output);
        }

        [Fact]
        public void LaymrgMergesTheLayerIntoTheTarget()
        {
            // Pick 22 (Doors) and end with Enter, then N for a target by name, Walls, and Y to
            // confirm.
            var run = Run("22\n\nN\nWalls\nY\n", "-LAYMRG");
            Assert.Contains("You are about to merge layer \"Doors\" into layer \"Walls\".", run.output);
            Assert.Null(Layer(run.drawing, "Doors"));
            Assert.Equal("Walls", LayerOf(run.drawing, "22"));
        }

        [Fact]
        public void LaymrgLeavesTheObjectsOfAnUndonePickOnTheirLayer()
        {
            // U undoes the pick of 22, so only Notes (from 23) is merged and 22 stays on Doors.
            var run = Run("22\nU\n23\n\nN\nWalls\nY\n", "-LAYMRG");
            Assert.Null(Layer(run.drawing, "Notes"));
            Assert.Equal("Walls", LayerOf(run.drawing, "23"));
            Assert.Equal("Doors", LayerOf(run.drawing, "22"));
        }

        [Fact]
        public void ChspaceMovesObjectsFromModelToPaperSpaceThroughTheViewport()
        {
            // A paper point is the viewport centre plus (model point − view centre) × 2. For
            // example, model 0,0 gives 100 + (0 − 5) × 2 = 90, and model 10,0 gives 110.
            var run = RunWith("SYSVAR TILEMODE 0\nSYSVAR CTAB Layout1\nSYSVAR CVPORT 2\n", "20 21\n", "CHSPACE");
            Assert.Contains("2 object(s) changed from MODEL space to PAPER space.", run.output);
            Assert.Equal("Layout1 Walls 90,90,0 110,90,0", Line(run.drawing, "20"));
            Assert.Equal("Layout1 Walls 110,90,0 110,110,0", Line(run.drawing, "21"));
            Assert.Equal("Model Doors 2,0,0 4,0,0", Line(run.drawing, "22"));
        }

        [Fact]
        public void ChspaceIsRefusedInModelSpaceBeforeItAsksForObjects()
        {
            // TILEMODE is 1 in the plain fixture, and the refusal comes before selection, so the
            // queued picks go unused.
            var run = Run("20 21\n", "CHSPACE");
            Assert.Contains("** CHSPACE is not allowed in model space (TILEMODE 1) **", run.output);
            Assert.DoesNotContain("Select objects", run.output);
            Assert.Equal("Model Walls 0,0,0 10,0,0", Line(run.drawing, "20"));
        }

        [Fact]
        public void SetbylayerSetsTheChosenPropertiesByLayer()
        {
            // Objects 22, 23 and 24 are picked and the two questions are answered Y and N. Doors'
            // colour record and Notes' ByBlock record disappear.
            var run = Run("22 23 24\nY\nN\n", "-SETBYLAYER");
            Assert.Contains("2 objects modified, one object was already ByLayer.", run.output);
            Assert.DoesNotContain("PROPS 22 Doors 1", run.drawing);
            Assert.DoesNotContain("PROPS 23 Notes BYBLOCK", run.drawing);

            // Answering N to both questions leaves object 23's ByBlock value in its PROPS record.
            var byBlockKept = Run("23\nN\nN\n", "-SETBYLAYER");
            Assert.Contains("PROPS 23 Notes BYBLOCK BYLAYER -2", byBlockKept.drawing);
        }

        [Fact]
        public void CopytolayerCopiesTheObjectsToTheLayerAndMovesTheCopies()
        {
            // Pick 20 and 22. "?" lists the layers, Enter returns to the prompt, Notes is named,
            // and the base 0,0 and second point 5,5 move each copy by 5,5: 0,0–10,0 becomes
            // 5,5–15,5.
            var run = Run("20 22\n?\n\nNotes\n0,0\n5,5\n", "-COPYTOLAYER");
            // The carriage returns are removed so the layer list matches under either newline
            // convention.
            Assert.Contains("0\nDoors\nNotes\nWalls\n", run.output.Replace("\r", ""));
            Assert.Contains("2 object(s) copied and placed on layer \"Notes\".", run.output);
            Assert.Equal("Model Walls 0,0,0 10,0,0", Line(run.drawing, "20"));
            // Collects the geometry of every LINE record whose layer is Notes, which here can only
            // be the copies.
            var copies = Regex.Matches(run.drawing, "^LINE (\\w+) (.*)$", RegexOptions.Multiline).Cast<Match>()
                .Where(m => LayerOf(run.drawing, m.Groups[1].Value) == "Notes").Select(m => m.Groups[2].Value).ToList();
            Assert.Contains("Model Notes 5,5,0 15,5,0", copies);
            Assert.Contains("Model Notes 7,5,0 9,5,0", copies);
        }

        [Fact]
        public void CopytolayerMakesANewLayerOnlyWhenAskedToAndTakesADisplacement()
        {
            // Pick 24 and type "New", which does not exist. N declines to create it and the name
            // is asked again; "New" and Y create it. D takes a displacement of 0,0,3.
            var run = Run("24\nNew\nN\nNew\nY\nD\n0,0,3\n", "(C:-COPYTOLAYER)");
            Assert.Equal("", Layer(run.drawing, "New"));
            Assert.Equal(2, Regex.Matches(run.output, "Layer \"New\" does not exist").Count);
            // Finds the copy's handle by its layer, New.
            string copy = Regex.Match(run.drawing, "^LINE (\\w+) \\S+ New ", RegexOptions.Multiline).Groups[1].Value;
            Assert.Equal("Model New 5,6,3 8,6,3", Line(run.drawing, copy));
        }
    }
}
