/*
 * Runs EXPORTLAYOUT and its LISP form through HostRun, loading the engine and UI assemblies into a
 * host opened on a text drawing. Prompt answers are passed as input lines, and dialogs are handled
 * by Form callbacks. After each run the written drawing is read back as text lines. Records picks
 * the lines of one record kind and strips the kind and hex handle, so assertions compare the
 * remaining fields. Variant copies the sample sheet with one extra system variable.
 * ConversionCommand is loaded as a plug-in by one test, where it runs CustomObjectConverter alone
 * and prints the entity kinds it finds.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using Application = Autodesk.AutoCAD.ApplicationServices.Core.Application;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.ExportLayout;
using Autodesk.AutoCAD.Runtime;
using CadHostTests;
using Xunit;

namespace ExportLayout.Tests
{
    /// <summary>
    /// EXPORTLAYOUT and its LISP function run through the CadHost runner on a layout with two viewports at
    /// different scales over model space; the exported drawing is the file that the command writes.
    /// </summary>
    public class ExportLayoutTests
    {
        /// <summary>
        /// Test assets and assemblies are looked up next to the test assembly.
        /// </summary>
        static readonly string Dir = AppDomain.CurrentDomain.BaseDirectory;
        static readonly string Engine = Path.Combine(Dir, "Autodesk.AutoCAD.ExportLayout.dll");
        static readonly string Ui = Path.Combine(Dir, "Autodesk.AutoCAD.ExportLayoutUI.dll");
        static readonly string Sheet = Path.Combine(Dir, "sheet.dwg.txt");

        /// <summary>
        /// Arguments go in a fixed order: the drawing, then the two assemblies, then each call (a
        /// command name or a LISP expression). The run must report zero unused; otherwise the
        /// host's output becomes the failure message.
        /// </summary>
        static (int code, string output) Run(string drawing, string input, string[] calls, params Action<Form>[] users)
        {
            var run = HostRun.Run(new[] { "--drawing", drawing, Engine, Ui }.Concat(calls).ToArray(), input, false, users);
            Assert.True(run.unused == 0, run.output);
            return (run.code, run.output);
        }

        static string Variant(string setting)
        {
            string path = Path.GetTempFileName();
            // The setting is inserted right after the FILEDIA 0 line. If the sample had no such
            // line, Replace would change nothing and the variant would equal the sample.
            File.WriteAllText(path, File.ReadAllText(Sheet).Replace("SYSVAR FILEDIA 0", "SYSVAR FILEDIA 0\nSYSVAR " + setting));
            return path;
        }

        static string[] Records(string drawing, string kind) =>
            File.ReadAllLines(drawing).Where(l => l.StartsWith(kind + " ")).Select(l => Regex.Replace(l, "^" + kind + " [0-9A-F]+ ", "")).ToArray();

        [Fact]
        public void ExportWritesTheLayoutAndTheViewportsContentsToModelSpaceAndRaisesExportLayoutEnded()
        {
            // A fresh GUID in the name keeps runs from overwriting each other's output.
            string target = Path.Combine(Path.GetTempPath(), "p026-" + Guid.NewGuid() + ".dwg");
            var ended = new List<ExportLayoutEventArgs>();
            ExportLayoutEventHandler handler = (s, e) => ended.Add(e);
            // The handler is attached before the run and removed in finally, so this list never
            // collects events from other tests.
            Autodesk.AutoCAD.ExportLayout.Engine.Instance().ExportLayoutEnded += handler;
            try
            {
                // The input line answers the file name prompt with the target path.
                var (code, output) = Run(Sheet, target + "\n", new[] { "EXPORTLAYOUT" });
                Assert.Equal(0, code);
                Assert.DoesNotContain("error", output);
            }
            finally
            {
                Autodesk.AutoCAD.ExportLayout.Engine.Instance().ExportLayoutEnded -= handler;
            }
            try
            {
                Assert.Single(ended);
                Assert.NotSame(ended[0].SourceDatabase, ended[0].TargetDatabase);
                // TILEMODE 1 in the written drawing shows it opens in model space.
                Assert.Contains("SYSVAR TILEMODE 1", File.ReadAllLines(target));
                // The viewports' frames, where they stand on the sheet.
                Assert.Equal(new[] { "Model 0 1 2,5 22,5 22,25 2,25", "Model 0 1 26,4 38,4 38,16 26,16" }, Records(target, "PLINE").Take(2));
                // Viewport 200 (scale 1): a line inside, a line cut at the frame, a circle, the quarter of a circle at the corner, the text.
                string[] lines = Records(target, "LINE");
                Assert.Contains("Model Walls 2,5,0 22,25,0", lines);
                Assert.Contains("Model Walls 2,15,0 22,15,0", lines);
                // No line reaches x = -3, left of the frame's edge at x = 2, so the line was
                // trimmed there.
                Assert.DoesNotContain(lines, l => l.Contains("-3,15,0"));
                string[] circles = Records(target, "CIRCLE");
                Assert.Contains("Model Walls 12,15,0 4", circles);
                // The frame of viewport 200 spans x 2..22 and y 5..25. A circle of radius 3
                // centred on its corner 22,25 keeps only the quarter from 180 to 270 degrees
                // inside.
                Assert.Equal(new[] { "Model Walls 22,25,0 3 180 270" }, Records(target, "ARC"));
                string[] texts = Records(target, "TEXT");
                Assert.Contains("Model Notes 4,7,0 1.5 0 PLAN", texts);
                // Viewport 201 (scale 1:2): the circle and the text at half size, placed in its frame.
                Assert.Contains("Model Walls 32,10,0 2.5", circles);
                Assert.Contains("Model Notes 29.5,14,0 1 0 DETAIL", texts);
                // Paper space text stays where it is.
                Assert.Contains("Model Notes 2,27,0 1 0 SHEET 1", texts);
                // The dimension crosses the frame: exploded, its lines below the frame gone, its text kept.
                Assert.Empty(Records(target, "DIMENSION"));
                Assert.Contains("Model Notes 10,4.25,0 2.5 0 20", texts);
                // No line ends at y = 3, which lies below the lower edges of both frames (y 5 and
                // y 4).
                Assert.DoesNotContain(lines, l => l.EndsWith(",3,0"));
                // The proxy is drawn into a block of viewport 200's own, inserted where the viewport shows it.
                Assert.Equal(new[] { "CustomObjectsInViewport2_0 2,5,0 0 0,0,1" }, Records(target, "INSERT"));
                Assert.Contains("CustomObjectsInViewport2_0 0 1 4,14 8,18 12,14 4,14", Records(target, "PLINE"));
                Assert.Empty(Records(target, "PROXY"));
            }
            finally
            {
                File.Delete(target);
            }
        }

        [Fact]
        public void TwoBlockReferencesAndADimensionCutByTheFrameAreExportedAtTheViewportsScale()
        {
            // cut.dwg.txt: viewport 200 at scale 2; two references of one block and a 10-unit dimension cross its frame.
            string target = Path.Combine(Path.GetTempPath(), "p026-" + Guid.NewGuid() + ".dwg");
            // The run happens outside try, but the finally still deletes the target even when an
            // assertion fails.
            var (code, output) = Run(Path.Combine(Dir, "cut.dwg.txt"), target + "\n", new[] { "EXPORTLAYOUT" });
            try
            {
                Assert.Equal(0, code);
                Assert.DoesNotContain("could not be exported", output);
                // Each cut reference becomes an anonymous block of its own.
                string[] inserts = Records(target, "INSERT");
                Assert.Equal(2, inserts.Length);
                // The first field is the block name, so two different names mean each reference
                // got its own block.
                Assert.NotEqual(inserts[0].Split(' ')[0], inserts[1].Split(' ')[0]);
                Assert.All(inserts, i => Assert.StartsWith("*E", i));
                // The dimension measures 10 model units; its text is 2.5 model units high, 5 on the sheet.
                Assert.Contains("Model Notes 14,11.5,0 5 0 10", Records(target, "TEXT"));
            }
            finally
            {
                File.Delete(target);
            }
        }

        [Theory]
        [InlineData("TILEMODE 1", "EXPORTLAYOUT is not allowed in model space")]
        [InlineData("BLOCKEDITOR 1", "not available in the block editor")]
        [InlineData("VPMAXIMIZEDSTATE 1", "not available while a viewport is maximized")]
        public void ExportIsRefusedBeforeTheFilePrompt(string setting, string message)
        {
            // The temporary drawing is deleted before the assertions, so a failure doesn't leave
            // it behind.
            string drawing = Variant(setting);
            // Empty input gives the command nothing to read, so a refused run must stop before it
            // asks for a file.
            var (code, output) = Run(drawing, "", new[] { "EXPORTLAYOUT" });
            File.Delete(drawing);
            Assert.Equal(0, code);
            Assert.Contains(message, output);
            // Without the prompt text in the output, the refusal is shown to come before the file
            // prompt.
            Assert.DoesNotContain("Export Layout to Model Space Drawing", output);
        }

        [Fact]
        public void AnEmptyAnswerTakesTheSuggestedNameAndAnUnwritableNameIsAskedForAgain()
        {
            // The stand-in's document is named by its file name: the suggestion is in the current folder.
            string dir = Path.Combine(Path.GetTempPath(), "p026-" + Guid.NewGuid());
            Directory.CreateDirectory(dir);
            File.Copy(Sheet, Path.Combine(dir, "plan.dwg"));
            string refused = null, before = Environment.CurrentDirectory;
            // The current directory is process-wide, so the relative name "plan.dwg" resolves in
            // the temporary folder, and finally restores the old directory for later tests.
            Environment.CurrentDirectory = dir;
            try
            {
                // The first answer names a file in a folder that doesn't exist; the empty second
                // line accepts the suggestion. The callback records the caption of the form raised
                // on the refusal and closes it.
                var (code, output) = Run("plan.dwg", Path.Combine(dir, "missing", "x.dwg") + "\n\n", new[] { "EXPORTLAYOUT" }, f => { refused = f.Text; f.Close(); });
                Assert.Equal(0, code);
                Assert.Equal("Export Layout to Model Space", refused);
                // The prompt appears twice, each time offering plan_Sheet.dwg in the current
                // folder as the suggestion in angle brackets.
                Assert.Equal(2, Regex.Matches(output, "Export Layout to Model Space Drawing <" + Regex.Escape(Path.Combine(dir, "plan_Sheet.dwg")) + ">").Count);
                Assert.Contains("SYSVAR TILEMODE 1", File.ReadAllLines(Path.Combine(dir, "plan_Sheet.dwg")));
                // The refused path's folder must not have been created.
                Assert.False(Directory.Exists(Path.Combine(dir, "missing")));
            }
            finally
            {
                Environment.CurrentDirectory = before;
                Directory.Delete(dir, true);
            }
        }

        [Fact]
        public void WithFileDialogsTheCreatedDrawingCanBeOpened()
        {
            string drawing = Variant("FILEDIA 1");
            string target = Path.Combine(Path.GetTempPath(), "p026-" + Guid.NewGuid() + ".dwg");
            // With FILEDIA 1 a form is shown. Single fails unless exactly one button reads "Open
            // the drawing", and that button is clicked.
            var (code, output) = Run(drawing, target + "\n", new[] { "EXPORTLAYOUT" }, f => f.Controls.OfType<Button>().Single(b => b.Text == "Open the drawing").PerformClick());
            File.Delete(drawing);
            File.Delete(target);
            Assert.True(code == 0, output);
            Assert.True(output.Contains("Opened " + target), output);
        }

        [Fact]
        public void TheLispFunctionAnswersTheCaption()
        {
            // A parenthesised call runs the LISP function, and its string result is echoed in
            // quotes.
            var (code, output) = Run(Sheet, "", new[] { "(exportlayout)" });
            Assert.Equal(0, code);
            Assert.Contains("\"Export Layout to Model Space Drawing\"", output);
        }

        [Fact]
        public void TheConversionAloneTurnsTheProxyIntoGeometryInANewDrawing()
        {
            // The test assembly is loaded as a plug-in so that ConversionCommand's command is
            // registered.
            var (code, output) = Run(Sheet, "", new[] { Path.Combine(Dir, "026_AutodeskAutoCADExportLayout.Tests.dll"), "CONVERTCUSTOMOBJECTS" });
            Assert.Equal(0, code);
            Assert.Contains("converted: Succeeded, new drawing", output);
            // Each regex captures the rest of the line after its label, as printed by
            // ConversionCommand.
            string source = Regex.Match(output, "source keeps (.*)").Groups[1].Value, converted = Regex.Match(output, "converted model space: (.*)").Groups[1].Value;
            Assert.Contains("ProxyEntity", source);
            Assert.DoesNotContain("ProxyEntity", converted);
            // Drawn once for each viewport, each on a layer that the other viewport freezes.
            Assert.Contains("BlockReference(CustomObjectsInViewport2_0: Polyline) BlockReference(CustomObjectsInViewport3_0: Polyline)", converted);
            // Model space lists its entities in database order, ending with the dimension before
            // the two block references.
            Assert.StartsWith("Line Line Circle Circle Circle DBText DBText RotatedDimension", converted);
        }
    }

    /// <summary>The conversion alone, as a plug-in calls it: on the active drawing, for its current layout.</summary>
    public class ConversionCommand
    {
        /// <summary>
        /// The command is registered in group "Tests" under the same global and local name, and
        /// runs modally.
        /// </summary>
        [CommandMethod("Tests", "CONVERTCUSTOMOBJECTS", "CONVERTCUSTOMOBJECTS", CommandFlags.Modal)]
        public void Convert()
        {
            var editor = Application.DocumentManager.MdiActiveDocument.Editor;
            Database source = Application.DocumentManager.MdiActiveDocument.Database;
            var converter = new CustomObjectConverter();
            Database converted = converter.Convert(source);
            // ", new drawing" is added only when Convert returned a database other than the source
            // and not null.
            editor.WriteMessage("\nconverted: " + converter.ConverterErrorStatus + (converted != null && converted != source ? ", new drawing" : ""));
            editor.WriteMessage("\nsource keeps " + string.Join(" ", Kinds(source)));
            editor.WriteMessage("\nconverted model space: " + string.Join(" ", Kinds(converted)) + "\n");
        }

        /// <summary>
        /// The transaction stays open while the iterator is enumerated and is disposed when
        /// enumeration ends; string.Join at each call site consumes it fully.
        /// </summary>
        static IEnumerable<string> Kinds(Database db)
        {
            using (Transaction trans = db.TransactionManager.StartTransaction())
            {
                var space = (BlockTableRecord)trans.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(db), OpenMode.ForRead);
                foreach (ObjectId id in space)
                {
                    DBObject obj = trans.GetObject(id, OpenMode.ForRead);
                    // Erased objects are left out of the listing.
                    if (obj.IsErased)
                        continue;
                    if (obj is BlockReference r)
                    {
                        var block = (BlockTableRecord)trans.GetObject(r.BlockTableRecord, OpenMode.ForRead);
                        // A reference is listed with its block's name and the types of that
                        // block's entities, for example
                        // "BlockReference(CustomObjectsInViewport2_0: Polyline)".
                        yield return "BlockReference(" + block.Name + ": " + string.Join(",", block.Cast<ObjectId>().Select(e => trans.GetObject(e, OpenMode.ForRead).GetType().Name)) + ")";
                    }
                    else
                        yield return obj.GetType().Name;
                }
            }
        }
    }
}
