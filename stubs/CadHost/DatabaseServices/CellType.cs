// Stand-in for the CAD system: the types of a table cell's value.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public enum CellType
    {
        Unknown = 0,
        Bool = 1,
        Integer = 2,
        Double = 3,
        CharPtr = 4,
    }
}
