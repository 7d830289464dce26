// Stand-in for the CAD system: the calculator's value types.
namespace Autodesk.AutoCAD.Internal.Calculator
{
    public enum ValueTypeEnum
    {
        VALTYPE_REAL = 1
    }
}
