// Stand-in for the CAD system: an extraction table: a table with a cell linked to a data extraction's template.
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.DataExtraction
{
    public static class DxTableWrapper2
    {
        public static bool IsDxTable(ObjectId id)
        {
            if (id.IsNull || !(id.Database.GetObject(id) is Table table))
                return false;
            for (int r = 0; r < table.Rows.Count; r++)
                for (int c = 0; c < table.Columns.Count; c++)
                    if (!table.Cells[r, c].DataLink.IsNull && ((DataLink)id.Database.GetObject(table.Cells[r, c].DataLink)).DataAdapterId == "Autodesk.AutoCAD.DataExtraction.DxDataLinkAdapter")
                        return true;
            return false;
        }
    }
}
