// Stand-in for the CAD system: the four borders of a table cell.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public class CellBorders
    {
        public CellBorder Top { get; } = new CellBorder();

        public CellBorder Bottom { get; } = new CellBorder();

        public CellBorder Left { get; } = new CellBorder();

        public CellBorder Right { get; } = new CellBorder();
    }
}
