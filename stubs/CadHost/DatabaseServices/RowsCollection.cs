// Stand-in for the CAD system: the rows of a table.
using System.Collections.Generic;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class RowsCollection
    {
        private readonly List<Row> rows;

        internal RowsCollection(List<Row> rows)
        {
            this.rows = rows;
        }

        public int Count => rows.Count;

        public Row this[int index] => rows[index];
    }
}
