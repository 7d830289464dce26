// Stand-in for the CAD system: a data extraction template (.dxex): the drawing data extractor's
// settings and the wizard's. Its file is plain text, one record a line:
//   ; comment
//   EXTRACTFLAGS <flags>      the ExtractFlags names, comma separated
//   DISPLAYOPTIONS <options>  the wizard's DisplayOptions names, comma separated
//   FILE <path>               a drawing to read, relative to the template's folder where it lies there or below
//   TYPE <name>               a type selected in the wizard
//   PROPERTY <name>           a property selected in the wizard
//   COLUMN <type> <property>  a column selected for extraction
//   FOLDER, FOLDERFILE        a folder of drawings (see DxFolder)
//   CURRENTFILE <path>        the drawing that was open when the template was saved
//   SELECTED <handle>         an object of that drawing that the extraction is limited to
//   TYPEALIAS, PROPERTYALIAS <global name><tab><name>   the user's names; UNSELECTEDCATEGORY <name>
//   OUTPUT <name> <value>     an output setting (IDxOutputSettings' property by name)
//   RAGGREGATE, RSORT, RCOLUMN the refined report (see DxReport)
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace Autodesk.AutoCAD.DataExtraction
{
    public sealed class DxExtractionSettings : IDxExtractionSettings
    {
        public IDxDrawingDataExtractor DrawingDataExtractor { get; } = new DxDrawingDataExtractor();

        public WizardSettings WizardSettings { get; } = new WizardSettings();

        public IDxReport Report { get; set; }

        public IDxOutputSettings OutputSettings { get; set; } = new DxOutputSettings();

        /// <summary>The template's file ("" until it is read or saved).</summary>
        public string Filename { get; private set; } = "";

        public static string Extension()
        {
            return ".dxex";
        }

        /// <summary>The template that a legacy extraction table holds (its records).</summary>
        public static DxExtractionSettings FromTemplate(object template)
        {
            var settings = new DxExtractionSettings();
            string root = System.IO.Path.GetDirectoryName(Autodesk.AutoCAD.DatabaseServices.HostApplicationServices.WorkingDatabase.Filename);
            settings.Read((string[])template, string.IsNullOrEmpty(root) ? Environment.CurrentDirectory : root, "template");
            return settings;
        }

        /// <summary>Takes all the other settings (as a template of them would give them).</summary>
        public void CopyFrom(IDxExtractionSettings other)
        {
            var from = (DxExtractionSettings)other;
            string root = from.Filename.Length > 0 ? Path.GetDirectoryName(from.Filename) : Environment.CurrentDirectory;
            var copy = new DxExtractionSettings();
            copy.Read(from.Lines(root).ToArray(), root, from.Filename);
            DrawingDataExtractor.Settings.DrawingList = copy.DrawingDataExtractor.Settings.DrawingList;
            DrawingDataExtractor.Settings.ExtractFlags = copy.DrawingDataExtractor.Settings.ExtractFlags;
            DrawingDataExtractor.Settings.SelectedObjects = copy.DrawingDataExtractor.Settings.SelectedObjects;
            DrawingDataExtractor.Settings.Columns.Clear();
            DrawingDataExtractor.Settings.Columns.AddRange(copy.DrawingDataExtractor.Settings.Columns);
            WizardSettings.DisplayOptions = copy.WizardSettings.DisplayOptions;
            WizardSettings.SelectedTypeNames = copy.WizardSettings.SelectedTypeNames;
            WizardSettings.SelectedPropertyNames = copy.WizardSettings.SelectedPropertyNames;
            WizardSettings.TypeNameAlias = copy.WizardSettings.TypeNameAlias;
            WizardSettings.PropertyNameAlias = copy.WizardSettings.PropertyNameAlias;
            WizardSettings.UnselectedCategories = copy.WizardSettings.UnselectedCategories;
            Report = copy.Report;
            OutputSettings = copy.OutputSettings;
            Filename = from.Filename;
        }

        /// <summary>Writes the template to the stream (a file's from its start, over what it held).</summary>
        public void Save(Stream stream)
        {
            string name = (stream as FileStream)?.Name;
            if (name != null)
                Filename = Path.GetFullPath(name);
            stream.SetLength(0);
            using (var writer = new StreamWriter(stream, new System.Text.UTF8Encoding(false), 1024, true))
                foreach (string line in Lines(name == null ? Environment.CurrentDirectory : Path.GetDirectoryName(Filename)))
                    writer.WriteLine(line);
        }

        /// <summary>Reads a template that Save wrote; a record it doesn't know throws FormatException.
        /// The stand-in reads every template the same way, whatever the two options ask.</summary>
        public static DxExtractionSettings FromFile(string fileName, bool option1, bool option2)
        {
            var settings = new DxExtractionSettings { Filename = Path.GetFullPath(fileName) };
            settings.Read(File.ReadAllLines(fileName), Path.GetDirectoryName(Path.GetFullPath(fileName)), fileName);
            return settings;
        }

        private void Read(string[] lines, string root, string fileName)
        {
            var settings = this;
            DxExtractorSettings s = settings.DrawingDataExtractor.Settings;
            var report = new DxReport(null, null);
            DxFolder folder = null;
            foreach (string raw in lines)
            {
                string line = raw.Trim();
                if (line.Length == 0 || line.StartsWith(";"))
                    continue;
                string[] parts = line.Split(new[] { ' ' }, 2);
                string value = parts.Length > 1 ? parts[1].Trim() : "";
                switch (parts[0])
                {
                    case "EXTRACTFLAGS": s.ExtractFlags = (ExtractFlags)Enum.Parse(typeof(ExtractFlags), value); break;
                    case "DISPLAYOPTIONS": settings.WizardSettings.DisplayOptions = (DisplayOptions)Enum.Parse(typeof(DisplayOptions), value); break;
                    case "FILE": s.DrawingList.AddFile(new DxFileReference(root, value)); break;
                    case "TYPE": settings.WizardSettings.SelectedTypeNames.Add(value); break;
                    case "PROPERTY": settings.WizardSettings.SelectedPropertyNames.Add(value); break;
                    case "COLUMN" when value.Contains(' '):
                        s.Columns.Add(new KeyValuePair<string, string>(value.Substring(0, value.IndexOf(' ')), value.Substring(value.IndexOf(' ') + 1)));
                        break;
                    case "FOLDER" when value.Split(new[] { ' ' }, 5).Length == 5:
                        string[] f = value.Split(new[] { ' ' }, 5);
                        folder = new DxFolder(new DxFileReference(root, f[4]), f[3], f[1] == "1", f[2] == "1", f[0] == "1");
                        s.DrawingList.AddFolder(folder);
                        break;
                    case "FOLDERFILE" when folder != null: folder.SelectedFiles.Add(new DxFileReference(folder.Folder.Resolve(root), value)); break;
                    case "CURRENTFILE": ((DxFileList)s.DrawingList).CurrentFile.Set(root, value); break;
                    case "SELECTED": s.SelectedObjects.Add(new Autodesk.AutoCAD.DatabaseServices.Handle(long.Parse(value, System.Globalization.NumberStyles.HexNumber))); break;
                    case "TYPEALIAS" when value.Contains('\t'): WizardSettings.TypeNameAlias[value.Split('\t')[0]] = value.Split('\t')[1]; break;
                    case "PROPERTYALIAS" when value.Contains('\t'): WizardSettings.PropertyNameAlias[value.Split('\t')[0]] = value.Split('\t')[1]; break;
                    case "UNSELECTEDCATEGORY": WizardSettings.UnselectedCategories.Add(value); break;
                    case "OUTPUT" when value.Contains(' '): Output(value.Substring(0, value.IndexOf(' ')), value.Substring(value.IndexOf(' ') + 1)); break;
                    default:
                        if (!report.Read(parts[0], value))
                            throw new FormatException(fileName + ": not a data extraction template record: " + line);
                        Report = report;
                        break;
                }
            }
        }

        /// <summary>Sets an output setting from its record; the table style by its name in the open drawing.</summary>
        private void Output(string name, string value)
        {
            System.Reflection.PropertyInfo p = typeof(IDxOutputSettings).GetProperty(name);
            if (p == null || p.PropertyType == typeof(Autodesk.AutoCAD.DatabaseServices.ObjectId))
                throw new FormatException("not an output setting: " + name);
            p.SetValue(OutputSettings, p.PropertyType.IsEnum ? Enum.Parse(p.PropertyType, value) : Convert.ChangeType(value, p.PropertyType, System.Globalization.CultureInfo.InvariantCulture));
            var db = Autodesk.AutoCAD.DatabaseServices.HostApplicationServices.WorkingDatabase;
            if (name == nameof(IDxOutputSettings.TableStyleName) && db != null)
            {
                var styles = (Autodesk.AutoCAD.DatabaseServices.DBDictionary)db.GetObject(db.TableStyleDictionaryId);
                OutputSettings.TableStyleId = styles.Contains(value) ? styles.GetAt(value) : db.Tablestyle;
            }
        }

        /// <summary>The template takes its new file name; its drawing references are made relative to its folder.</summary>
        public void AdjustFileReferencesPerNewDxeFileName(string newFileName)
        {
            Filename = Path.GetFullPath(newFileName);
            string root = Path.GetDirectoryName(Filename);
            var files = DrawingDataExtractor.Settings.DrawingList.Files.ToList();
            var list = new DxFileList();
            foreach (IDxFileReference file in files)
                list.AddFile(Rebase(file, root));
            DrawingDataExtractor.Settings.DrawingList = list;
        }

        private static DxFileReference Rebase(IDxFileReference file, string root)
        {
            return new DxFileReference(root, ((DxFileReference)file).FullPath(((DxFileReference)file).RootPath));
        }

        public void Save(string fileName)
        {
            Filename = Path.GetFullPath(fileName);
            File.WriteAllLines(fileName, Lines(Path.GetDirectoryName(Filename)));
        }

        /// <summary>The template's records, drawings relative to the root where they lie there or below.</summary>
        private List<string> Lines(string root)
        {
            DxExtractorSettings s = DrawingDataExtractor.Settings;
            var lines = new List<string> { "; CadHost data extraction template", "EXTRACTFLAGS " + s.ExtractFlags, "DISPLAYOPTIONS " + WizardSettings.DisplayOptions };
            lines.AddRange(s.DrawingList.Files.Select(f => "FILE " + Rebase(f, root).Held));
            foreach (IDxFolder folder in s.DrawingList.Folders)
            {
                lines.Add("FOLDER " + (folder.LiveFolder ? 1 : 0) + " " + (folder.IncludeSubFolders ? 1 : 0) + " " + (folder.UsingWildcard ? 1 : 0) + " "
                    + (string.IsNullOrEmpty(folder.WildcardPattern) ? "*.dwg" : folder.WildcardPattern) + " " + Rebase(folder.Folder, root).Held);
                lines.AddRange(folder.SelectedFiles.Select(f => "FOLDERFILE " + new DxFileReference(folder.Folder.Resolve(root), f.Resolve(folder.Folder.Resolve(root))).Held));
            }
            if ((s.DrawingList as DxFileList)?.CurrentFile.Held.Length > 0)
                lines.Add("CURRENTFILE " + Rebase(((DxFileList)s.DrawingList).CurrentFile, root).Held);
            lines.AddRange(s.SelectedObjects.Select(h => "SELECTED " + h));
            lines.AddRange(WizardSettings.SelectedTypeNames.Select(n => "TYPE " + n));
            lines.AddRange(WizardSettings.SelectedPropertyNames.Select(n => "PROPERTY " + n));
            lines.AddRange(WizardSettings.TypeNameAlias.Select(a => "TYPEALIAS " + a.Key + "\t" + a.Value));
            lines.AddRange(WizardSettings.PropertyNameAlias.Select(a => "PROPERTYALIAS " + a.Key + "\t" + a.Value));
            lines.AddRange(WizardSettings.UnselectedCategories.Select(n => "UNSELECTEDCATEGORY " + n));
            lines.AddRange(s.Columns.Select(c => "COLUMN " + c.Key + " " + c.Value));
            foreach (System.Reflection.PropertyInfo p in typeof(IDxOutputSettings).GetProperties().Where(p => p.PropertyType != typeof(Autodesk.AutoCAD.DatabaseServices.ObjectId)))
                if (Convert.ToString(p.GetValue(OutputSettings), System.Globalization.CultureInfo.InvariantCulture) is string v && v.Length > 0)
                    lines.Add("OUTPUT " + p.Name + " " + v);
            if (Report is DxReport report)
                lines.AddRange(report.Records());
            return lines;
        }
    }
}
