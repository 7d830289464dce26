// Stand-in for the CAD system: the unit of a value in a table cell.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public enum UnitType
    {
        kUnitless = 0,
        kDistance = 1,
        kAngle = 2
    }
}
