// Stand-in for the CAD system: the kinds of rows of a table style.
namespace Autodesk.AutoCAD.DatabaseServices
{
    [System.Flags]
    public enum RowType
    {
        DataRow = 1,
        TitleRow = 2,
        HeaderRow = 4
    }
}
