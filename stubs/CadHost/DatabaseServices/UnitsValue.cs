// Stand-in for the CAD system: the drawing units (system variable INSUNITS).
namespace Autodesk.AutoCAD.DatabaseServices
{
    public enum UnitsValue
    {
        Undefined = 0,
        Inches = 1,
        Millimeters = 4
    }
}
