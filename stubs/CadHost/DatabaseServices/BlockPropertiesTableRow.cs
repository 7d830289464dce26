// Stand-in for the CAD system: a row of a block properties table: a value (result buffer) for each column.
using System.Collections.Generic;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class BlockPropertiesTableRow
    {
        private readonly BlockPropertiesTable table;
        private readonly Dictionary<BlockPropertiesTableColumn, ResultBuffer> cells = new Dictionary<BlockPropertiesTableColumn, ResultBuffer>();

        internal BlockPropertiesTableRow(BlockPropertiesTable table)
        {
            this.table = table;
        }

        public ResultBuffer this[int columnIndex]
        {
            get => this[table.Columns[columnIndex]];
            set => this[table.Columns[columnIndex]] = value;
        }

        public ResultBuffer this[BlockPropertiesTableColumn column]
        {
            get => cells.TryGetValue(column, out ResultBuffer value) ? value : new ResultBuffer();
            set => cells[column] = value ?? new ResultBuffer();
        }
    }
}
