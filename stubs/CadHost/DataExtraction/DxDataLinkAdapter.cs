// Stand-in for the CAD system: the data link adapter of data extraction: a linked table's data is the
// output table of the extraction that the link's template (its connection string) describes, run
// again over its drawings (the template's selected properties of its selected types).
using System.Data;
using System.IO;
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.DataExtraction
{
    internal static class DxDataLinkAdapter
    {
        /// <summary>The link's data; null when its template can't be read or its drawings can't be extracted.</summary>
        internal static DataTable Read(DataLink link)
        {
            string file = link.ConnectionString;
            if (!Path.IsPathRooted(file) && link.Database.Filename.Length > 0)
                file = Path.Combine(Path.GetDirectoryName(link.Database.Filename), file);
            if (!File.Exists(file))
                return null;
            DxExtractionSettings settings = DxExtractionSettings.FromFile(file, true, false);
            IDxDrawingDataExtractor extractor = settings.DrawingDataExtractor;
            string root = Path.GetDirectoryName(Path.GetFullPath(file));
            if (!extractor.DiscoverTypesAndProperties(root))
                return null;
            // As the wizard does before it extracts: the selected types' selected properties, with the object's name.
            var properties = new System.Collections.Generic.List<string>(settings.WizardSettings.SelectedPropertyNames) { "AcDxObjectTypeName" };
            extractor.Settings.SetSelectedTypesAndProperties(extractor.DiscoveredTypesAndProperties, settings.WizardSettings.SelectedTypeNames, properties);
            if (!extractor.ExtractData(root))
                return null;
            var report = settings.Report as DxReport ?? new DxReport(null, null);
            report.CreateReport(extractor.ExtractedData, extractor.DiscoveredTypesAndProperties);
            report.UpdateDxReport(settings.WizardSettings.TypeNameAlias, settings.WizardSettings.PropertyNameAlias);
            return report.CreateAcDbTable();
        }
    }
}
