// Stand-in for the report engine's page drawing: a report page's title, date range, column
// headings, rows and page number, on the viewer or a printer.
using System.Drawing;
using System.Linq;
using CrystalDecisions.CrystalReports.Engine;

namespace CrystalDecisions.Windows.Forms
{
	internal static class PageRenderer
	{
		/// <summary>Draws the page into the bounds; the row with index nMarkedRow (in the report) is marked.</summary>
		internal static void Draw(Graphics oGraphics, ReportDocument oReport, int nPage, Rectangle oBounds, int nMarkedRow)
		{
			using (Font oTitle = new Font(FontFamily.GenericSansSerif, 16, FontStyle.Bold))
			using (Font oText = new Font(FontFamily.GenericSansSerif, 9))
			using (Font oBold = new Font(FontFamily.GenericSansSerif, 9, FontStyle.Bold))
			{
				float y = oBounds.Top;
				oGraphics.DrawString(oReport.Title, oTitle, Brushes.Black, oBounds.Left, y);
				y += 32;
				oGraphics.DrawString(oReport.RangeLine, oText, Brushes.Black, oBounds.Left, y);
				y += 28;
				string[] astrColumns = oReport.Columns ?? new string[0];
				float fColumn = astrColumns.Length == 0 ? oBounds.Width : (float)oBounds.Width / astrColumns.Length;
				for (int i = 0; i < astrColumns.Length; i++)
				{
					oGraphics.DrawString(astrColumns[i], oBold, Brushes.Black, oBounds.Left + i * fColumn, y);
				}
				y += 20;
				oGraphics.DrawLine(Pens.Black, oBounds.Left, y, oBounds.Right, y);
				int nRow = (nPage - 1) * oReport.RowsPerPage;
				foreach (string[] astrRow in oReport.PageRows(nPage))
				{
					if (nRow++ == nMarkedRow)
					{
						oGraphics.FillRectangle(Brushes.LightSteelBlue, oBounds.Left, y + 2, oBounds.Width, 18);
					}
					for (int i = 0; i < astrRow.Length; i++)
					{
						oGraphics.DrawString(astrRow[i], oText, Brushes.Black, oBounds.Left + i * fColumn, y + 3);
					}
					y += 20;
				}
				oGraphics.DrawString(oReport.PageLines(nPage).Last(), oText, Brushes.Black, oBounds.Left, oBounds.Bottom - 16);
			}
		}
	}
}
