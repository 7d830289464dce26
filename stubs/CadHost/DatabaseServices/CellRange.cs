// Stand-in for the CAD system: a rectangle of table cells.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class CellRange
    {
        private readonly Table table;

        private CellRange(Table table, int topRow, int leftColumn, int bottomRow, int rightColumn)
        {
            this.table = table;
            TopRow = topRow;
            LeftColumn = leftColumn;
            BottomRow = bottomRow;
            RightColumn = rightColumn;
        }

        public static CellRange Create(Table table, int topRow, int leftColumn, int bottomRow, int rightColumn)
        {
            return new CellRange(table, topRow, leftColumn, bottomRow, rightColumn);
        }

        public int TopRow { get; }

        public int LeftColumn { get; }

        public int BottomRow { get; }

        public int RightColumn { get; }

        public Cell this[int row, int column] => table.Cells[row, column];

        /// <summary>The stand-in's cells keep no style overrides.</summary>
        public void ClearStyleOverrides()
        {
        }
    }
}
