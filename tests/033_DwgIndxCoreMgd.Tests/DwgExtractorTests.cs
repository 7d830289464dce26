/*
 * Drives the extractor plugin end to end through HostRun and checks the console output and the
 * files it writes. The constructor gives each test a private temporary folder holding copies of
 * both drawings. Run makes that folder the process's current folder for the length of one host
 * call. Prompt answers are passed as newline-separated input, and results are read from the
 * "output" folder beside the index path. Many tests first call Job to build a full set of output
 * (property database, graphics and bubble), then run a packaging, xref or metadata command over
 * it. Dispose removes the folder with everything written into it.
 */
using System;
using System.IO;
using System.IO.Compression;
using System.Linq;
using CadHostTests;
using Xunit;

namespace DwgIndxCoreMgd.Tests
{
    /// <summary>
    /// Parts 033 and 044: the extractor's commands and LISP functions through the CadHost runner, on the site
    /// plan (with an external reference) and the survey drawing, in a folder of their own; the answers to the
    /// prompts are the lines of the input. The host names the document by its file name, so each run starts
    /// in the drawing's folder (one class: the current folder is the process's).
    /// </summary>
    public class DwgExtractorTests : IDisposable
    {
        /// <summary>
        /// The test binaries' folder, where the plugin DLL and both drawing fixtures are expected
        /// to be.
        /// </summary>
        static readonly string Dir = AppDomain.CurrentDomain.BaseDirectory;
        static readonly string Plugin = Path.Combine(Dir, "DwgIndxCoreMgd.dll");

        /// <summary>
        /// A new folder per test instance (xUnit makes one instance per test), named from a GUID
        /// without hyphens, so no test sees another's output.
        /// </summary>
        readonly string work = Path.Combine(Path.GetTempPath(), "p033-" + Guid.NewGuid().ToString("N"));

        public DwgExtractorTests()
        {
            // Both drawings go side by side because the site plan refers to survey.dwg.txt by a
            // relative path, and the xref is expected to be found at the copy in this folder.
            Directory.CreateDirectory(work);
            foreach (string drawing in new[] { "site.dwg.txt", "survey.dwg.txt" })
                File.Copy(Path.Combine(Dir, drawing), Path.Combine(work, drawing));
        }

        /// <summary>
        /// The delete is recursive, so output, Result, share.zip and any script written during the
        /// test go with it.
        /// </summary>
        public void Dispose() => Directory.Delete(work, true);

        /// <summary>
        /// Tests answer prompts with this path; its folder is the one where the commands create
        /// "output", and a path in a missing folder is refused.
        /// </summary>
        string Index => Path.Combine(work, "index.json");

        /// <summary>
        /// Builds a path inside "output", where the commands write the property database, the
        /// graphics, bubble.json and the metadata files.
        /// </summary>
        string Output(string file) => Path.Combine(work, "output", file);

        /// <summary>Runs the calls on the drawing (none: a new one); each line of input answers one prompt.</summary>
        string Run(string drawing, string input, params string[] calls)
        {
            // The current folder is process-wide, so the old value is kept to be put back in
            // finally.
            string old = Environment.CurrentDirectory;
            Environment.CurrentDirectory = work;
            try
            {
                // Without a drawing, "--drawing" is left out and the host opens a new document.
                // Otherwise the arguments look like ["--drawing", "site.dwg.txt", Plugin, call1,
                // …], with the plugin ahead of the calls.
                var args = (drawing == null ? new string[0] : new[] { "--drawing", drawing }).Concat(new[] { Plugin }).Concat(calls).ToArray();
                // Only the console output is used here; the FILEDIA test passes true instead to
                // read the saved drawing.
                return HostRun.Run(args, input, false).output;
            }
            finally
            {
                // Restoring in finally keeps a failing host call from leaving other tests in the
                // work folder.
                Environment.CurrentDirectory = old;
            }
        }

        /// <summary>
        /// Reads a whole gzip file as text; disposing the StreamReader also closes the GZipStream
        /// and the file under it.
        /// </summary>
        static string Gunzip(string path)
        {
            using (var r = new StreamReader(new GZipStream(File.OpenRead(path), CompressionMode.Decompress)))
                return r.ReadToEnd();
        }

        /// <summary>
        /// One newline-terminated copy of the index path per prompt; for example, Times(2) gives
        /// "&lt;work&gt;/index.json\n&lt;work&gt;/index.json\n".
        /// </summary>
        string Times(int n) => string.Concat(Enumerable.Repeat(Index + "\n", n));

        /// <summary>A whole job: prepare, index, the graphics of the drawing (its RUNDWF2F2D is 1), the end.</summary>
        string Job()
        {
            // The LISP form passes the index path as an argument. Three copies of the path are
            // queued as input for the job's prompts.
            return Run("site.dwg.txt", Times(3), "PREPAREFORPROPERTYEXTRACTION", "INDEXEXTRACTOR", "(dwf2f2ddwgauto \"" + Index + "\")", "EXTRACTOREND");
        }

        [Fact]
        public void IndexExtractor_WritesTheItemAndElementPropertiesToThePropertyDatabase()
        {
            // One index answer for PREPAREFORPROPERTYEXTRACTION and one for INDEXEXTRACTOR.
            string output = Run("site.dwg.txt", Times(2), "PREPAREFORPROPERTYEXTRACTION", "INDEXEXTRACTOR");

            Assert.Contains("Indexing completed successfully.", output);
            // The property database is gzipped JSON, so it is unpacked before the text checks.
            string db = Gunzip(Output("objects_props.json.gz"));
            Assert.Contains("\"file\":\"site.dwg.txt\"", db);
            Assert.Contains("\"Drawing/External References\":\"1\"", db);
            Assert.Contains("{\"id\":\"100\",\"name\":\"Line\",\"parent\":\"1F\",\"type\":\"acdbline\",\"properties\":{\"General/Layer\":\"Walls\"", db);
            // "Found At" is the absolute path of the survey copy in the work folder, which shows
            // that the relative xref path was resolved against it.
            Assert.Contains("\"type\":\"acdbblocktablerecord_xref\",\"properties\":{\"Xref/Path\":\"survey.dwg.txt\",\"Xref/Found At\":\"" + Path.Combine(work, "survey.dwg.txt") + "\"", db);
            // Without ACPLATFORM set, no separate element file is written.
            Assert.False(File.Exists(Output("elements.json")));

            // In a build environment (ACPLATFORM set) the item and element properties also go to item.json and elements.json.
            Environment.SetEnvironmentVariable("ACPLATFORM", "1");
            // The environment variable is process-wide, so it is cleared in finally even if the
            // run fails.
            try
            {
                // A second index run over the same index path, this time with ACPLATFORM set.
                Run("site.dwg.txt", Index + "\n", "INDEXEXTRACTOR");
            }
            finally
            {
                Environment.SetEnvironmentVariable("ACPLATFORM", null);
            }
            Assert.Contains("\"name\":\"site.dwg.txt\"", File.ReadAllText(Output("item.json")));
            Assert.Contains("\"elementId\":\"100\"", File.ReadAllText(Output("elements.json")));
        }

        [Fact]
        public void IndexExtractor_RefusesAMissingDrawingOrOutputFolder()
        {
            // With no drawing, the host's new document is Drawing1.dwg in the work folder, which
            // does not exist, so the options are rejected.
            string output = Run(null, Index + "\n", "INDEXEXTRACTOR");
            Assert.Contains("Missing MainInputFilePath: " + Path.Combine(work, "Drawing1.dwg"), output);
            Assert.Contains("Invalid options.", output);

            // An index path inside a folder that does not exist is refused before anything is
            // written, so no output folder appears.
            output = Run("site.dwg.txt", Path.Combine(work, "none", "index.json") + "\n", "INDEXEXTRACTOR");
            Assert.Contains("Missing working folder", output);
            Assert.False(Directory.Exists(Path.Combine(work, "output")));
        }

        [Fact]
        public void ExtractorEnd_DescribesTheGraphicsThePropertyDatabaseAndTheXrefs()
        {
            string output = Job();

            Assert.Contains("ExtractorEnd returned 0", output);
            string bubble = File.ReadAllText(Output("bubble.json"));
            // Graphics URNs are written relative to a "$file$" prefix, with Model.f2d under
            // output.
            Assert.Contains("\"name\":\"Model\",\"children\":[{\"type\":\"resource\",\"role\":\"graphics\",\"mime\":\"application/autodesk-f2d\",\"urn\":\"$file$/output/Model.f2d\"}]", bubble);
            Assert.Contains("\"urn\":\"$file$/output/objects_props.json.gz\"", bubble);
            Assert.Contains("\"xrefs\":[{\"name\":\"Survey\",\"path\":\"survey.dwg.txt\",\"status\":\"Resolved\"}]", bubble);
            // Each line of the graphics file gives entity class, handle and layer: four
            // model-space entities, two lines and two block references.
            Assert.Equal(new[] { "AcDbLine 100 Walls", "AcDbLine 101 0", "AcDbBlockReference 102 0", "AcDbBlockReference 103 0" }, File.ReadAllLines(Output("Model.f2d")));
        }

        [Fact]
        public void Dwf2F2d_FollowsTheJobAndTheDrawingsVariable()
        {
            // The survey drawing has RUNDWF2F2D 0, so the command and its LISP form both decline
            // and no output folder is created.
            string output = Run("survey.dwg.txt", Index + "\n", "DWF2F2DDWGAUTO", "(dwf2f2ddwgauto \"" + Index + "\")");
            Assert.Contains("DWF2F2D: the conversion is not on for this job", output);
            Assert.Contains("DWF2F2DDWGAUTO: Enabled=0 IsRunning=0 Rundwf2f2d=0", output);
            Assert.False(Directory.Exists(Path.Combine(work, "output")));

            // Three LISP calls with no prompt answers: one with the index and an existing drawing,
            // one with no arguments and one with a drawing that does not exist.
            output = Run("site.dwg.txt", "", "(dwf2f2ddwg \"" + Index + "\" \"" + Path.Combine(work, "survey.dwg.txt") + "\")", "(dwf2f2ddwg)",
                "(dwf2f2ddwg \"" + Index + "\" \"" + Path.Combine(work, "none.dwg") + "\")");
            // The call with valid arguments writes the Layout1 graphics: a single line entity,
            // handle 101, on layer 0.
            Assert.Equal(new[] { "AcDbLine 101 0" }, File.ReadAllLines(Output("Layout1.f2d")));
            Assert.Contains("; error: too few arguments, expected 1", output);
            Assert.Contains("failed-gettypedvaluesfromresultbuffers-1", output);
            Assert.Contains("failed-rundwftof2dconverterdwg", output);
        }

        [Fact]
        public void CreateBubblePackage_CopiesThePackageAndRewritesItsPaths()
        {
            Job();
            // A file outside the package, named later as a custom file to include.
            File.WriteAllText(Path.Combine(work, "notes.txt"), "notes");
            string result = Path.Combine(work, "Result");

            // In order, the answers are: the source folder, the result folder, Enter, the notes
            // file, and Enter again.
            string output = Run("site.dwg.txt", Path.Combine(work, "output") + "\n" + result + "\n\n" + Path.Combine(work, "notes.txt") + "\n\n", "CREATEBUBBLEPACKAGE");

            Assert.Contains("files are copied to result folder", output);
            string bubble = File.ReadAllText(Path.Combine(result, "bubble.json"));
            // The URNs are rewritten from "$file$/output/…" to the result folder's name.
            Assert.Contains("\"urn\":\"$file$/Result/Model.f2d\"", bubble);
            Assert.Contains("\"urn\":\"$file$/Result/objects_props.json.gz\"", bubble);
            Assert.True(File.Exists(Path.Combine(result, "Model.f2d")));
            // Custom files are copied into a "custom" subfolder of the result.
            Assert.Equal("notes", File.ReadAllText(Path.Combine(result, "custom", "notes.txt")));

            // A source folder that does not exist is refused at the first prompt.
            output = Run("site.dwg.txt", Path.Combine(work, "none") + "\n", "CREATEBUBBLEPACKAGE");
            Assert.Contains("Invalid folder path. The folder does not exist.", output);
        }

        [Fact]
        public void CreateBubblePackage_TakesTheShownResultFolderOnEnter()
        {
            Job();

            // Enter at the result folder's prompt: the Result folder beside the source folder.
            string output = Run("site.dwg.txt", Path.Combine(work, "output") + "\n\n\n\n", "CREATEBUBBLEPACKAGE");

            Assert.Contains("files are copied to result folder", output);
            Assert.True(File.Exists(Path.Combine(work, "Result", "bubble.json")));
        }

        [Fact]
        public void CreateSimpleSharePackage_ZipsTheFolder()
        {
            Job();
            string package = Path.Combine(work, "share.zip");

            // Answers: the folder to pack, then the zip file's path.
            string output = Run("site.dwg.txt", Path.Combine(work, "output") + "\n" + package + "\n", "CREATESIMPLESHAREPACKAGE");

            Assert.Contains("CreateSimpleSharePackage: Result=0", output);
            // Ordinal ordering puts "Model.f2d" before "bubble.json", because upper-case 'M' sorts
            // ahead of lower-case 'b'.
            using (ZipArchive zip = ZipFile.OpenRead(package))
                Assert.Equal(new[] { "Model.f2d", "bubble.json", "objects_props.json.gz" }, zip.Entries.Select(e => e.FullName).OrderBy(n => n, StringComparer.Ordinal));
        }

        [Fact]
        public void XrefBubble_AddsTheXrefsToTheInitialBubbleOnly()
        {
            // The first XREFBUBBLE runs before any bubble exists and fails with 2; the second runs
            // after INITIALBUBBLE. Each of the three commands takes one index answer.
            string output = Run("site.dwg.txt", Times(3), "XREFBUBBLE", "INITIALBUBBLE", "XREFBUBBLE");

            Assert.Contains("ERROR: CreateXrefBubble returned 2", output);
            string bubble = File.ReadAllText(Output("bubble.json"));
            // The initial bubble has an empty Model geometry node and stays "pending"; the xref
            // list is added to it.
            Assert.Contains("{\"type\":\"geometry\",\"role\":\"2d\",\"name\":\"Model\",\"children\":[]}", bubble);
            Assert.Contains("\"status\":\"pending\",\"xrefs\":[{\"name\":\"Survey\",\"path\":\"survey.dwg.txt\",\"status\":\"Resolved\"}]", bubble);
        }

        [Fact]
        public void DwgExtractor_RunsTheJobsStepsInTheHost()
        {
            // A single index answer drives the whole job, which ends with a bubble marked success
            // and the property database in place.
            string output = Run("site.dwg.txt", Index + "\n", "DWGEXTRACTOR");

            Assert.Contains("RunExtractor(\"" + Index + "\") returned 0.", output);
            Assert.Contains("\"status\":\"success\"", File.ReadAllText(Output("bubble.json")));
            Assert.True(File.Exists(Output("objects_props.json.gz")));
        }

        [Fact]
        public void DwgExtractorScripted_SendsItsScriptToTheHost()
        {
            // The scripted form writes dwgextractor.scr in the current folder and sends it to the
            // host with _SCRIPT.
            string output = Run("site.dwg.txt", Index + "\n", "DWGEXTRACTORSCRIPTED");

            string script = Path.Combine(work, "dwgextractor.scr");
            Assert.Contains("Command: _SCRIPT " + script, output);
            // Even-numbered lines (0, 2, 4, 6) are the four command names in job order; the lines
            // between them are not checked.
            Assert.Equal(new[] { "PREPAREFORPROPERTYEXTRACTION", "INDEXEXTRACTOR", "DWF2F2DDWGAUTO", "EXTRACTOREND" }, File.ReadAllLines(script).Where((l, i) => i % 2 == 0));
        }

        [Fact]
        public void DwgExtractorScripted_RestoresFiledia()
        {
            // The same folder switch as Run, done by hand because this test needs the saved
            // drawing rather than the output.
            string old = Environment.CurrentDirectory;
            Environment.CurrentDirectory = work;
            try
            {
                // FILEDIA is 1 by default; the command turns it off while it sends the script, then back on.
                string drawing = HostRun.Run(new[] { "--drawing", "site.dwg.txt", Plugin, "DWGEXTRACTORSCRIPTED" }, Index + "\n", true).drawing;
                // The saved drawing records FILEDIA back at 1 once the script has been sent.
                Assert.Contains("SYSVAR FILEDIA 1", drawing);
            }
            finally
            {
                Environment.CurrentDirectory = old;
            }
        }

        [Fact]
        public void CollectF2dMetadata_ListsTheGraphicsFiles()
        {
            Job();

            // One call on the job's output folder and one on a folder that does not exist.
            string output = Run("site.dwg.txt", "", "(collectf2dmetadata \"" + Path.Combine(work, "output") + "\")", "(collectf2dmetadata \"" + Path.Combine(work, "none") + "\")");

            // The entity count of 4 matches the four lines of Model.f2d.
            Assert.Equal("{\"graphics\":[{\"name\":\"Model.f2d\",\"entities\":4}]}", Gunzip(Output("metadata.json.gz")));
            // The manifest includes metadata.json.gz itself and sorts without regard to case:
            // bubble, metadata, Model, objects.
            Assert.Equal("{\"files\":[\"bubble.json\",\"metadata.json.gz\",\"Model.f2d\",\"objects_props.json.gz\"]}", Gunzip(Output("manifest.json.gz")));
            Assert.Contains("ERROR: collectf2dmetadata: no folder", output);
        }
    }
}
