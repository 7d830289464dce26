// Stand-in for the CAD system: the drawing units (system variable INSUNITS).
namespace Autodesk.AutoCAD.DatabaseServices
{
    public enum UnitsValue
    {
        Millimeters = 4
    }
}
