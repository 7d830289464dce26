// Stand-in for the CAD system: how an external table (a data link's) is merged into a report: the key
// column on each side, and the external columns taken along.
using System.Collections.Generic;
using System.Data;
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.DataExtraction
{
    public sealed class MergeSetting
    {
        /// <summary>The handle (hexadecimal) of the data link of the external table.</summary>
        public string DataLinkHandle { get; set; } = "";

        public string ExtractedDataKey { get; set; } = "";

        public string ExternalDataKey { get; set; } = "";

        public List<string> AdditionalCols { get; set; } = new List<string>();

        public bool IsCaseSensitive { get; set; }

        public bool IsTrimSpace { get; set; }

        public bool UseTopRowAsColName { get; set; }

        public DataTable MergingTable { get; set; }

        /// <summary>The external table of a data link: the linked table's cells, its top row as column names when asked.</summary>
        public static DataTable GenerateTable(ObjectId dataLink, bool useTopRowAsColName)
        {
            var result = new DataTable("External");
            if (dataLink.IsNull)
                return result;
            bool UseTopRowAsColName = useTopRowAsColName;
            foreach (Table table in System.Linq.Enumerable.Where(System.Linq.Enumerable.OfType<Table>(dataLink.Database.Objects), t => t.LinksTo(dataLink)))
            {
                int first = UseTopRowAsColName ? 1 : 0;
                for (int c = 0; c < table.Columns.Count; c++)
                    result.Columns.Add(UseTopRowAsColName && table.Rows.Count > 0 && table.Cells[0, c].TextString.Length > 0 ? table.Cells[0, c].TextString : "Column" + (c + 1));
                for (int r = first; r < table.Rows.Count; r++)
                {
                    DataRow row = result.NewRow();
                    for (int c = 0; c < table.Columns.Count; c++)
                        row[c] = table.Cells[r, c].TextString;
                    result.Rows.Add(row);
                }
                break;
            }
            return result;
        }
    }
}
