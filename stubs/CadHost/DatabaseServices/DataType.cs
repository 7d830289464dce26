// Stand-in for the CAD system: the type of a value in a table cell.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public enum DataType
    {
        Unknown = 0,
        Long = 1,
        Double = 2,
        String = 4,
        Date = 8
    }
}
