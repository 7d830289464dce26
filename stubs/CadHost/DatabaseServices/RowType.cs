// Stand-in for the CAD system: the kinds of table rows.
namespace Autodesk.AutoCAD.DatabaseServices
{
    [System.Flags]
    public enum RowType
    {
        Unknown = 0,
        DataRow = 1,
        TitleRow = 2,
        HeaderRow = 4,
    }
}
