// Stand-in for the report engine's export (part of the CrystalDecisions report document): writes a
// report's pages plainly in the chosen format.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using CrystalDecisions.CrystalReports.Engine;

namespace CrystalDecisions.Shared
{
	internal static class ReportExport
	{
		internal static void Write(ReportDocument oReport, ExportFormatType eFormat, string strFileName)
		{
			List<List<string>> oPages = Enumerable.Range(1, oReport.PageCount).Select(oReport.PageLines).ToList();
			switch (eFormat)
			{
				case ExportFormatType.CrystalReport:
					// The report itself; its data is read again when it is opened.
					if (!string.Equals(Path.GetFullPath(oReport.FilePath), Path.GetFullPath(strFileName)))
					{
						File.Copy(oReport.FilePath, strFileName, true);
					}
					break;
				case ExportFormatType.PortableDocFormat:
					File.WriteAllBytes(strFileName, Pdf(oPages, oReport.Orientation == PaperOrientation.Landscape));
					break;
				// Crystal Reports writes a binary Excel workbook for this format and for
				// ExcelRecord, but this stub writes plain tab-separated text lines instead, under
				// whatever file name is given.
				case ExportFormatType.Excel:
					// Every page's lines, tab-separated.
					File.WriteAllLines(strFileName, oPages.SelectMany(p => p));
					break;
				case ExportFormatType.ExcelRecord:
					// The records alone: the headings and the rows.
					File.WriteAllLines(strFileName, new[] { string.Join("\t", oReport.Columns) }.Concat(oReport.Rows.Select(r => string.Join("\t", r))));
					break;
				case ExportFormatType.RichText:
				case ExportFormatType.EditableRTF:
				case ExportFormatType.WordForWindows:
					// Rich text; the page layout (a page break after each page) in RichText only.
					File.WriteAllText(strFileName, Rtf(oPages, eFormat == ExportFormatType.RichText), Encoding.ASCII);
					break;
				default:
					throw new ArgumentException("Unknown export format " + eFormat + ".");
			}
		}

		private static string Rtf(List<List<string>> oPages, bool bPageBreaks)
		{
			StringBuilder oRtf = new StringBuilder(@"{\rtf1\ansi\deff0{\fonttbl{\f0 Courier New;}}\fs18 ");
			for (int i = 0; i < oPages.Count; i++)
			{
				foreach (string strLine in oPages[i])
				{
					foreach (char c in strLine)
					{
						oRtf.Append(c == '\\' || c == '{' || c == '}' ? "\\" + c : c == '\t' ? @"\tab " : c > 127 ? @"\u" + (int)c + "?" : c.ToString());
					}
					oRtf.Append("\\par\r\n");
				}
				if (bPageBreaks && i < oPages.Count - 1)
				{
					oRtf.Append("\\page\r\n");
				}
			}
			return oRtf.Append('}').ToString();
		}

		/// <summary>A PDF with one page of Courier text for each report page.</summary>
		private static byte[] Pdf(List<List<string>> oPages, bool bLandscape)
		{
			int nWidth = bLandscape ? 792 : 612, nHeight = bLandscape ? 612 : 792;
			List<string> oObjects = new List<string> { "<< /Type /Catalog /Pages 2 0 R >>", null, "<< /Type /Font /Subtype /Type1 /BaseFont /Courier >>" };
			List<int> oPageIds = new List<int>();
			foreach (List<string> oLines in oPages)
			{
				StringBuilder oText = new StringBuilder("BT /F1 9 Tf 11 TL 36 " + (nHeight - 48) + " Td\n");
				foreach (string strLine in oLines)
				{
					oText.Append('(').Append(strLine.Replace("\\", "\\\\").Replace("(", "\\(").Replace(")", "\\)").Replace("\t", "    ")).Append(") Tj T*\n");
				}
				oText.Append("ET");
				oObjects.Add("<< /Length " + Encoding.ASCII.GetByteCount(oText.ToString()) + " >>\nstream\n" + oText + "\nendstream");
				oObjects.Add("<< /Type /Page /Parent 2 0 R /MediaBox [0 0 " + nWidth + " " + nHeight + "] /Resources << /Font << /F1 3 0 R >> >> /Contents " + oObjects.Count + " 0 R >>");
				oPageIds.Add(oObjects.Count);
			}
			oObjects[1] = "<< /Type /Pages /Kids [" + string.Join(" ", oPageIds.Select(n => n + " 0 R")) + "] /Count " + oPageIds.Count + " >>";
			StringBuilder oPdf = new StringBuilder("%PDF-1.4\n");
			List<int> oOffsets = new List<int>();
			for (int i = 0; i < oObjects.Count; i++)
			{
				oOffsets.Add(Encoding.ASCII.GetByteCount(oPdf.ToString()));
				oPdf.Append(i + 1).Append(" 0 obj\n").Append(oObjects[i]).Append("\nendobj\n");
			}
			int nXref = Encoding.ASCII.GetByteCount(oPdf.ToString());
			oPdf.Append("xref\n0 ").Append(oObjects.Count + 1).Append("\n0000000000 65535 f \n");
			foreach (int nOffset in oOffsets)
			{
				oPdf.Append(nOffset.ToString("D10")).Append(" 00000 n \n");
			}
			oPdf.Append("trailer\n<< /Size ").Append(oObjects.Count + 1).Append(" /Root 1 0 R >>\nstartxref\n").Append(nXref).Append("\n%%EOF\n");
			return Encoding.ASCII.GetBytes(oPdf.ToString());
		}
	}
}
