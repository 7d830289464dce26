// Stand-in for the CAD system's drawing-indexing runtime: the services of an indexing job over the
// stand-in's drawings. A job's files go into its output folder (see WorkerParams):
//   objects_props.json.gz   the property database (SerializeToPropertyDb), gzipped JSON
//   <layout>.f2d            the 2D graphics of each layout (the DWF to F2D conversion), one line an
//                           entity: <class> <handle> <layer>
//   metadata.json.gz, manifest.json.gz   what CollectF2dMetadataFunction found in the folder
//   bubble.json             the package's description: each layout with its graphics, the property
//                           database and the external references ("urn": $file$/<folder>/<file>)
// A share package is a zip file of a folder.
using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Web.Script.Serialization;
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.DwgIndx
{
    public static class Utils
    {
        private const string Bubble = "bubble.json";
        private const string PropertyDb = "objects_props.json.gz";
        private static string job;
        private static bool viewAndLayerStateDataSaved;

        public static bool IsAutoCAD() => true;

        public static bool IsCoreConsole() => false;

        public static string GetExecutablePath() => AppDomain.CurrentDomain.BaseDirectory;

        public static string GetVersionString() => "CadHost " + typeof(Utils).Assembly.GetName().Version;

        /// <summary>The properties go to the property database of every job.</summary>
        public static bool ShareProperties() => true;

        public static void DisplayString(string text) => WorkerMessenger.Write(text.Trim('\n'));

        public static void InitializeJobData(string paramFile, string drawing) => job = paramFile + "|" + drawing;

        public static void ResetJobData() => job = null;

        public static void setViewAndLayerStateDataSaved(bool saved) => viewAndLayerStateDataSaved = saved;

        /// <summary>Makes the job's output folder and removes a property database that an earlier run left.</summary>
        public static uint PrepareForPropertyExtraction(string paramFile, string drawing)
        {
            var wp = new WorkerParams(paramFile, drawing);
            Directory.CreateDirectory(wp.OutputFolderPath);
            foreach (string old in Directory.GetFiles(wp.OutputFolderPath, "objects_*.json.gz"))
                File.Delete(old);
            WorkerMessenger.Write("PrepareForPropertyExtraction: " + wp.OutputFolderPath);
            return 0;
        }

        /// <summary>Writes the property database of the drawing: its file properties and its objects.</summary>
        public static void SerializeToPropertyDb(string paramFile, string drawing, FileData fileData, DeepIndexObjectData[] objects)
        {
            if (job == null)
                throw new InvalidOperationException("No indexing job: InitializeJobData was not called.");
            var wp = new WorkerParams(paramFile, drawing);
            Directory.CreateDirectory(wp.OutputFolderPath);
            var db = new Dictionary<string, object>
            {
                ["file"] = Path.GetFileName(fileData.Path),
                ["properties"] = Values(fileData.Properties),
                ["objects"] = objects.Select(o => new Dictionary<string, object>
                {
                    ["id"] = o.Id, ["name"] = o.Name, ["parent"] = o.ParentId, ["type"] = o.ObjectTypeSystemName, ["properties"] = Values(o.Properties),
                }).ToList(),
            };
            WriteGzip(Path.Combine(wp.OutputFolderPath, PropertyDb), new JavaScriptSerializer().Serialize(db));
            WorkerMessenger.Write("SerializeToPropertyDb: " + (objects.Length + 1) + " items");
        }

        private static Dictionary<string, string> Values(Property[] properties)
        {
            var values = new Dictionary<string, string>();
            foreach (Property p in properties.Where(p => p != null))
                values[p.Category + "/" + p.DisplayName] = Convert.ToString(p.Value, System.Globalization.CultureInfo.InvariantCulture);
            return values;
        }

        private static void WriteGzip(string path, string text)
        {
            using (var gz = new GZipStream(File.Create(path), CompressionMode.Compress))
            using (var w = new StreamWriter(gz))
                w.Write(text);
        }

        /// <summary>Marks the drawing as one that could not be indexed.</summary>
        public static void BuildMetadataInvalidFile(string drawing, string paramFile)
        {
            var wp = new WorkerParams(paramFile, drawing);
            Directory.CreateDirectory(wp.OutputFolderPath);
            WriteBubble(wp, new Dictionary<string, object> { ["type"] = "design", ["name"] = Path.GetFileName(drawing), ["status"] = "failed" });
        }

        /// <summary>The end of a job: the package's bubble.json. 0, or 1 when it could not be built.</summary>
        public static uint ExtractorEnd(WorkerParams workerParams)
        {
            return BuildMetadata(workerParams.MainInputFilePath, workerParams.ParamFilePath, true, out _) ? 0u : 1u;
        }

        /// <summary>Writes bubble.json for the drawing into the job's output folder and gives the files
        /// that it names; without keepFolder the folder's other files are removed.</summary>
        public static bool BuildMetadata(string drawing, string paramFile, bool keepFolder, out List<string> translatedFiles)
        {
            var files = translatedFiles = new List<string>();
            var wp = new WorkerParams(paramFile, drawing);
            if (!File.Exists(wp.MainInputFilePath) || !Directory.Exists(wp.OutputFolderPath))
            {
                WorkerMessenger.Write("ERROR: BuildMetadata: no drawing " + wp.MainInputFilePath + " or no output folder " + wp.OutputFolderPath);
                return false;
            }
            Database db = Database.Read(wp.MainInputFilePath);
            Dictionary<string, object> bubble = Design(db, wp, true, files);
            bubble["xrefs"] = Xrefs(db);
            bubble["status"] = "success";
            WriteBubble(wp, bubble);
            if (!keepFolder)
                foreach (string file in Directory.GetFiles(wp.OutputFolderPath).Where(f => Path.GetFileName(f) != Bubble && !files.Contains(f)))
                    File.Delete(file);
            return true;
        }

        /// <summary>bubble.json of a drawing that is not converted yet: its layouts, without files.</summary>
        public static uint CreateInitialBubble(Database database, string paramFile)
        {
            var wp = new WorkerParams(paramFile, database.Filename);
            Directory.CreateDirectory(wp.OutputFolderPath);
            Dictionary<string, object> bubble = Design(database, wp, false, new List<string>());
            bubble["status"] = "pending";
            WriteBubble(wp, bubble);
            return 0;
        }

        /// <summary>Adds the drawing's external references to bubble.json; 2 when there is no bubble.json yet.</summary>
        public static uint CreateXrefBubble(Database database, string paramFile)
        {
            var wp = new WorkerParams(paramFile, database.Filename);
            string path = Path.Combine(wp.OutputFolderPath, Bubble);
            if (!File.Exists(path))
            {
                WorkerMessenger.Write("ERROR: CreateXrefBubble: no " + path + " (run INITIALBUBBLE first)");
                return 2;
            }
            var bubble = (Dictionary<string, object>)new JavaScriptSerializer().DeserializeObject(File.ReadAllText(path));
            bubble["xrefs"] = Xrefs(database);
            WriteBubble(wp, bubble);
            return 0;
        }

        private static Dictionary<string, object> Design(Database db, WorkerParams wp, bool withFiles, List<string> files)
        {
            string folder = Path.GetFileName(wp.OutputFolderPath.TrimEnd(Path.DirectorySeparatorChar));
            var children = new List<object>();
            foreach (Layout layout in db.Objects.OfType<Layout>())
            {
                var resources = new List<object>();
                string f2d = Path.Combine(wp.OutputFolderPath, layout.LayoutName + ".f2d");
                if (withFiles && File.Exists(f2d))
                {
                    resources.Add(new Dictionary<string, object> { ["type"] = "resource", ["role"] = "graphics", ["mime"] = "application/autodesk-f2d", ["urn"] = "$file$/" + folder + "/" + Path.GetFileName(f2d) });
                    files.Add(f2d);
                }
                children.Add(new Dictionary<string, object> { ["type"] = "geometry", ["role"] = "2d", ["name"] = layout.LayoutName, ["children"] = resources });
            }
            string propertyDb = Path.Combine(wp.OutputFolderPath, PropertyDb);
            if (withFiles && File.Exists(propertyDb))
            {
                children.Add(new Dictionary<string, object> { ["type"] = "resource", ["role"] = "propertydb", ["urn"] = "$file$/" + folder + "/" + PropertyDb });
                files.Add(propertyDb);
            }
            return new Dictionary<string, object> { ["type"] = "design", ["name"] = Path.GetFileName(db.Filename), ["children"] = children };
        }

        private static List<object> Xrefs(Database db)
        {
            var xrefs = new List<object>();
            foreach (ObjectId id in (BlockTable)db.GetObject(db.BlockTableId))
                if (db.GetObject(id) is BlockTableRecord b && b.IsFromExternalReference && !b.IsErased)
                    xrefs.Add(new Dictionary<string, object> { ["name"] = b.Name, ["path"] = b.PathName, ["status"] = b.XrefStatus.ToString() });
            return xrefs;
        }

        private static void WriteBubble(WorkerParams wp, Dictionary<string, object> bubble)
        {
            File.WriteAllText(Path.Combine(wp.OutputFolderPath, Bubble), new JavaScriptSerializer().Serialize(bubble));
        }

        /// <summary>The 2D graphics of each layout that holds entities (besides its own paper space view), into the folder.</summary>
        private static int WriteGraphics(Database db, string folder)
        {
            Directory.CreateDirectory(folder);
            int written = 0;
            foreach (Layout layout in db.Objects.OfType<Layout>())
            {
                var space = (BlockTableRecord)db.GetObject(layout.BlockTableRecordId);
                var lines = space.Select(db.GetObject).OfType<Entity>().Where(e => !e.IsErased && !(e is Viewport v && v.Number == 1))
                    .Select(e => e.GetRXClass().Name + " " + e.Handle + " " + e.Layer).ToList();
                if (lines.Count == 0)
                    continue;
                File.WriteAllLines(Path.Combine(folder, layout.LayoutName + ".f2d"), lines);
                written++;
            }
            return written;
        }

        /// <summary>Converts the open drawing's graphics when the job runs the conversion (isRunning).</summary>
        public static uint DWFToF2DAutoCommandGuts(WorkerParams workerParams, Database database, bool isRunning)
        {
            if (!isRunning)
            {
                WorkerMessenger.Write("DWF2F2D: the conversion is not on for this job");
                return 0;
            }
            WorkerMessenger.Write("DWF2F2D: " + WriteGraphics(database, workerParams.OutputFolderPath) + " layouts converted");
            return 0;
        }

        /// <summary>Converts the graphics of the job's drawing file; false when it can't be read.</summary>
        public static bool RunDWFToF2DConverterDwg(WorkerMessenger messenger, WorkerParams workerParams)
        {
            Database db;
            try
            {
                db = Database.Read(workerParams.MainInputFilePath);
            }
            catch (Exception ex) when (ex is IOException || ex is FormatException)
            {
                messenger.LogError("DWF2F2D: " + ex.Message);
                return false;
            }
            messenger.LogMessage("DWF2F2D: " + WriteGraphics(db, workerParams.OutputFolderPath) + " layouts converted");
            return true;
        }

        /// <summary>The worker's run outside the host: converts the graphics. 0, or INTERNAL_ERROR.</summary>
        public static int PublishGraphicsAndExtractProperties(WorkerParams workerParams, uint maxSeconds, bool debugging)
        {
            using (var messenger = new WorkerMessenger())
                return RunDWFToF2DConverterDwg(messenger, workerParams) ? (int)IndexErrorCodes.SUCCESS : (int)IndexErrorCodes.INTERNAL_ERROR;
        }

        /// <summary>A true/false drawing variable kept in a named dictionary; false when the drawing has none.</summary>
        public static bool GetSimpleDwgVarBool(ref bool value, Database database, string dictionaryName, string key)
        {
            if (database == null || !database.DwgVars.TryGetValue(dictionaryName + "/" + key, out string text))
                return false;
            value = text == "1" || text.Equals("true", StringComparison.OrdinalIgnoreCase);
            return true;
        }

        /// <summary>Lists the graphics files of the folder (metadata.json.gz) and all its files (manifest.json.gz).</summary>
        public static void CollectF2dMetadataFunction(string folder)
        {
            if (!Directory.Exists(folder))
            {
                WorkerMessenger.Write("ERROR: collectf2dmetadata: no folder " + folder);
                return;
            }
            var graphics = Directory.GetFiles(folder, "*.f2d").OrderBy(f => f)
                .Select(f => new Dictionary<string, object> { ["name"] = Path.GetFileName(f), ["entities"] = File.ReadAllLines(f).Length }).ToList();
            WriteGzip(Path.Combine(folder, "metadata.json.gz"), new JavaScriptSerializer().Serialize(new Dictionary<string, object> { ["graphics"] = graphics }));
            var files = Directory.GetFiles(folder).Select(Path.GetFileName).Where(n => n != "manifest.json.gz").OrderBy(n => n).ToList();
            WriteGzip(Path.Combine(folder, "manifest.json.gz"), new JavaScriptSerializer().Serialize(new Dictionary<string, object> { ["files"] = files }));
            WorkerMessenger.Write("collectf2dmetadata: " + graphics.Count + " graphics files in " + folder);
        }

        /// <summary>A zip file of the folder; 0, 1 when the folder isn't there, 2 when the file can't be written.</summary>
        public static uint CreateSimpleSharePackage(string inputFolder, string packageFile)
        {
            if (!Directory.Exists(inputFolder))
                return 1;
            try
            {
                if (File.Exists(packageFile))
                    File.Delete(packageFile);
                ZipFile.CreateFromDirectory(inputFolder, packageFile);
                return 0;
            }
            catch (Exception ex) when (ex is IOException || ex is UnauthorizedAccessException)
            {
                WorkerMessenger.Write("ERROR: CreateSimpleSharePackage: " + ex.Message);
                return 2;
            }
        }
    }
}
