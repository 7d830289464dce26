// Stand-in for the CAD system: a table: rows and columns of cells, drawn as a block.
using System.Collections.Generic;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public class Table : BlockReference
    {
        private Dictionary<(int, int), Cell> cells = new Dictionary<(int, int), Cell>();

        public Table()
            : base(Point3d.Origin, ObjectId.Null)
        {
            Cells = new CellRange(this);
        }

        public CellRange Cells { get; }

        public RowsCollection Rows { get; } = new RowsCollection(1);

        public ColumnsCollection Columns { get; } = new ColumnsCollection(1);

        public ObjectId TableStyle { get; set; }

        internal Cell CellAt(int row, int column)
        {
            if (!cells.TryGetValue((row, column), out Cell c))
                cells[(row, column)] = c = new Cell();
            return c;
        }

        public void RecomputeTableBlock(bool forceUpdate)
        {
        }

        internal override void CopyCollections()
        {
            cells = new Dictionary<(int, int), Cell>(cells);
        }
    }
}
