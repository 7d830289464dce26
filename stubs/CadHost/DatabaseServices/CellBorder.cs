// Stand-in for the CAD system: a border of a table cell: its margin.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public class CellBorder
    {
        public double? Margin { get; set; } = 0.06;
    }
}
