// Stand-in for the CAD system: a data extraction template (.dxex): the drawing data extractor's
// settings and the wizard's. Its file is plain text, one record a line:
//   ; comment
//   EXTRACTFLAGS <flags>      the ExtractFlags names, comma separated
//   DISPLAYOPTIONS <options>  the wizard's DisplayOptions names, comma separated
//   FILE <path>               a drawing to read, relative to the template's folder where it lies there or below
//   TYPE <name>               a type selected in the wizard
//   PROPERTY <name>           a property selected in the wizard
//   COLUMN <type> <property>  a column selected for extraction
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace Autodesk.AutoCAD.DataExtraction
{
    public sealed class DxExtractionSettings
    {
        public IDxDrawingDataExtractor DrawingDataExtractor { get; } = new DxDrawingDataExtractor();

        public WizardSettings WizardSettings { get; } = new WizardSettings();

        /// <summary>Reads a template that Save wrote; a record it doesn't know throws FormatException.
        /// The stand-in reads every template the same way, whatever the two options ask.</summary>
        public static DxExtractionSettings FromFile(string fileName, bool option1, bool option2)
        {
            var settings = new DxExtractionSettings();
            DxExtractorSettings s = settings.DrawingDataExtractor.Settings;
            string root = Path.GetDirectoryName(Path.GetFullPath(fileName));
            foreach (string raw in File.ReadAllLines(fileName))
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
                    default: throw new FormatException(fileName + ": not a data extraction template record: " + line);
                }
            }
            return settings;
        }

        /// <summary>Makes the drawing references relative to the folder of the template's new file name.</summary>
        public void AdjustFileReferencesPerNewDxeFileName(string newFileName)
        {
            string root = Path.GetDirectoryName(Path.GetFullPath(newFileName));
            var files = DrawingDataExtractor.Settings.DrawingList.Files.ToList();
            var list = new DxFileList();
            foreach (IDxFileReference file in files)
                list.AddFile(Rebase(file, root));
            DrawingDataExtractor.Settings.DrawingList = list;
        }

        private static DxFileReference Rebase(IDxFileReference file, string root)
        {
            return new DxFileReference(root, file.Resolve((file as DxFileReference)?.RootPath ?? root));
        }

        public void Save(string fileName)
        {
            DxExtractorSettings s = DrawingDataExtractor.Settings;
            string root = Path.GetDirectoryName(Path.GetFullPath(fileName));
            var lines = new List<string> { "; CadHost data extraction template", "EXTRACTFLAGS " + s.ExtractFlags, "DISPLAYOPTIONS " + WizardSettings.DisplayOptions };
            lines.AddRange(s.DrawingList.Files.Select(f => "FILE " + Rebase(f, root)));
            lines.AddRange(WizardSettings.SelectedTypeNames.Select(n => "TYPE " + n));
            lines.AddRange(WizardSettings.SelectedPropertyNames.Select(n => "PROPERTY " + n));
            lines.AddRange(s.Columns.Select(c => "COLUMN " + c.Key + " " + c.Value));
            File.WriteAllLines(fileName, lines);
        }
    }
}
