// Stand-in for the CAD system: the type codes of xdata values.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public enum DxfCode
    {
        Operator = -4,
        LayerName = 8,
        ExtendedDataAsciiString = 1000,
        ExtendedDataRegAppName = 1001,
        Text = 1,
        Real = 40,
        Int16 = 70,
        Int32 = 90
    }
}
