// Stand-in for the CAD system: the columns of a table.
using System.Collections.Generic;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class ColumnsCollection
    {
        private readonly List<Column> columns;

        internal ColumnsCollection(List<Column> columns)
        {
            this.columns = columns;
        }

        public int Count => columns.Count;

        public Column this[int index] => columns[index];
    }
}
