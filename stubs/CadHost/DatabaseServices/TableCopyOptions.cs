// Stand-in for the CAD system: what a copy of table cells takes along.
namespace Autodesk.AutoCAD.DatabaseServices
{
    [System.Flags]
    public enum TableCopyOptions
    {
        None = 0,
        FillTarget = 1,
        RowHeight = 2,
        ColumnWidth = 4
    }
}
