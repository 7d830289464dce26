// Stand-in for the CAD system: the cells of a table, by row and column.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class CellCollection
    {
        private readonly Table table;

        internal CellCollection(Table table)
        {
            this.table = table;
        }

        public Cell this[int row, int column] => new Cell(table, row, column);

        /// <summary>The stand-in's cells keep no style overrides.</summary>
        public void ClearStyleOverrides()
        {
        }
    }
}
