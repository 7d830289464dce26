/*
 * Drives the viewer through its window in the test's domain: picking a report and a date range,
 * paging, zooming, the group tree, finding text, refreshing, refusing a reversed range, and help
 * and about. Each test seeds a fresh database and scripts dialogs with When and the idle window
 * with Idle. It records what it sees into locals inside the steps and asserts after Run returns.
 */
using System;
using System.Linq;
using System.Windows.Forms;
using Galtarix.AscentCapture.ReportViewer;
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
					// Sorted, so the check does not depend on the order the list shows.
					astrTitles = Viewer.Find<ListBox>(f, "lstReports").Items.Cast<object>().Select(o => o.ToString()).OrderBy(s => s).ToArray();
					Viewer.Select(f, "Module Usage");
				})
				.When("ReportParametersForm", f =>
				{
					ComboBox cboRange = Viewer.Find<ComboBox>(f, "cboDateRange");
					// Today holds only the three Release starts seeded for today, so there is one
					// page of carol's rows.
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

		[Fact]
		public void PagesAreNavigatedZoomedGroupedSearchedAndRefreshed()
		{
			Install.Database();
			// The window's settings as a first start leaves them: page width, no group tree.
			new ReportViewerInfo { Zoom = 1, ShowGroup = false };
			var oSeen = new System.Collections.Generic.List<string>();
			// The current page, then + when Next is enabled and - when Previous is. "2+-" is a
			// middle page and "3-" the last of three.
			Func<ReportViewerForm, string> State = f => Viewer.ReportView(f).GetCurrentPageNumber() + (Viewer.Field<MenuItem>(f, "menuViewNext").Enabled ? "+" : "") + (Viewer.Field<MenuItem>(f, "menuViewPrevious").Enabled ? "-" : "");
			Viewer oViewer = new Viewer()
				.When("SelectReportForm", f => Viewer.Select(f, "Module Usage"))
				.When("ReportParametersForm", f => Viewer.Range(f, Install.March, Install.March.AddDays(2)))
				.Idle(f =>
				{
					oSeen.Add(State(f));
					Viewer.Click(f, "menuViewNext");
					oSeen.Add(State(f));
					Viewer.Click(f, "menuViewLast");
					oSeen.Add(State(f));
					Viewer.Click(f, "menuViewPrevious");
					oSeen.Add(State(f));
					Viewer.Click(f, "menuViewFirst");
					oSeen.Add(State(f));
					// Go To Page opens the SetValueForm handled by the next step. The Idle after
					// it waits for that dialog to close.
					Viewer.Click(f, "menuViewGoToPage");
				})
				.When("SetValueForm", f =>
				{
					// An empty page number and page 9 of 3 are refused and the dialog stays; page 3 is
					// shown. Typed into its box, as a user types it.
					TextBox txtValue = Viewer.Find<NumericUpDown>(f, "ctlValue").Controls.OfType<TextBox>().First();
					txtValue.Text = "";
					Viewer.Find<Button>(f, "cmdOK").PerformClick();
					txtValue.Text = "9";
					Viewer.Find<Button>(f, "cmdOK").PerformClick();
					// Set through the control itself rather than typed, this value is accepted and
					// page 3 is shown.
					Viewer.Find<NumericUpDown>(f, "ctlValue").Value = 3;
					Viewer.Find<Button>(f, "cmdOK").PerformClick();
				})
				.Idle(f =>
				{
					oSeen.Add(State(f));
					ComboBox cboZoom = Viewer.Find<ComboBox>(f, "cboZoom");
					// From page width, one zoom in gives 200% and two zoom outs then give 50%.
					Viewer.Click(f, "menuViewZoomIn");
					oSeen.Add(cboZoom.Text);
					Viewer.Click(f, "menuViewZoomOut");
					Viewer.Click(f, "menuViewZoomOut");
					oSeen.Add(cboZoom.Text);
					Viewer.Click(f, "menuViewZoomWholePage");
					oSeen.Add(cboZoom.Text);
					Viewer.Click(f, "menuViewShowGroup");
					TreeView oTree = Viewer.Find<TreeView>(Viewer.ReportView(f), "groupTree");
					// Each node is recorded with its Tag. Validation's 2 matches the page the
					// search below lands on.
					oSeen.Add(Viewer.ReportView(f).ToolPanelView + ":" + string.Join(",", oTree.Nodes.Cast<TreeNode>().Select(n => n.Text + "@" + n.Tag)));
					Viewer.Click(f, "menuViewFirst");
					Viewer.Click(f, "menuViewFindText");
				})
				.When("FindForm", f =>
				{
					// Lower case still finds the Validation rows, on page 2.
					Viewer.Find<TextBox>(f, "txtFind").Text = "validation";
					Viewer.Find<Button>(f, "cmdFindNext").PerformClick();
					oSeen.Add("found on " + Viewer.ReportView((ReportViewerForm)f.Owner).GetCurrentPageNumber());
					// A miss shows "The text was not found." and leaves the dialog open for
					// Cancel.
					Viewer.Find<TextBox>(f, "txtFind").Text = "no such text";
					Viewer.Find<Button>(f, "cmdFindNext").PerformClick();
					Viewer.Find<Button>(f, "cmdCancel").PerformClick();
				})
				.Idle(f => Viewer.Click(f, "menuViewRefresh"))
				.When("ReportParametersForm", f => Viewer.Range(f, Install.March, Install.March.AddHours(10)))
				.Idle(f =>
				{
					// Refresh asks for the range again. 00:00 to 10:00 on 1 March holds ten
					// starts, which fit on one page.
					oSeen.Add(State(f) + " of " + Viewer.Report(f).LastPage);
					f.Close();
				});
			oViewer.Run();
			Assert.Equal(new[] { "1+", "2+-", "3-", "2+-", "1+", "3-", "200%", "50%", "Whole Page", "GroupTree:Export@1,Scan@1,Validation@2", "found on 2", "1 of 1" }, oSeen);
			Assert.Equal(new[] { "Enter a number from 1 to 3.", "Enter a number from 1 to 3.", "The text was not found." }, oViewer.Messages);
		}

		[Fact]
		public void ACustomRangeWhoseEndIsBeforeItsStartIsRefused()
		{
			Install.Database();
			string strShown = null;
			Viewer oViewer = new Viewer()
				.When("SelectReportForm", f => Viewer.Select(f, "Batch Summary"))
				.When("ReportParametersForm", f =>
				{
					// The reversed range is refused with a message and the dialog stays open, so
					// the second call on the same form is accepted.
					Viewer.Range(f, Install.March.AddDays(5), Install.March);
					Viewer.Range(f, Install.March.AddDays(2), Install.March.AddDays(5).AddHours(12));
				})
				.Idle(f =>
				{
					// Batches 3 to 6 were created on 3 to 6 March at 06:00. They come in batch
					// class order: Invoices 3 and 5, then Orders 4 and 6.
					strShown = string.Join(",", Viewer.Report(f).CrystalDocument.Rows.Select(r => r[1])) + " | " + Viewer.Report(f).CrystalDocument.RangeLine;
					f.Close();
				});
			oViewer.Run();
			Assert.Equal(new[] { "The end of the date range must come after its start." }, oViewer.Messages);
			Assert.Equal("Batch 3,Batch 5,Batch 4,Batch 6 | Batches created: " + Install.March.AddDays(2) + " - " + Install.March.AddDays(5).AddHours(12), strShown);
		}

		[Fact]
		public void HelpAndAboutAreShown()
		{
			Install.Database();
			string strAbout = null;
			Viewer oViewer = new Viewer()
				.When("SelectReportForm", f => Viewer.Find<Button>(f, "cmdCancel").PerformClick())
				.Idle(f =>
				{
					// Help Topics shows no message box, as the empty Messages shows. About opens
					// the dialog handled by the next step.
					Viewer.Click(f, "menuHelpTopics");
					Viewer.Click(f, "menuHelpAbout");
				}, false)
				.When("AboutBoxForm", f =>
				{
					strAbout = f.Text;
					f.Close();
				})
				.Idle(f => f.Close(), false);
			oViewer.Run();
			Assert.False(string.IsNullOrEmpty(strAbout));
			Assert.Empty(oViewer.Messages);
		}
	}
}
