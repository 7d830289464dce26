/*
 * Tests deleting statistics, first through the viewer's menu in the test's own domain and then
 * from the console in domains of their own. Each test seeds a fresh database with
 * Install.Database, lets the program delete, and reads the row counts back with Counts after Run
 * returns. The expected counts follow from the seeded rows. The Delete Statistics dialog and its
 * confirmations are answered by the Viewer script.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Xunit;

namespace ReportViewer.Tests
{
	public class DeleteStatsTests
	{
		/// <summary>
		/// The row counts of the four statistics tables in a fixed order. The seeded database gives
		/// "48,8,8,1": 45 March starts plus 3 of today, 8 batches, 8 passes and 1 audit row.
		/// </summary>
		private static string Counts()
		{
			return string.Join(",", new[] { "StatsModuleLaunch", "StatsBatch", "StatsBatchModule", "StatsAdministrative" }.Select(Install.Count));
		}

		/// <summary>
		/// Dismisses the report choice shown at start, so the main window goes idle without a
		/// report. That is why the Idle steps pass false for pages.
		/// </summary>
		private static void Cancel(Form frmDialog)
		{
			Viewer.Find<Button>(frmDialog, "cmdCancel").PerformClick();
		}

		[Fact]
		public void TheAdministratorDeletesStatisticsThroughADayThenAll()
		{
			Install.Database();
			string strThrough = null, strAll = null;
			Viewer oViewer = new Viewer()
				.When("SelectReportForm", Cancel)
				.Idle(f => Viewer.Click(f, "menuToolsDeleteStats"), false)
				.When("DeleteStatsForm", f =>
				{
					// The 15:00 is ignored: 24 starts are left, those from 2 March on, so rows up
					// to 23:30 on the chosen day go as well.
					Viewer.Find<DateTimePicker>(f, "ctlDeleteThru").Value = Install.March.AddHours(15);
					Viewer.Find<Button>(f, "cmdDelete").PerformClick();
				})
				.Idle(f =>
				{
					strThrough = Counts();
					Viewer.Click(f, "menuToolsDeleteStats");
				}, false)
				.When("DeleteStatsForm", f =>
				{
					Viewer.Find<RadioButton>(f, "optAll").Checked = true;
					Viewer.Find<Button>(f, "cmdDelete").PerformClick();
				})
				.Idle(f =>
				{
					strAll = Counts();
					f.Close();
				}, false);
			// The two confirmations are Yes/No boxes and the answer queue is empty, so both are
			// answered Yes.
			oViewer.Run();
			// Through 1 March, the whole day: the module starts of its 24 hours, its batch and pass, the audit line.
			Assert.Equal("24,7,7,0", strThrough);
			Assert.Equal("0,0,0,0", strAll);
			Assert.Equal(new[] { "Delete the statistics recorded on or before " + Install.March.ToShortDateString() + "?", "Delete all statistics?" }, oViewer.Messages);
			Assert.Contains("The statistics through " + Install.March.ToShortDateString() + " were deleted.", Install.ErrorLog);
		}

		[Fact]
		public void TheConsoleModeDeletesWhatIsOlderThanTheDaysToKeepInStepsWithItsLog()
		{
			Install.Database();
			// One second back, so that a log written during the run's first second still counts as
			// newer.
			DateTime dtmStart = DateTime.Now.AddSeconds(-1);
			// Profiles are off here, so the empty user and password pass. NumRecords and
			// StepRecords set the first step's size and its growth.
			Viewer.InOwnDomain().Run("-DeleteStats", "-RemainDay:1", "-t:60", "-u:", "-p:", "-NumRecords:5", "-StepRecords:3");
			// Today's three module starts stay; March's 62 rows go.
			Assert.Equal("3,0,0,0", Counts());
			string strLog = Directory.GetFiles(Path.GetTempPath(), "DeleteStats_*.log").Where(s => File.GetLastWriteTime(s) >= dtmStart).OrderBy(s => s).Last();
			// Each line's first 21 characters are cut off, leaving the message text.
			string[] astrLines = File.ReadAllLines(strLog).Select(s => s.Substring(21)).ToArray();
			// 62 = 45 March starts + 8 batches + 8 passes + 1 audit row. Today's three starts are
			// not counted.
			Assert.Equal("62 statistics records left to delete.", astrLines.First());
			Assert.Equal("0 statistics records left to delete.", astrLines.Last());
			// Batches of 5 that grow by 3 while they are quick: 5, 8, 11, ... rows a step.
			Assert.Contains("57 statistics records left to delete.", astrLines);
		}

		[Fact]
		public void TheConsoleModeRefusesBadValuesAWrongLogonAndAUserWhoIsNoAdministrator()
		{
			Install.Database(true);
			Viewer oViewer = Viewer.InOwnDomain();
			// Both bad values are written to the console, and nothing is deleted.
			oViewer.Run("-DeleteStats", "-RemainDay:-3", "-t:soon", "-u:Admin", "-p:\"admin pw\"");
			Assert.Equal(new[] { "", "The value of the parameter RemainDay is not valid: \"-3\".", "The value of the parameter t is not valid: \"soon\"." }, oViewer.Output.TrimEnd().Split(new[] { Environment.NewLine }, StringSplitOptions.None));
			Viewer.InOwnDomain().Run("-DeleteStats", "-RemainDay:0", "-t:0", "-u:operator", "-p:wrong");
			Assert.Contains("The logon failed.", Install.ErrorLog);
			Viewer.InOwnDomain().Run("-DeleteStats", "-RemainDay:0", "-t:0", "-u:operator", "-p:\"op pw\"");
			// Searching only after the failed logon checks that the refusal came second.
			Assert.Contains("You have no right to view the reports.", Install.ErrorLog.Substring(Install.ErrorLog.IndexOf("The logon failed.")));
			Assert.Equal("48,8,8,1", Counts());
		}
	}
}
