// Stand-in for the CAD system's drawing-indexing runtime: a column of a table-valued property.
namespace Autodesk.AutoCAD.DwgIndx
{
    public class IndexColumn
    {
        public string ColumnName { get; set; }

        public IndexPropertyProperties PropProperties { get; set; } = new IndexPropertyProperties();
    }
}
