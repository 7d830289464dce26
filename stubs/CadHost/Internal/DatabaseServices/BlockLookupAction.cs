// Stand-in for the CAD system: a lookup action of a dynamic block, a node of its evaluation graph (its
// owner). Its table is kept as the columns and a flat row-major array of cell texts; the checks of a
// table that the lookup dialog runs before it saves are here too.
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.Internal.DatabaseServices
{
    public class BlockLookupAction : DBObject
    {
        internal List<LookupColumnDescriptor> Columns { get; } = new List<LookupColumnDescriptor>();

        internal List<string> Cells { get; } = new List<string>();

        public string Name { get; set; } = "";

        public int NumberOfInputColumns => Columns.Count(c => !c.IsOutputColumn);

        public int NumberOfOutputColumns => Columns.Count(c => c.IsOutputColumn);

        public int NumberOfRows => Columns.Count == 0 ? 0 : Cells.Count / Columns.Count;

        /// <summary>Copies of the table's cells and columns.</summary>
        public void GetLookupTable(ref Array table, ref LookupColumnDescriptorCollection columns)
        {
            table = Cells.ToArray();
            columns = new LookupColumnDescriptorCollection();
            foreach (LookupColumnDescriptor column in Columns)
                columns.Add(column.Copy());
        }

        public void SetLookupTable(Array table, LookupColumnDescriptorCollection columns)
        {
            Columns.Clear();
            Columns.AddRange(columns.Select(c => c.Copy()));
            Cells.Clear();
            Cells.AddRange(table.Cast<object>().Select(c => c?.ToString() ?? ""));
        }

        private static string Cell(Array table, int columns, int row, int column) => table.GetValue(row * columns + column)?.ToString() ?? "";

        /// <summary>The first empty cell of the given columns: failed holds its row and column.</summary>
        public static bool NullsInInputColumns(Array table, LookupColumnDescriptorCollection columns, out Array failedIndices)
        {
            failedIndices = null;
            int n = columns.Count;
            for (int row = 0; n > 0 && row < table.Length / n; row++)
                for (int column = 0; column < n; column++)
                    if (Cell(table, n, row, column).Trim().Length == 0)
                    {
                        failedIndices = new[] { row, column };
                        return true;
                    }
            return false;
        }

        /// <summary>Two rows with the same values in all the input columns: failed holds both rows.</summary>
        public static bool DuplicateRowsOverInputColumns(Array table, LookupColumnDescriptorCollection columns, ref Array failedIndices)
        {
            int n = columns.Count;
            int[] inputs = Enumerable.Range(0, n).Where(c => !columns[c].IsOutputColumn).ToArray();
            if (n == 0 || inputs.Length == 0)
                return false;
            var seen = new Dictionary<string, int>();
            for (int row = 0; row < table.Length / n; row++)
            {
                string key = string.Join("\u0001", inputs.Select(c => Cell(table, n, row, c).Trim()));
                if (seen.TryGetValue(key, out int first))
                {
                    failedIndices = new[] { first, row };
                    return true;
                }
                seen[key] = row;
            }
            return false;
        }

        /// <summary>Two rows with the same value in the column: failed holds both rows.</summary>
        public static bool DuplicateCellsInLookupColumn(Array table, LookupColumnDescriptorCollection columns, int column, out Array failedIndices)
        {
            failedIndices = null;
            int n = columns.Count;
            var seen = new Dictionary<string, int>();
            for (int row = 0; n > 0 && row < table.Length / n; row++)
            {
                string value = Cell(table, n, row, column).Trim();
                if (seen.TryGetValue(value, out int first))
                {
                    failedIndices = new[] { first, row };
                    return true;
                }
                seen[value] = row;
            }
            return false;
        }

        /// <summary>A cell of an input column that holds a range ("[1,2]", "(1,2)", "&lt;3", "&gt;3") rather than one value.</summary>
        public static bool NonSingletonRangeInInputColumns(Array table, LookupColumnDescriptorCollection columns, out Array failedIndices)
        {
            failedIndices = null;
            int n = columns.Count;
            for (int row = 0; n > 0 && row < table.Length / n; row++)
                for (int column = 0; column < n; column++)
                {
                    string value = Cell(table, n, row, column).Trim();
                    if (!columns[column].IsOutputColumn && value.Length > 0 && "[(<>".IndexOf(value[0]) >= 0)
                    {
                        failedIndices = new[] { row, column };
                        return true;
                    }
                }
            return false;
        }
    }
}
