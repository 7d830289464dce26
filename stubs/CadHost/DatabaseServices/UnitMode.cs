// Stand-in for the CAD system: the linear unit modes (LUNITS).
namespace Autodesk.AutoCAD.DatabaseServices
{
    public enum UnitMode
    {
        Scientific = 1,
        Decimal = 2,
        Engineering = 3,
        Architectual = 4,
        Fractional = 5,
    }
}
