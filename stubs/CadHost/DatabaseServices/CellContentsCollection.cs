// Stand-in for the CAD system: the contents of a table cell; the stand-in's cells hold one text.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class CellContentsCollection
    {
        private readonly Cell cell;

        internal CellContentsCollection(Cell cell)
        {
            this.cell = cell;
        }

        public int Count => 1;

        public CellContent this[int index] => new CellContent(cell);

        public void Clear()
        {
            cell.TextString = "";
        }
    }
}
