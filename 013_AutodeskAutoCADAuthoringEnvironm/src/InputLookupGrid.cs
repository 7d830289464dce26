/*
 * Gives the lookup grid a single placeholder column titled " " whenever it would otherwise have no
 * columns, but only when Output is false. The placeholder is kept in blankColumn, is never
 * reported as a column from the table, and turns off the column header context menu while it
 * exists. Rebuilding columns from the table or deleting one re-checks whether the placeholder is
 * needed.
 */
using Autodesk.AutoCAD.DatabaseServices;
using System;
using System.Drawing.Design;
using System.Windows.Forms;
using System.Windows.Forms.Design;

namespace Autodesk.AutoCAD.AuthoringEnvironment
{
	internal class InputLookupGrid : LookupGrid
	{
		private LookupGridColumn blankColumn;

		protected override bool AllowColumnHeaderContextMenu()
		{
			return blankColumn == null;
		}

		protected override void CreateColumnsFromTable()
		{
			// The placeholder comes out before the rebuild, so it is re-added afterwards only if
			// the rebuild leaves no columns.
			RemoveBlankColumn();
			base.CreateColumnsFromTable();
			AddBlankColumnIfNeeded();
		}

		protected override void DoDeleteColumn(int nCol)
		{
			base.DoDeleteColumn(nCol);
			AddBlankColumnIfNeeded();
		}

		protected override bool IsColumnFromTable(DataGridViewColumn column)
		{
			// Returns false for the placeholder; any other column defers to the base check.
			return (!(blankColumn != null) || !(blankColumn == column as LookupGridColumn)) && base.IsColumnFromTable(column);
		}

		private void AddBlankColumnIfNeeded()
		{
			if (Output) return;
			if (base.Columns.Count > 0) return;
			if (blankColumn == null)
			{
				LookupColumn data = new LookupColumn(" ");
				data.ColumnType = ColumnType.Lookup;
				LookupGridColumn lookupGridColumn = new LookupGridColumn(data);
				lookupGridColumn.Name = data.ColumnName;
				lookupGridColumn.HeaderText = data.ColumnDisplayName;
				lookupGridColumn.DataPropertyName = data.ColumnName;
				lookupGridColumn.DefaultCellStyle.NullValue = "";
				UpdateColumnStyle(lookupGridColumn);
				blankColumn = lookupGridColumn;
			}
			// A cached placeholder is re-added as is rather than rebuilt.
			base.Columns.Add(blankColumn);
		}

		internal void RemoveBlankColumn()
		{
			if (blankColumn == null) return;
			if (base.Columns.Contains(blankColumn))
				base.Columns.Remove(blankColumn);
			// Clearing the field makes the next AddBlankColumnIfNeeded build a fresh column.
			blankColumn = null;
		}
	}
}
