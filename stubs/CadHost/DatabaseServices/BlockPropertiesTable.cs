// Stand-in for the CAD system: the block properties table of a dynamic block, a node of its evaluation
// graph: columns of parameters, rows of values (one result buffer a cell), and its audit.
using System.Collections.Generic;
using System.Linq;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public class BlockPropertiesTable : DBObject
    {
        public BlockPropertiesTable()
        {
            Columns = new BlockPropertiesTableColumnCollection(this);
            Rows = new BlockPropertiesTableRowCollection(this);
        }

        public BlockPropertiesTableColumnCollection Columns { get; }

        public BlockPropertiesTableRowCollection Rows { get; }

        public int DefaultActiveRowIndex { get; set; }

        /// <summary>The block's values must match a row of the table.</summary>
        public bool MustMatch { get; set; }

        public enum AuditErrorType
        {
            EmptyCell,
            DuplicateRow,
            NotInValueSet,
            ReferenceNotFound,
            DefinitionNotMatch,
            EvalError,
            MissingValue,
        }

        public sealed class AuditError
        {
            internal AuditError(AuditErrorType type, int rowIndex, int columnIndex)
            {
                Type = type;
                RowIndex = rowIndex;
                ColumnIndex = columnIndex;
            }

            public AuditErrorType Type { get; }

            public int RowIndex { get; }

            public int ColumnIndex { get; }

            /// <summary>The rows of a duplicate row error: the first and those that repeat it.</summary>
            public int[] RowIndices { get; internal set; } = new int[0];
        }

        /// <summary>
        /// The table's errors, row by row: a column whose parameter is gone, an empty cell, a value out of
        /// its parameter's value set, a row that repeats an earlier one; with MustMatch, the block's
        /// current values that no row holds.
        /// </summary>
        public AuditError[] Audit()
        {
            var errors = new List<AuditError>();
            for (int j = 0; j < Columns.Count; j++)
                if (Columns[j].Reference() == null)
                    errors.Add(new AuditError(AuditErrorType.ReferenceNotFound, 0, j));
            var seen = new Dictionary<string, int>();
            for (int i = 0; i < Rows.Count; i++)
            {
                for (int j = 0; j < Columns.Count; j++)
                {
                    ResultBuffer value = Rows[i][j];
                    if (!value.Any())
                        errors.Add(new AuditError(AuditErrorType.EmptyCell, i, j));
                    else if (Columns[j].Reference() != null)
                        using (IParameter parameter = Columns[j].Parameter)
                            if (parameter.ValueSet != null && !parameter.ValueSet.ValueIsLegal(value))
                                errors.Add(new AuditError(AuditErrorType.NotInValueSet, i, j));
                }
                if (seen.TryGetValue(Rows.Key(i), out int first))
                    errors.Add(new AuditError(AuditErrorType.DuplicateRow, i, 0) { RowIndices = new[] { first, i } });
                else
                    seen[Rows.Key(i)] = i;
            }
            if (MustMatch && Columns.Count > 0 && Enumerable.Range(0, Columns.Count).All(j => Columns[j].Reference() != null)
                && !Enumerable.Range(0, Rows.Count).Any(i => Enumerable.Range(0, Columns.Count).All(j => Rows[i][j].Equals(Columns[j].CurrentValue()))))
                errors.Add(new AuditError(AuditErrorType.DefinitionNotMatch, 0, 0));
            return errors.ToArray();
        }
    }
}
