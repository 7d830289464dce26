using System;
using System.Linq;
using System.Windows.Forms;
using Xunit;

namespace ReportViewer.Tests
{
	public class ViewerTests
	{
		[Fact]
		public void StartListsTheReportsAndShowsTheSelectedOneForAPresetRange()
		{
			Install.Database();
			string[] astrTitles = null, astrRows = null;
			int nPages = 0;
			Viewer oViewer = new Viewer()
				.When("SelectReportForm", f =>
				{
					astrTitles = Viewer.Find<ListBox>(f, "lstReports").Items.Cast<object>().Select(o => o.ToString()).OrderBy(s => s).ToArray();
					Viewer.Select(f, "Module Usage");
				})
				.When("ReportParametersForm", f =>
				{
					ComboBox cboRange = Viewer.Find<ComboBox>(f, "cboDateRange");
					cboRange.SelectedIndex = cboRange.Items.Cast<object>().Select(o => o.ToString()).ToList().IndexOf("Today");
					Viewer.Find<Button>(f, "cmdOK").PerformClick();
				})
				.Idle(f =>
				{
					nPages = Viewer.Report(f).LastPage;
					astrRows = Viewer.Report(f).CrystalDocument.Rows.Select(r => r[0] + "|" + r[2]).ToArray();
					f.Close();
				});
			oViewer.Run();
			Assert.Equal(new[] { "Administration Audit", "Batch Processing", "Batch Summary", "Form Types", "Module Totals", "Module Usage" }, astrTitles);
			Assert.Equal(1, nPages);
			Assert.Equal(new[] { "Release|carol", "Release|carol", "Release|carol" }, astrRows);
			Assert.Empty(oViewer.Messages);
		}
	}
}
