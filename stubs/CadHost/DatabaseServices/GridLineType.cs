// Stand-in for the CAD system: the grid lines of a table.
namespace Autodesk.AutoCAD.DatabaseServices
{
    [System.Flags]
    public enum GridLineType
    {
        HorizontalTop = 1,
        HorizontalInside = 2,
        HorizontalBottom = 4,
        VerticalLeft = 8,
        VerticalInside = 16,
        VerticalRight = 32,
    }
}
