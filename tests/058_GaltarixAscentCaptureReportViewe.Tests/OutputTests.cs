/*
 * Prints and exports the Batch Processing report for 1 to 11 March. The print dialog opened from
 * the menu is read and then cancelled. The report is then exported through the save dialog twice,
 * as PDF and as a data-only Excel worksheet, and both outputs are read back.
 */
using System;
using System.Drawing.Printing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Galtarix.AscentCapture.ReportViewer;
using Xunit;

namespace ReportViewer.Tests
{
	public class OutputTests
	{
		private static Control[] All(Control oParent)
		{
			// Every descendant at any depth, each parent before its children.
			return oParent.Controls.Cast<Control>().SelectMany(c => new[] { c }.Concat(All(c))).ToArray();
		}

		/// <summary>In the save dialog: the file type whose text holds strType, the file name, Save.</summary>
		private static void Save(Form frmDialog, string strType, string strFile)
		{
			ComboBox[] acbo = All(frmDialog).OfType<ComboBox>().ToArray();
			// The type box is the combo that lists the (*.rpt) format. The name box is the last
			// other combo that can be typed into.
			ComboBox cboType = acbo.First(c => c.Items.Cast<object>().Any(o => o.ToString().Contains("(*.rpt)")));
			cboType.SelectedIndex = cboType.Items.Cast<object>().Select(o => o.ToString()).ToList().FindIndex(s => s.StartsWith(strType));
			acbo.Last(c => c != cboType && c.DropDownStyle != ComboBoxStyle.DropDownList).Text = strFile;
			// The & is removed because it marks the access key in the button text.
			All(frmDialog).OfType<Button>().First(b => b.Text.Replace("&", "") == "Save").PerformClick();
		}

		[Fact]
		public void PrintIsFollowedToThePrintDialogAndExportWritesTwoFormats()
		{
			Install.Database();
			string strDir = Path.Combine(Install.ServerPath, "Export" + Guid.NewGuid().ToString("N"));
			Directory.CreateDirectory(strDir);
			string strPrint = null;
			Viewer oViewer = new Viewer()
				.When("SelectReportForm", f => Viewer.Select(f, "Batch Processing"))
				.When("ReportParametersForm", f => Viewer.Range(f, Install.March, Install.March.AddDays(10)))
				.Idle(f => Viewer.Click(f, "menuFilePrint"))
				.When("DialogForm", f =>
				{
					// Read from the main window's private field while the dialog is open; then
					// Cancel, so nothing is printed.
					PrintDialog oDialog = Viewer.Field<PrintDialog>(f.Owner, "m_oPrintDialog");
					strPrint = oDialog.Document.DocumentName + "|" + oDialog.Document.DefaultPageSettings.Landscape + "|" + oDialog.PrinterSettings.FromPage + "-" + oDialog.PrinterSettings.ToPage;
					All(f).OfType<Button>().First(b => b.Text == "Cancel").PerformClick();
				})
				.Idle(f => Viewer.Click(f, "menuFileExport"))
				.When("DialogForm", f => Save(f, "PDF", Path.Combine(strDir, "processing.pdf")))
				.Idle(f => Viewer.Click(f, "menuFileExport"))
				.When("DialogForm", f => Save(f, "Excel worksheet, data only", Path.Combine(strDir, "processing.xls")))
				.Idle(f => f.Close());
			oViewer.Run();
			Assert.Equal("Batch Processing|True|1-1", strPrint);
			Assert.Equal(new[] { "The report was exported.", "The report was exported." }, oViewer.Messages);
			string strPdf = File.ReadAllText(Path.Combine(strDir, "processing.pdf"));
			Assert.StartsWith("%PDF-1.4", strPdf);
			Assert.Contains("(Batch Processing) Tj", strPdf);
			Assert.Contains("(Scan    Batch 4    ", strPdf);
			string[] astrRows = File.ReadAllLines(Path.Combine(strDir, "processing.xls"));
			Assert.Equal("ModuleName\tBatchName\tStartDateTime\tEndDateTime\tPagesScanned", astrRows[0]);
			// Columns 2 and 3, the dates, are dropped. For example, batch 3 was seeded with pass
			// L2, whose module is Export (2 % 3), and 2 + 3 = 5 pages.
			Assert.Equal(new[] { "Export\tBatch 3\t5", "Export\tBatch 6\t8", "Scan\tBatch 1\t3" }, astrRows.Skip(1).Take(3).Select(s => string.Join("\t", s.Split('\t').Where((c, i) => i != 2 && i != 3))));
			// The header plus one row for each of the eight seeded passes, all inside the range.
			Assert.Equal(9, astrRows.Length);
		}
	}
}
