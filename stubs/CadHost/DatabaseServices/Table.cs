// Stand-in for the CAD system: a table in the drawing: rows and columns of text cells with their
// styles, merged ranges and data links. Drawing file records:
//   TABLE <handle> <x,y,z> <rows> <columns> <table style name>
//   CELL <table handle> <row> <column> <text>          (cells with text)
//   CELLLINK <table handle> <row> <column> <data link handle>
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class Table : Entity
    {
        // A new table has one cell, as the host's has.
        private List<Row> rows = new List<Row> { new Row() };
        private List<Column> columns = new List<Column> { new Column() };
        private Dictionary<(int, int), string> texts = new Dictionary<(int, int), string>();
        private Dictionary<(int, int), ObjectId> links = new Dictionary<(int, int), ObjectId>();
        private List<CellRange> merges = new List<CellRange>();
        private Dictionary<(int, int), CellBorders> borders = new Dictionary<(int, int), CellBorders>();

        /// <summary>The class object that context menus are registered for.</summary>
        public static Type GetClass(Type type) => type;

        public Point3d Position { get; set; }

        public Vector3d Normal { get; set; } = Vector3d.ZAxis;

        public ObjectId TableStyle { get; set; }

        public RowsCollection Rows => new RowsCollection(rows);

        public ColumnsCollection Columns => new ColumnsCollection(columns);

        public CellCollection Cells => new CellCollection(this);

        /// <summary>The cells picked in the table (the stand-in picks, with the table, its first cell that a data link
        /// fills, else its first cell).</summary>
        public bool HasSubSelection => rows.Count > 0 && columns.Count > 0;

        public CellRange SubSelection
        {
            get
            {
                var linked = links.Where(l => !l.Value.IsNull).Select(l => l.Key).OrderBy(k => k).ToList();
                return linked.Count > 0 ? CellRange.Create(this, linked[0].Item1, linked[0].Item2, linked[0].Item1, linked[0].Item2) : CellRange.Create(this, 0, 0, 0, 0);
            }
        }

        public double Height
        {
            get { return rows.Sum(r => r.Height); }
            set { foreach (Row r in rows) r.Height = value / Math.Max(1, rows.Count); }
        }

        public double Width
        {
            get { return columns.Sum(c => c.Width); }
            set { foreach (Column c in columns) c.Width = value / Math.Max(1, columns.Count); }
        }

        public void SetSize(int numRows, int numColumns)
        {
            while (rows.Count < numRows) rows.Add(new Row());
            while (columns.Count < numColumns) columns.Add(new Column());
            rows.RemoveRange(numRows, rows.Count - numRows);
            columns.RemoveRange(numColumns, columns.Count - numColumns);
            Trim();
        }

        public void InsertRows(int row, double height, int rowsToInsert)
        {
            row = Math.Min(row, rows.Count);
            for (int i = 0; i < rowsToInsert; i++)
                rows.Insert(row, new Row { Height = height });
            texts = texts.ToDictionary(p => p.Key.Item1 >= row ? (p.Key.Item1 + rowsToInsert, p.Key.Item2) : p.Key, p => p.Value);
            links = links.ToDictionary(p => p.Key.Item1 >= row ? (p.Key.Item1 + rowsToInsert, p.Key.Item2) : p.Key, p => p.Value);
            merges = merges.Select(m => m.TopRow >= row ? CellRange.Create(this, m.TopRow + rowsToInsert, m.LeftColumn, m.BottomRow + rowsToInsert, m.RightColumn) : m).ToList();
        }

        public void DeleteRows(int row, int rowsToDelete)
        {
            rows.RemoveRange(row, rowsToDelete);
            texts = texts.Where(p => p.Key.Item1 < row || p.Key.Item1 >= row + rowsToDelete)
                .ToDictionary(p => p.Key.Item1 >= row ? (p.Key.Item1 - rowsToDelete, p.Key.Item2) : p.Key, p => p.Value);
            links = links.Where(p => p.Key.Item1 < row || p.Key.Item1 >= row + rowsToDelete)
                .ToDictionary(p => p.Key.Item1 >= row ? (p.Key.Item1 - rowsToDelete, p.Key.Item2) : p.Key, p => p.Value);
            merges.RemoveAll(m => m.BottomRow >= row);
        }

        public void DeleteColumns(int column, int columnsToDelete)
        {
            columns.RemoveRange(column, columnsToDelete);
            Trim();
        }

        public void SetRowHeight(double height)
        {
            foreach (Row r in rows)
                r.Height = height;
        }

        public void MergeCells(CellRange range)
        {
            merges.Add(range);
        }

        /// <summary>Copies the cells of the range of the source table (a template) into the range of this one.</summary>
        public void CopyFrom(TableContent source, TableCopyOptions options, CellRange sourceRange, CellRange targetRange)
        {
            for (int r = 0; r <= sourceRange.BottomRow - sourceRange.TopRow; r++)
                for (int c = 0; c <= sourceRange.RightColumn - sourceRange.LeftColumn; c++)
                    SetText(targetRange.TopRow + r, targetRange.LeftColumn + c, source.GetValue(sourceRange.TopRow + r, sourceRange.LeftColumn + c).ToString());
        }

        /// <summary>There is no screen: the layout is the rows and columns themselves.</summary>
        public void GenerateLayout()
        {
        }

        public void RecomputeTableBlock(bool forceUpdate)
        {
        }

        internal string Text(int row, int column) => texts.TryGetValue((row, column), out string t) ? t : "";

        internal void SetText(int row, int column, string text)
        {
            if (row >= rows.Count || column >= columns.Count)
                SetSize(Math.Max(rows.Count, row + 1), Math.Max(columns.Count, column + 1));
            if (string.IsNullOrEmpty(text))
                texts.Remove((row, column));
            else
                texts[(row, column)] = text;
        }

        /// <summary>A cell's borders (their margins), kept from when they are first asked for.</summary>
        internal CellBorders BordersAt(int row, int column)
        {
            if (!borders.TryGetValue((row, column), out CellBorders b))
                borders[(row, column)] = b = new CellBorders();
            return b;
        }

        internal ObjectId LinkAt(int row, int column) => links.TryGetValue((row, column), out ObjectId id) ? id : ObjectId.Null;

        internal void SetLink(int row, int column, ObjectId link) => links[(row, column)] = link;

        internal bool LinksTo(ObjectId link) => links.ContainsValue(link);

        internal CellRange MergeAt(int row, int column)
            => merges.FirstOrDefault(m => row >= m.TopRow && row <= m.BottomRow && column >= m.LeftColumn && column <= m.RightColumn);

        /// <summary>Puts the lines of text into the table from the cell on (a data link's update): the rows below the cell
        /// that the linked data held before make room for the new, and the table grows to fit.</summary>
        internal void Fill(int row, int column, List<string[]> lines)
        {
            int old = texts.Keys.Where(k => k.Item1 >= row && k.Item2 >= column).Select(k => k.Item1).DefaultIfEmpty(row).Max() - row + 1;
            int below = rows.Count - row - Math.Min(old, rows.Count - row);
            for (int r = row; r < rows.Count; r++)
                for (int c = column; c < columns.Count; c++)
                    if (r < row + old)
                        texts.Remove((r, c));
            if (lines.Count > old)
                InsertRows(Math.Min(rows.Count, row + old), rows.Count == 0 ? 0.3 : rows[Math.Min(row, rows.Count - 1)].Height, lines.Count - Math.Min(old, rows.Count - row));
            else if (lines.Count < old && rows.Count - below > row + Math.Max(1, lines.Count))
                DeleteRows(row + Math.Max(1, lines.Count), rows.Count - below - row - Math.Max(1, lines.Count));
            for (int r = 0; r < lines.Count; r++)
                for (int c = 0; c < lines[r].Length; c++)
                    SetText(row + r, column + c, lines[r][c]);
        }

        private void Trim()
        {
            texts = texts.Where(p => p.Key.Item1 < rows.Count && p.Key.Item2 < columns.Count).ToDictionary(p => p.Key, p => p.Value);
        }

        internal override void CopyCollections()
        {
            rows = rows.Select(r => new Row { Height = r.Height, Style = r.Style }).ToList();
            columns = columns.Select(c => new Column { Width = c.Width }).ToList();
            texts = new Dictionary<(int, int), string>(texts);
            links = new Dictionary<(int, int), ObjectId>(links);
            merges = merges.ToList();
            borders = new Dictionary<(int, int), CellBorders>(borders);
        }

        internal IEnumerable<string> Records(string styleName)
        {
            yield return "TABLE " + ObjectId.Handle + " " + Position.X.ToString("R", System.Globalization.CultureInfo.InvariantCulture) + ","
                + Position.Y.ToString("R", System.Globalization.CultureInfo.InvariantCulture) + "," + Position.Z.ToString("R", System.Globalization.CultureInfo.InvariantCulture)
                + " " + rows.Count + " " + columns.Count + " " + styleName;
            foreach (var t in texts.OrderBy(p => p.Key.Item1).ThenBy(p => p.Key.Item2))
                yield return "CELL " + ObjectId.Handle + " " + t.Key.Item1 + " " + t.Key.Item2 + " " + t.Value.Replace("\n", " ");
            foreach (var l in links)
                yield return "CELLLINK " + ObjectId.Handle + " " + l.Key.Item1 + " " + l.Key.Item2 + " " + l.Value.Handle;
        }
    }
}
