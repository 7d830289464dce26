// Stand-in for the CAD system: the columns of multiline text.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public enum ColumnType
    {
        NoColumns = 0,
        StaticColumns = 1,
        DynamicColumns = 2,
    }
}
