// Stand-in for the CAD system: a cell of a table.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public class Cell
    {
        public CellAlignment? Alignment { get; set; } = CellAlignment.TopLeft;

        public CellBorders Borders { get; } = new CellBorders();

        public CellContentsCollection Contents { get; } = new CellContentsCollection();

        public string Style { get; set; } = "_DATA";

        public ObjectId? TextStyleId { get; set; }
    }
}
