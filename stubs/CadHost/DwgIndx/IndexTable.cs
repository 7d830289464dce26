// Stand-in for the CAD system's drawing-indexing runtime: a table-valued property (rows of cells under columns).
using System.Collections.Generic;

namespace Autodesk.AutoCAD.DwgIndx
{
    /// <summary>
    /// Copies the columns and rows it is given; a cell past its row's end reads null.
    /// </summary>
    public class IndexTable
    {
        private readonly List<IndexColumn> columns;
        private readonly List<object[]> rows;

        public IndexTable(IEnumerable<IndexColumn> columns, IEnumerable<object[]> rows)
        {
            this.columns = new List<IndexColumn>(columns);
            this.rows = new List<object[]>(rows);
        }

        public uint Rows => (uint)rows.Count;

        public uint Columns => (uint)columns.Count;

        public object get_Cell(uint row, uint column) => column < rows[(int)row].Length ? rows[(int)row][column] : null;

        public IndexColumn get_Column(uint column) => columns[(int)column];
    }
}
