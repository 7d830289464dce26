/*
 * Copies a translated drawing's viewable package from SourceFolder to TargetFolder and rewrites
 * its bubble.json manifest on the way. Build first has Utils.BuildMetadata write index.json next
 * to the source folder, then reads bubble.json from SourceFolder. It walks the parsed manifest
 * recursively so that each "urn" value both copies the file it points at and has its folder
 * segment renamed from the source name to the target name. It then copies the custom files and any
 * loose data files matched by wildcards, and writes the rewritten manifest into TargetFolder.
 * Count grows by one per copied file and once for the manifest, and is never reset.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using Autodesk.AutoCAD.DwgIndx;

namespace DwgIndxCoreMgd {
    public class BubbleBuilder {
        /// <summary>
        /// Manifest file name, read from SourceFolder and written back under the same name into
        /// TargetFolder.
        /// </summary>
        private const string BUBBLE = "bubble.json";
        // Assuming that DOUT is called
        // from the source folder
        public string SourceFolder { get; set; }
        // Assuming that DOUT is called
        // from the target folder
        public string TargetFolder { get; set; }
        // Path to drawing to complement
        // properties database for
        public string DrawingPath { get; set; }
        // Files built by AutoCAD (The default .dwf)
        private List<string> TranslatedFiles { get; set; }
        // Custom files
        public List<string> CustomFiles { get; set; }
        // Number of files processed
        public int Count { get; private set; }
        /// <summary>
        /// Parsed bubble.json tree, edited in place by ProcessDictionary before Build serializes
        /// it; its nested values are Dictionary&lt;string, object&gt;, ArrayList, string, long,
        /// double, bool or null.
        /// </summary>
        private Dictionary<string, object> Manifest { get; set; }
        /// <summary>
        /// Returns false without copying or writing anything when metadata building fails or
        /// bubble.json is absent afterwards; file system exceptions are not caught here.
        /// </summary>
        public bool Build() {
            var doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
            // The manifest is expected directly inside SourceFolder, while index.json goes into
            // its parent: for SourceFolder C:\out\src these are C:\out\src\bubble.json and
            // C:\out\index.json.
            var bubblePath = System.IO.Path.Combine(SourceFolder, BUBBLE);
            // Create path for bubble.json file
            doc.Editor.WriteMessage($"\nGenerate bubble.json in: {SourceFolder}\n");
            // Create path for index.json file
            var indexPath = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(SourceFolder), "index.json");
            // Make sure we've got a valid drawing path
            if (string.IsNullOrEmpty(DrawingPath)) {
                // With no explicit drawing, the active document's Name is used as the drawing
                // path.
                DrawingPath = doc.Name;
            }
            List<string> lstTranslatedFiles = null;
            // Invoke the build metadata method passing the index file path
            // "True" indicates that we don't want to clean the folder this
            // time, "False" would clear the folder which is not needed
            if (!Utils.BuildMetadata(DrawingPath, indexPath, true, out lstTranslatedFiles)) {
                doc.Editor.WriteMessage("\nFailed to build bubble.json.\n");
                return false;
            }
            // A successful BuildMetadata call is not enough on its own; without the manifest there
            // is nothing to rewrite, so Build stops here.
            if (!System.IO.File.Exists(bubblePath)) {
                doc.Editor.WriteMessage("\nBubble.json not found.\n");
                return false;
            }
            // The translated file list is kept only once both checks above have passed.
            TranslatedFiles = lstTranslatedFiles;
            string bubbleJson = System.IO.File.ReadAllText(bubblePath);
            // Values are read as the types that ProcessDictionary walks (see ManifestValueConverter).
            Manifest = System.Text.Json.JsonSerializer.Deserialize<Dictionary<string, object>>(bubbleJson,
                new System.Text.Json.JsonSerializerOptions { Converters = { new ManifestValueConverter() } });
            // The urn rewrite must run before the manifest is serialized below, because it
            // replaces string values inside Manifest; the copy steps that follow do not touch
            // Manifest.
            ProcessBubleDescribedFiles();
            ProcessCustomFiles();
            // Add additional files if part of declared folder(s)
            AddAdditionalFiles();

            // File.WriteAllText does not create folders, so TargetFolder must already exist by
            // this point.
            string bubbleTargetPath = System.IO.Path.Combine(TargetFolder, BUBBLE);

            // Serialized with default options, so each object value is written by its runtime type
            // (ArrayList as a JSON array, nested dictionaries as objects) and the output is not
            // indented.
            string jsonString = System.Text.Json.JsonSerializer.Serialize(Manifest);
            System.IO.File.WriteAllText(bubbleTargetPath, jsonString, System.Text.Encoding.UTF8);
            // The written manifest itself counts as one processed file.
            Count++;
            return true;
        }
        bool ProcessTranslatedFiles() {
            if (null == TranslatedFiles) {
                return false;
            }
            foreach (string file in TranslatedFiles) {
                if (!System.IO.File.Exists(file)) {
                    var doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
                    doc.Editor.WriteMessage("\nCould not find file {0}.\n", file);
                    continue;
                }
                string targetFile = System.IO.Path.Combine(TargetFolder, System.IO.Path.GetFileName(file));
                if (!System.IO.File.Exists(targetFile)) {
                    System.IO.File.Copy(file, targetFile);
                    Count++;
                }
            }
            return true;
        }
        /// <summary>
        /// Copies each custom file into TargetFolder\custom under its own file name, creating that
        /// folder if needed. A target that already exists is left untouched and not counted, so of
        /// two custom files with the same name only the first is copied. Returns false only when
        /// there is nothing to copy.
        /// </summary>
        bool ProcessCustomFiles() {
            if (null == CustomFiles || (0 >= CustomFiles.Count)) {
                return false;
            }
            string targetFolder = System.IO.Path.Combine(TargetFolder, "custom");
            if (!System.IO.Directory.Exists(targetFolder)) {
                System.IO.Directory.CreateDirectory(targetFolder);
            }
            foreach (string file in CustomFiles) {
                string targetFile = System.IO.Path.Combine(targetFolder, System.IO.Path.GetFileName(file));
                if (!System.IO.File.Exists(targetFile)) {
                    System.IO.File.Copy(file, targetFile);
                    Count++;
                }
            }
            return true;
        }
        /// <summary>
        /// Starts the recursive urn rewrite at the manifest root.
        /// </summary>
        bool ProcessBubleDescribedFiles() {
            return ProcessDictionary(Manifest);
        }
        /// <summary>
        /// Walks nested objects and arrays. A string stored directly under a key, or as an element
        /// of an array under that key, is handed to ProcessSingleElement with that key and written
        /// back when it reports a change. Numbers, booleans and nulls are passed over.
        /// </summary>
        bool ProcessDictionary(Dictionary<string, object> dict) {
            bool rc = false;
            for (int i = 0; i < dict.Count; i++) {
                var key = dict.Keys.ElementAt(i);
                var value = dict[key];
                if (value is Dictionary<string, object> dictNested) {
                    ProcessDictionary(dictNested);
                    continue;
                } else if (value is System.Collections.ArrayList arrList) {
                    for (int j = 0; j < arrList.Count; j++) {
                        var item = arrList[j];
                        if (item is string str) {
                            if (ProcessSingleElement(key, ref str)) {
                                arrList[j] = str;
                            }
                        } else if (item is Dictionary<string, object> dicti) {
                            ProcessDictionary(dicti);
                        }
                    }
                } else if (value is string val) {
                    if (ProcessSingleElement(key, ref val)) {
                        dict[key] = val;
                    }
                }
            }
            return rc;
        }
        /// <summary>
        /// Only "urn" keys are handled, and any urn returns true even when its file is missing.
        /// Example: with SourceFolder C:\out\src and TargetFolder D:\pub\tgt, the value
        /// "$file$/src/0/0.svf" resolves to C:\out\src\0\0.svf. If that file exists it is copied to
        /// D:\pub\tgt\0\0.svf, and the value becomes "$file$/tgt/0/0.svf".
        /// </summary>
        bool ProcessSingleElement(string key, ref string value) {
            if (key != "urn") {
                return false;
            }
            string source = System.IO.Path.GetFileName(SourceFolder);
            string target = System.IO.Path.GetFileName(TargetFolder);
            string srcValue = value;
            // Slashes are normalized to backslashes so the "$file$\" prefix strips consistently
            // and the result combines as a Windows path; the returned value keeps its original
            // slashes.
            srcValue = srcValue.Replace('/', '\\');
            string path = srcValue.Replace("$file$\\", "");
            path = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(SourceFolder), path);
            if (System.IO.File.Exists(path)) {
                string targetData = srcValue.Replace("$file$\\" + source + "\\", "");
                targetData = System.IO.Path.Combine(TargetFolder, targetData);
                var targetFolder = System.IO.Path.GetDirectoryName(targetData);
                if (!System.IO.Directory.Exists(targetFolder)) {
                    System.IO.Directory.CreateDirectory(targetFolder);
                }
                // An existing target is never overwritten, so several urns pointing at the same
                // file copy and count it only once.
                if (!System.IO.File.Exists(targetData)) {
                    System.IO.File.Copy(path, targetData);
                    Count++;
                }
            }
            // Only the forward-slash form "$file$/<source>" is renamed; a urn written with
            // backslashes keeps its old folder name.
            value = value.Replace("$file$/" + source, "$file$/" + target);
            return true;
        }
        /// <summary>
        /// Reads a JSON value as Dictionary (object), ArrayList (array), string, long or double, bool or null.
        /// </summary>
        private class ManifestValueConverter : System.Text.Json.Serialization.JsonConverter<object> {
            /// <summary>
            /// Objects are handed back to the serializer with the same options, so their values
            /// pass through this converter again. Numbers become long when they fit, otherwise
            /// double: 3 gives long 3, 2.5 gives double 2.5.
            /// </summary>
            public override object Read(ref System.Text.Json.Utf8JsonReader reader, Type typeToConvert, System.Text.Json.JsonSerializerOptions options) {
                switch (reader.TokenType) {
                    case System.Text.Json.JsonTokenType.StartObject:
                        return System.Text.Json.JsonSerializer.Deserialize<Dictionary<string, object>>(ref reader, options);
                    case System.Text.Json.JsonTokenType.StartArray:
                        var list = new System.Collections.ArrayList();
                        // Each Read call advances to the next element's first token; a nested
                        // object or array returns with the reader on its closing token, so the
                        // following Read moves past it.
                        while (reader.Read() && reader.TokenType != System.Text.Json.JsonTokenType.EndArray) {
                            list.Add(Read(ref reader, typeof(object), options));
                        }
                        return list;
                    case System.Text.Json.JsonTokenType.String:
                        return reader.GetString();
                    case System.Text.Json.JsonTokenType.Number:
                        return reader.TryGetInt64(out long l) ? (object)l : reader.GetDouble();
                    case System.Text.Json.JsonTokenType.True:
                    case System.Text.Json.JsonTokenType.False:
                        return reader.GetBoolean();
                    // Null tokens, and any other token kind, become null.
                    default:
                        return null;
                }
            }
            /// <summary>
            /// The runtime type is passed without the options, so serialization goes to that type's
            /// own handling rather than back into this converter; a null value would throw at
            /// GetType.
            /// </summary>
            public override void Write(System.Text.Json.Utf8JsonWriter writer, object value, System.Text.Json.JsonSerializerOptions options) {
                System.Text.Json.JsonSerializer.Serialize(writer, value, value.GetType());
            }
        }
        /// <summary>
        /// Add additional files, not declared in "bubble.json" if any.
        /// </summary>
        /// <returns></returns>
        bool AddAdditionalFiles() {
            // The first pass copies these patterns from the top level of SourceFolder only. The
            // second pass also descends into subfolders and rebuilds the same folder structure
            // under TargetFolder.
            List<string> filtersAlways = new List<string> { "*.pf", "*.bin", "*.gz", "*.pack" };
            Count += CopyFiles(filtersAlways, SourceFolder, TargetFolder);

            List<string> filtersCompressed = new List<string> { "manifest.json.gz", "metadata.json.gz", "objects_*.json.gz" };
            Count += CopyFiles(filtersCompressed, SourceFolder, TargetFolder, true);
            return true;
        }
        /// <summary>
        /// Copy one ore more file types from the folder to the next.
        /// </summary>
        /// <returns></returns>
        int CopyFiles(List<string> filters, string srcDir, string tgtDir, bool recurse = false) {
            var doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
            int count = 0;
            if (string.IsNullOrEmpty(srcDir) || string.IsNullOrEmpty(tgtDir)) {
                return count;
            }
            if (0 == string.Compare(srcDir, tgtDir, StringComparison.OrdinalIgnoreCase)) {
                doc.Editor.WriteMessage("\nSource folder and target folder are the same as \"" + srcDir + "\".\n");
                return count;
            }
            if (!System.IO.Directory.Exists(srcDir)) {
                doc.Editor.WriteMessage("\nSource folder \"" + srcDir + "\" does not exist.\n");
                return count;
            }
            var files = new List<string>();
            foreach (var filter in filters) {
                files.AddRange(System.IO.Directory.EnumerateFiles(srcDir, filter, System.IO.SearchOption.TopDirectoryOnly));
            }
            if (0 < files.Count) {
                if (!System.IO.Directory.Exists(tgtDir)) {
                    System.IO.Directory.CreateDirectory(tgtDir);
                }
                if (System.IO.Directory.Exists(tgtDir)) {
                    foreach (var src in files) {
                        string fileName = System.IO.Path.GetFileName(src);
                        string tgtFile = System.IO.Path.Combine(tgtDir, fileName);
                        System.IO.File.Copy(src, tgtFile, true);
                        count++;
                    }
                }
            }
            if (recurse) {
                var dirs = System.IO.Directory.EnumerateDirectories(srcDir, "*.*", System.IO.SearchOption.TopDirectoryOnly);
                foreach (var subDir in dirs) {
                    if (subDir == ".") {
                        continue;
                    }
                    if (subDir == "..") {
                        continue;
                    }
                    // Each subfolder is mirrored by its last name segment: srcDir C:\out\src with
                    // subfolder C:\out\src\0 maps to tgtDir\0.
                    string subDirName = System.IO.Path.GetFileName(subDir);
                    string srcSubDir = System.IO.Path.Combine(srcDir, subDirName);
                    string tgtSubDir = System.IO.Path.Combine(tgtDir, subDirName);
                    count += CopyFiles(filters, srcSubDir, tgtSubDir, recurse);
                }
            }
            return count;
        }
    }
}
