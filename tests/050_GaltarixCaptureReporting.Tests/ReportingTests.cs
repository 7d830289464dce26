/*
 * Starts each scripted module in a fresh job, with reporting and user tracking switched as the
 * test needs. It then reads the statistics database back through the same job and compares the
 * rows, each flattened to its columns joined by a bar. Events, which several tests share, lists
 * the edit and action events in time order. Empty columns appear as nothing between bars, which is
 * why some expected rows end in runs of bars.
 */
using System;
using Galtarix.Capture.ReportingCom.Interfaces;
using Xunit;

namespace CaptureReporting.Tests
{
	public class ReportingTests
	{
		private const string Events = "SELECT EventName, Param1, Param2, Param3 FROM StatsReportingEvent ORDER BY EventDateTime";

		[Fact]
		public void AdminSessionWritesAuditRowsAndTheEnginesRecords()
		{
			// Reporting and user tracking are both on, so the administrative rows carry audit
			// columns as well as the events.
			AdministrationModule oModule = Job.Start<AdministrationModule>(true, true);
			oModule.Run();

			// One row per call in Run, in call order, each with its numeric action key and up to
			// four parameters; the unused ones are empty.
			Assert.Equal(new[] { "2|bob|Bob||", "1|alice|Alice||", "101|Invoices|||", "106|Invoices|Supplier invoices||", "201|carol|||", "105|Supplier invoices|invoices.cab||", "3||||" },
				oModule.Rows("SELECT ActionKey, Param1, Param2, Param3, Param4 FROM StatsAdministrative ORDER BY ActionDateTime"));
			string[] astrAudit = oModule.Rows("SELECT ModuleName, ModuleUniqueID, UserID, StationID, SiteID, SiteName, MachineName, WindowsUserID FROM StatsAdministrative");
			// Each audit row begins with the session's module, user, station and site, then the
			// machine name, then a Windows user ID that starts with the machine name and a
			// backslash. Only that prefix is fixed, so StartsWith is used.
			Assert.All(astrAudit, s => Assert.StartsWith("Administration|Admin.exe|alice|ST-1|1|Head office|" + Environment.MachineName + "|" + Environment.MachineName + "\\", s));
			Assert.Equal(new[] { "Logon|bob|Bob|0", "Logon|alice|Alice|1", "BatchClassCreate|Invoices||", "BatchClassRename|Invoices|Supplier invoices|",
				"UserCreate|carol||", "BatchClassExport|Supplier invoices||invoices.cab", "Logoff|||" }, oModule.Rows(Events));
			// The CASE turns a set end time into 1, so a single launch row that was closed is
			// expected.
			Assert.Equal(new[] { "Administration|ST-1|alice|1" }, oModule.Rows("SELECT ModuleName, StationID, UserID, CASE WHEN EndDateTime IS NULL THEN 0 ELSE 1 END FROM StatsModuleLaunch"));
		}

		[Fact]
		public void RuntimeSessionRecordsTheBatchItsEditsAndItsClose()
		{
			ValidationModule oModule = Job.Start<ValidationModule>(true, false);
			oModule.Run(BatchState.Completed);

			// The session type gains ",Attended" only when the test process runs interactively, so
			// the expected row depends on the environment.
			string strAttended = Environment.UserInteractive ? ",Attended" : "";
			Assert.Equal(new[] { ValidationModule.BatchId + "|Batch 1|Invoices|Supplier invoices|Monday's post|5|Validation" + strAttended + "|1|Completed" },
				oModule.Rows("SELECT BatchID, BatchName, BatchClassName, BatchClassDescription, Description, Priority, SessionType, Created, State FROM StatsReportingBatch WHERE EndDateTime IS NOT NULL"));
			Assert.Equal(new[] { "CreateDocument|" + ValidationModule.Doc1 + "||", "CreateDocument|" + ValidationModule.Doc2 + "||",
				"MergeDocument|" + ValidationModule.Doc2 + "|" + ValidationModule.Doc1 + "|" + ValidationModule.Page2, "DeleteDocument|" + ValidationModule.Doc3 + "||",
				"RotatePage|" + ValidationModule.Page1 + "|" + ValidationModule.Doc1 + "|", "ReplacePage|" + ValidationModule.Page2 + "|" + ValidationModule.Doc1 + "|" }, oModule.Rows(Events));
			// Only Doc1 was passed to the close, so it alone has a document row, with IsCompleted
			// stored as 1.
			Assert.Equal(new[] { ValidationModule.Doc1 + "|Invoice|Invoice form|1" }, oModule.Rows("SELECT DocumentID, DocumentClassName, FormTypeName, IsCompleted FROM StatsReportingDocument"));
			Assert.Equal(new[] { ValidationModule.Page1 + "|" + ValidationModule.Doc1, ValidationModule.Page2 + "|" + ValidationModule.Doc1, ValidationModule.Page3 + "|" },
				oModule.Rows("SELECT PageID, DocumentID FROM StatsReportingPage ORDER BY PageID"));
			// Ordered by name, Amount comes before Supplier. The batch field has no document ID,
			// key strokes or validity, so those columns are empty.
			Assert.Equal(new[] { ValidationModule.Doc1 + "|Amount|12.50|5|1", "|Supplier|ACME||" },
				oModule.Rows("SELECT DocumentID, Name, Value, KeyStrokes, IsValid FROM StatsReportingField ORDER BY Name"));
			Assert.Equal(new[] { "Validation|ST-2|alice|1" }, oModule.Rows("SELECT ModuleName, StationID, UserID, CASE WHEN EndDateTime IS NULL THEN 0 ELSE 1 END FROM StatsModuleLaunch"));
		}

		[Fact]
		public void WithReportingOffNothingIsRecorded()
		{
			// Each module runs in its own job with reporting off, and both jobs then find every
			// listed statistics table empty.
			AdministrationModule oAdmin = Job.Start<AdministrationModule>(false, false);
			oAdmin.Run();
			ValidationModule oRuntime = Job.Start<ValidationModule>(false, false);
			oRuntime.Run(BatchState.Completed);

			foreach (Job oJob in new Job[] { oAdmin, oRuntime })
			{
				foreach (string strTable in new[] { "StatsAdministrative", "StatsModuleLaunch", "StatsReportingBatch", "StatsReportingEvent" })
				{
					Assert.Equal(new[] { "0" }, oJob.Rows("SELECT COUNT(*) FROM " + strTable));
				}
			}
		}

		[Fact]
		public void AStateThatReportingDoesNotKnowLeavesTheBatchOpenAfterItsEdits()
		{
			ValidationModule oModule = Job.Start<ValidationModule>(true, false);

			// Ready is rejected with ArgumentException at the close. The batch row keeps no end
			// time or state, while all six edit events written before the close remain.
			Assert.Throws<ArgumentException>(() => oModule.Run(BatchState.Ready));
			Assert.Equal(new[] { "|" }, oModule.Rows("SELECT EndDateTime, State FROM StatsReportingBatch"));
			Assert.Equal(6, oModule.Rows(Events).Length);
		}
	}
}
