/*
 * Scripts two capture modules as jobs that run inside their own application domains.
 * AdministrationModule opens an administration session and makes a fixed sequence of logon,
 * batch-class and user calls. ValidationModule opens a runtime session, creates one batch, edits
 * it and closes it in a state the caller chooses. The session details and the order of calls here
 * are exactly what the reporting tests expect to find in the statistics rows.
 */
using Galtarix.Capture.ReportingCom;
using Galtarix.Capture.ReportingCom.Interfaces;

namespace CaptureReporting.Tests
{
	/// <summary>What the administration module does through part 051 (the README's example).</summary>
	public class AdministrationModule : Job
	{
		public void Run()
		{
			ISessionInfo oInfo = new SessionInfo { SiteId = 1, SiteName = "Head office", Station = "ST-1", ModuleId = "Admin.exe", ModuleName = "Administration", UserId = "alice", UserName = "Alice" };
			IAdminSession oAdmin = new AdminSession();
			// Open comes before every action, and Logoff then Close end the session. The third
			// Logon argument shows up as 0 or 1 in the event rows.
			oAdmin.Open(oInfo);
			oAdmin.Logon("bob", "Bob", false);
			oAdmin.Logon("alice", "Alice", true);
			oAdmin.BatchClassCreate("Invoices");
			// The rename uses the class's old name, and the later export uses the new one.
			oAdmin.BatchClassRename("Invoices", "Supplier invoices");
			oAdmin.UserCreate("carol");
			oAdmin.BatchClassExport("Supplier invoices", "invoices.cab");
			oAdmin.Logoff();
			oAdmin.Close();
		}
	}

	/// <summary>What a validation module does through part 051 with one batch (the README's example).</summary>
	public class ValidationModule : Job
	{
		/// <summary>
		/// Fixed identifiers let the tests spell out the expected rows. Doc3 is deleted without
		/// ever being created, and Page3 ends up as a loose page with no document.
		/// </summary>
		public const string BatchId = "{5f0c6e1a-0000-4000-8000-000000000001}";
		public const string Doc1 = "{d0c00000-0000-4000-8000-000000000001}";
		public const string Doc2 = "{d0c00000-0000-4000-8000-000000000002}";
		public const string Doc3 = "{d0c00000-0000-4000-8000-000000000003}";
		public const string Page1 = "{9a9e0000-0000-4000-8000-000000000001}";
		public const string Page2 = "{9a9e0000-0000-4000-8000-000000000002}";
		public const string Page3 = "{9a9e0000-0000-4000-8000-000000000003}";

		public void Run(BatchState eState)
		{
			ISessionInfo oInfo = new SessionInfo { SiteId = 1, SiteName = "Head office", Station = "ST-2", ModuleId = "Index.exe", ModuleName = "Validation", UserId = "alice", UserName = "Alice" };
			IRuntimeSession oRuntime = new RuntimeSession();
			oRuntime.OpenSession(oInfo);
			IBatchInfo oBatch = new BatchInfo { Id = BatchId, Name = "Batch 1", ClassName = "Invoices", ClassDescription = "Supplier invoices", Description = "Monday's post", Priority = 5 };
			// The try block makes CloseSession run even when closing the batch throws, as it does
			// for a state that reporting rejects.
			IBatchSession oSession = oRuntime.CreateBatch(oBatch);
			try
			{
				IBatchEditSession oEdit = oSession.GetEditSession();
				oEdit.CreateDocument(Doc1);
				oEdit.CreateDocument(Doc2);
				IPageCollection oMerged = new PageCollection();
				oMerged.AddPage(Page2);
				// Doc2 is merged into Doc1 along with Page2, and Page2 is replaced in Doc1
				// afterwards. The events record these edits in this order.
				oEdit.MergeDocument(Doc2, Doc1, oMerged);
				oEdit.DeleteDocument(Doc3, new PageCollection());
				oEdit.RotatePage(Page1, Doc1);
				oEdit.ReplacePage(Page2, Doc1);

				// The close passes batch fields, completed documents with their pages and index
				// fields, and loose pages separately. The field with no document ID in the results
				// is this batch-level one.
				IBatchFieldCollection oFields = new BatchFieldCollection();
				oFields.AddBatchField("Supplier", "ACME");
				IDocumentCollection oDocuments = new DocumentCollection();
				IDocument oDocument = oDocuments.AddDocument(Doc1);
				oDocument.DocumentClassName = "Invoice";
				oDocument.FormTypeName = "Invoice form";
				oDocument.IsCompleted = true;
				oDocument.AddPage(Page1);
				oDocument.AddPage(Page2);
				IIndexField oAmount = oDocument.AddField("Amount", "12.50");
				oAmount.KeyStrokes = 5;
				oAmount.IsValid = true;
				IPageCollection oLoose = new PageCollection();
				oLoose.AddPage(Page3);
				// eState decides how the batch is recorded. An unaccepted state throws here, after
				// the edit events have already been written.
				oSession.Close(eState, oFields, oLoose, oDocuments);
			}
			finally
			{
				oRuntime.CloseSession();
			}
		}
	}
}
