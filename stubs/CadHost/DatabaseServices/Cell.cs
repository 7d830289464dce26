// Stand-in for the CAD system: a cell of a table: its text, style and data link. Updating a data link
// from its source fills the table from the link's cell on: the source's column names as the first row
// when the style's header is shown, then its rows.
using System.Data;
using System.Linq;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class Cell
    {
        private readonly Table table;
        private readonly int row, column;

        internal Cell(Table table, int row, int column)
        {
            this.table = table;
            this.row = row;
            this.column = column;
        }

        public string TextString
        {
            get { return table.Text(row, column); }
            set { table.SetText(row, column, value); }
        }

        public CellContentsCollection Contents => new CellContentsCollection(this);

        public string Style
        {
            get { return column < 0 ? table.Rows[row].Style : table.Rows[row].Style; }
            set { table.Rows[row].Style = value; }
        }

        public double? TextHeight => 0.18;

        public CellAlignment? Alignment => CellAlignment.TopLeft;

        public CellBorders Borders => table.BordersAt(row, column);

        /// <summary>The drawing's current text style (the stand-in's cells have no text style of their own).</summary>
        public ObjectId? TextStyleId => table.Database?.Textstyle;

        public ObjectId DataLink
        {
            get { return table.LinkAt(row, column); }
            set
            {
                table.SetLink(row, column, value);
                UpdateDataLink(UpdateDirection.SourceToData, UpdateOption.None);
            }
        }

        /// <summary>The merged range that holds the cell, or null.</summary>
        public CellRange GetMergeRange()
        {
            return table.MergeAt(row, column);
        }

        /// <summary>Fills the table from the link's source through the host's data extraction adapter.</summary>
        public void UpdateDataLink(UpdateDirection direction, UpdateOption option)
        {
            ObjectId id = DataLink;
            if (id.IsNull || direction != UpdateDirection.SourceToData || DatabaseServices.DataLink.Adapter == null)
                return;
            DataTable data = DatabaseServices.DataLink.Adapter((DatabaseServices.DataLink)id.Database.GetObject(id));
            if (data == null)
                return;
            int header = data.Columns.Count > 0 ? 1 : 0;
            table.Fill(row, column, new[] { data.Columns.Cast<DataColumn>().Select(c => c.ColumnName).ToArray() }.Take(header)
                .Concat(data.Rows.Cast<DataRow>().Select(r => r.ItemArray.Select(v => System.Convert.ToString(v, System.Globalization.CultureInfo.InvariantCulture)).ToArray())).ToList());
        }
    }
}
