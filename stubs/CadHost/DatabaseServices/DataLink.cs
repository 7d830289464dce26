// Stand-in for the CAD system: a data link: table cells that take their data from a source (for a data
// extraction, its template). Drawing file record: DATALINK <handle> <name> <connection string>
using System;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class DataLink : DBObject
    {
        public string Name { get; set; } = "";

        public string ConnectionString { get; set; } = "";

        public string DataAdapterId { get; set; } = "Autodesk.AutoCAD.DataExtraction.DxDataLinkAdapter";

        public DataLinkOption DataLinkOption { get; set; }

        public string ToolTip { get; set; } = "";

        public int UpdateOption { get; set; }

        /// <summary>The adapter that fills a linked table from its source: the data extraction's.</summary>
        internal static Func<DataLink, System.Data.DataTable> Adapter { get; } = Autodesk.AutoCAD.DataExtraction.DxDataLinkAdapter.Read;
    }
}
