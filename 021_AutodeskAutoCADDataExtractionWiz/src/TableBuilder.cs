/*
 * Estimates default column widths for a table from the measured width of its text, taken from a
 * Table entity, a TableContent, or a TableInfo and its DataTable. Each overload takes the widest
 * cell text in each column plus five horizontal cell margins, and measures empty cells as "X".
 * Merged first-column cells, or the title, are then checked against the sum of all widths, and any
 * shortfall is spread evenly over every column. The entity overloads read the table style inside a
 * read-only transaction on the table's database. The TableInfo overload uses the styles and
 * heights that TableInfo copied from its style.
 */
using System.Collections;
using System.Data;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Internal;

namespace Autodesk.AutoCAD.DataExtractionWizard
{
	public class TableBuilder
	{
		public TableBuilder()
		{}

    /// <summary>
    /// Returns null when the style id is null or invalid or the table has no database; otherwise it
    /// returns one width per column.
    /// </summary>
    public static double[] ComputeColumnWidths(Table table)
    {
      if (table.TableStyle.IsNull || table.TableStyle.IsValid == false)
        return null;
      
      Database db = table.Database;
      if (null == db)
        return null;

      using (DataExtraction.ReadOnlyTransaction t = new DataExtraction.ReadOnlyTransaction(db))
      {
        using (TableStyle ts = (TableStyle)t.GetObject(table.TableStyle))
        {
          int iRowMax = table.Rows.Count;
          int iColMax = table.Columns.Count;
          double[] widths = new double[iColMax];
          // Rows whose first cell merges across columns are deferred, since one merged cell says
          // nothing about the width of any single column.
          ArrayList indexMerged = new ArrayList(iRowMax);
          for (int iRow = 0; iRow < iRowMax; iRow++)
          {
            CellRange merg = table.Cells[iRow, 0].GetMergeRange();
            // A merge range covering only column 0, such as a vertical merge, does not defer the
            // row; that row is measured like any other.
            if (merg != null && merg.LeftColumn != merg.RightColumn)
              indexMerged.Add(iRow);
            else
            {
              for (int iCol = 0; iCol < iColMax; iCol++)
              {
                string strContents = table.Cells[iRow, iCol].Contents[0].TextString;
                // Measuring "X" for empty text gives a column a minimum width of one character
                // plus margins instead of zero.
                if (strContents.Length == 0)
                  strContents = "X";
                string style = table.Cells[iRow, iCol].Style;
                if (style == null || style.Length == 0)
                  style = ts.CellStyles[0];
                Point2d ext = Utils.GetTextExtents(ts.TextStyle(style),
                  strContents,
                  (double)table.Cells[iRow, iCol].TextHeight);
                // Five horizontal margins match TableInfo.HorizontalPadding, so all three
                // overloads pad the same way.
                double dWidth = ext.X + ts.HorizontalCellMargin * 5;
                if (widths[iCol] < dWidth)
                  widths[iCol] = dWidth;
              }
            }
          }

          // Each merged row is checked against the running total, so a later row sees widths
          // already raised by earlier ones. Example: widths 2 and 3 (total 5) and merged text
          // needing 7 add (7 - 5) / 2 = 1 to each column, giving 3 and 4.
          foreach (int nIndex in indexMerged)
          {
            // Check merged cell
            string strContents = table.Cells[nIndex, 0].Contents[0].TextString;
            if (strContents.Length == 0)
              strContents = "X";
            string style = table.Cells[nIndex, 0].Style;
            if (style == null || style.Length == 0)
              style = ts.CellStyles[0];
            Point2d ext = Utils.GetTextExtents(ts.TextStyle(style),
              strContents,
              (double)table.Cells[nIndex, 0].TextHeight);
            double dToCompare = ext.X + ts.HorizontalCellMargin * 5;
            double dFull = 0;
            foreach(double value in widths)
              dFull += value;
            if (dToCompare > dFull)
            {
              // adjust the width proportionally;
              double diff = (dToCompare - dFull) / widths.Length;
              for (int i = 0; i < widths.Length; i++)
                widths[i] += diff;
            }
          }
          return widths;
        }
      }
    }

    /// <summary>
    /// Works the same way as the Table overload, but reads rows, values, styles and text heights
    /// through TableContent's accessors.
    /// </summary>
    public static double[] ComputeColumnWidths(TableContent table)
    {
      if (table.TableStyleId.IsNull || !table.TableStyleId.IsValid)
        return null;
      
      Database db = table.Database;
      if (null == db)
        return null;

      using (DataExtraction.ReadOnlyTransaction t = new DataExtraction.ReadOnlyTransaction(db))
      {
        using (TableStyle ts = (TableStyle)t.GetObject(table.TableStyleId))
        {
          int iRowMax = table.NumberOfRows;
          int iColMax = table.NumberOfColumns;
          double[] widths = new double[iColMax];
          ArrayList indexMerged = new ArrayList(iRowMax);
          for (int iRow = 0; iRow < iRowMax; iRow++)
          {
            // If IsMerged throws InvalidOperationException, the row is treated as unmerged and
            // measured cell by cell. Unlike the Table overload, any merge of cell (row, 0) defers
            // the row, not only a merge that spans columns.
            try
            {
              if (table.IsMerged(iRow, 0))
              {
                indexMerged.Add(iRow);
                continue;
              }
            }
            catch (System.InvalidOperationException)
            {
            }
            for (int iCol = 0; iCol < iColMax; iCol++)
            {
              string strContents = table.GetValue(iRow, iCol).ToString();
              if (strContents.Length == 0)
                strContents = "X";
              string style = table.GetCellStyle(iRow, iCol);
              if (style == null || style.Length == 0)
                style = ts.CellStyles[0];
              Point2d ext = Utils.GetTextExtents(ts.TextStyle(style), strContents, table.GetTextHeight(iRow, iCol));
              double dWidth = ext.X + ts.HorizontalCellMargin * 5;
              if (widths[iCol] < dWidth)
                widths[iCol] = dWidth;
            }
          }

          foreach (int nIndex in indexMerged)
          {
            // Check merged cell
            string strContents = table.GetValue(nIndex, 0).ToString();
            if (strContents.Length == 0)
              strContents = "X";
            string style = table.GetCellStyle(nIndex, 0);
            if (style == null || style.Length == 0)
              style = ts.CellStyles[0];
            Point2d ext = Utils.GetTextExtents(ts.TextStyle(style), strContents, table.GetTextHeight(nIndex, 0));
            double dToCompare = ext.X + ts.HorizontalCellMargin * 5;
            double dFull = 0;
            foreach(double value in widths)
              dFull += value;
            if (dToCompare > dFull)
            {
              // adjust the width proportionally;
              double diff = (dToCompare - dFull) / widths.Length;
              for (int i = 0; i < widths.Length; i++)
                widths[i] += diff;
            }
          }
          return widths;
        }
      }
    }

		// This function will compute the "natural" column widths (based only on cell contents
		// and using string metrics). The natural column width is the width of longest element
		// of that column. Although the width of a column may be explicitly overridden, this
		// is only used for default values.
		// DataTable-specific stuff begins here.

		public static double[] ComputeColumnWidths(TableInfo info)
		{
			// Returns null for a null or invalid style id; no database or transaction is needed
			// here.
			if(info.TableStyle.IsNull || !info.TableStyle.IsValid)
				return null;
			DataRowCollection rows = info.DataTable.Rows;
			DataColumnCollection columns = info.DataTable.Columns;
			int colMax = columns.Count;
			double [] widths = new double[colMax];

			// Header widths come from the DataTable column names, measured with the header text
			// style and height.
			if(info.HasHeaderRow)
			{
				for(int colIndex = 0; colIndex < colMax; colIndex++)
				{
					string contents = info.DataTable.Columns[colIndex].ColumnName;
					// An empty column name is skipped rather than measured as "X", so it adds
					// nothing to that column's width.
					if(contents.Length == 0)
						continue;
					Point2d ext = Utils.GetTextExtents(info.HeaderTextStyle,
						contents,
						info.HeaderTextHeight);
					if (widths[colIndex] < ext.X + info.HorizontalPadding)
						widths[colIndex] = ext.X + info.HorizontalPadding;
				}
			}

			foreach(DataRow row in rows)
			{
				object[] values = row.ItemArray;
				for(int colIndex = 0; colIndex < values.Length; colIndex++)
				{
					string contents = values.GetValue(colIndex).ToString();
					if(contents.Length == 0)
						contents = "X";
					Point2d ext = Utils.GetTextExtents(info.DataTextStyle,
						contents,
						info.DataTextHeight);
					if (widths[colIndex] < ext.X + info.HorizontalPadding)
						widths[colIndex] = ext.X + info.HorizontalPadding;
				}
			}

			// We should also consider the title as an element of the first column.
			if (info.HasTitleRow && info.Title != null && info.Title.Length > 0)
			{
				Point2d ext = Utils.GetTextExtents(info.TitleTextStyle,
					info.Title,
					info.TitleTextHeight);
				// Only the title can widen the table after the per-column pass; any excess over
				// the summed widths is split evenly as in the other overloads.
				double titleWidth = ext.X + info.HorizontalPadding;
				double totalWidth = 0.0;
				foreach (double d in widths) 
					totalWidth += d;
				if (titleWidth > totalWidth)
				{
					// adjust the width proportionally;
					double diff = (titleWidth - totalWidth) / widths.Length;
					for (int i = 0; i < widths.Length; i++)
						widths[i] += diff;
				}
			}
			return widths;
		}
	}
}
