// Stand-in for the CAD system: the rows of a block properties table, in order.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using Autodesk.AutoCAD.Internal.DatabaseServices;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class BlockPropertiesTableRowCollection
    {
        private readonly BlockPropertiesTable table;
        private readonly List<BlockPropertiesTableRow> rows = new List<BlockPropertiesTableRow>();

        internal BlockPropertiesTableRowCollection(BlockPropertiesTable table)
        {
            this.table = table;
        }

        public int Count => rows.Count;

        public BlockPropertiesTableRow this[int index] => rows[index];

        /// <summary>A new last row, its cells empty.</summary>
        public BlockPropertiesTableRow AddItem()
        {
            AddAt(rows.Count);
            return rows[rows.Count - 1];
        }

        public void AddAt(int index) => rows.Insert(index, new BlockPropertiesTableRow(table));

        public int GetIndex(BlockPropertiesTableRow row) => rows.IndexOf(row);

        public void Move(int from, int to)
        {
            BlockPropertiesTableRow row = rows[from];
            rows.RemoveAt(from);
            rows.Insert(to, row);
        }

        public void Remove(int index) => rows.RemoveAt(index);

        /// <summary>Sorts the rows by the column's values (numbers by value, texts by text).</summary>
        public void Sort(BlockPropertiesTableColumn column, bool ascending)
        {
            var sorted = rows.OrderBy(r => r[column].FirstOrDefault().Value, Comparer<object>.Create(Compare)).ToList();
            if (!ascending)
                sorted.Reverse();
            rows.Clear();
            rows.AddRange(sorted);
        }

        private static int Compare(object a, object b)
        {
            if (a == null || b == null)
                return a == null ? (b == null ? 0 : -1) : 1;
            if (!(a is string) && !(b is string))
                return Convert.ToDouble(a).CompareTo(Convert.ToDouble(b));
            return string.Compare(a.ToString(), b.ToString(), StringComparison.CurrentCulture);
        }

        /// <summary>The row's values as one text, for finding repeated rows.</summary>
        internal string Key(int index) => string.Join("\u0001", Enumerable.Range(0, table.Columns.Count).Select(j => string.Join(",", rows[index][j].Select(v => Convert.ToString(v.Value, CultureInfo.InvariantCulture)))));

        /// <summary>A value of that type as a result buffer ("" or null: empty).</summary>
        internal static ResultBuffer Value(DwgDataType type, object value)
        {
            string text = Convert.ToString(value, CultureInfo.InvariantCulture);
            if (string.IsNullOrEmpty(text))
                return new ResultBuffer();
            switch (type)
            {
                case DwgDataType.DwgReal:
                    return new ResultBuffer(new TypedValue((short)DxfCode.Real, double.Parse(text, CultureInfo.InvariantCulture)));
                case DwgDataType.DwgInt16:
                    return new ResultBuffer(new TypedValue((short)DxfCode.Int16, short.Parse(text, CultureInfo.InvariantCulture)));
                case DwgDataType.DwgInt32:
                    return new ResultBuffer(new TypedValue((short)DxfCode.Int32, int.Parse(text, CultureInfo.InvariantCulture)));
                default:
                    return new ResultBuffer(new TypedValue((short)DxfCode.Text, text));
            }
        }
    }
}
