/*
 * Declares the shapes that callers fill and the session objects that record them in the reporting
 * engine of Reporting.cs. ISessionInfo and ISessionType describe who runs a module and how.
 * IBatchInfo, IDocument, IField, IPage and IBatchField describe a batch. ISession, IBatchSession,
 * IEdit and IAdminSession turn these into database rows. A caller gets an ISession from
 * Reporting.Open, then calls CreateBatch or OpenBatch to get an IBatchSession. GetEditSession on
 * that batch gives the IEdit for edits, and Close hands over the final state, pages, documents and
 * batch fields. The data objects come from the Reporting.Create methods, and every property is
 * settable so callers fill them in after creation.
 */
using System.Collections.Generic;

namespace Galtarix.Reporting.Integration
{
	// The reporting engine's objects as part 050 calls them.
	public interface ISessionInfo
	{
		string ModuleId { get; set; }
		/// <summary>
		/// Session writes ModuleName, Station and UserId into the StatsModuleLaunch row it inserts
		/// when it is created.
		/// </summary>
		string ModuleName { get; set; }
		int SiteId { get; set; }
		string SiteName { get; set; }
		string Station { get; set; }
		string UserId { get; set; }
		string UserName { get; set; }
	}

	/// <summary>
	/// SessionType.ToString joins the flags that are set with commas, and that string goes into the
	/// SessionType column of the batch row; with no flag set it is an empty string.
	/// </summary>
	public interface ISessionType
	{
		bool IsAutomaticClassification { get; set; }
		bool IsCorrection { get; set; }
		bool IsRecognition { get; set; }
		bool IsValidation { get; set; }
		bool IsAttended { get; set; }
	}

	/// <summary>
	/// Copied into the StatsReportingBatch row when the batch is created or opened, with Id stored
	/// as BatchID and Class as BatchClassName.
	/// </summary>
	public interface IBatchInfo
	{
		string Id { get; set; }
		string Name { get; set; }
		int Priority { get; set; }
		string Class { get; set; }
		string ClassDescription { get; set; }
		string Description { get; set; }
	}

	/// <summary>
	/// Written at batch close into StatsReportingField with only BatchSessionID, Name and Value, so
	/// a batch field carries no DocumentID.
	/// </summary>
	public interface IBatchField
	{
		string Name { get; set; }
		string Value { get; set; }
	}

	/// <summary>
	/// Written once per document field when the batch closes; IsValid is stored as 1 or 0 and the
	/// other values as given.
	/// </summary>
	public interface IField
	{
		string Name { get; set; }
		string Value { get; set; }
		int RowId { get; set; }
		int KeyStrokes { get; set; }
		bool IsValid { get; set; }
		int Confidence { get; set; }
		int ConfidentChars { get; set; }
	}

	/// <summary>
	/// Only the id is stored; a loose page gets a null DocumentID in StatsReportingPage.
	/// </summary>
	public interface IPage
	{
		string Id { get; set; }
	}

	public interface IDocument
	{
		string Id { get; set; }
		string Class { get; set; }
		string FormType { get; set; }
		int Confidence { get; set; }
		bool IsConfident { get; set; }
		bool IsCompleted { get; set; }
		/// <summary>
		/// Document creates both lists empty and they are get-only, so callers add to them instead
		/// of assigning new lists.
		/// </summary>
		List<IField> Fields { get; }
		/// <summary>The ids of the document's pages.</summary>
		List<string> Pages { get; }
	}

	/// <summary>
	/// BatchSession.Close stores the member name from ToString, so renaming a member changes the
	/// text written to the State column.
	/// </summary>
	public enum BatchState
	{
		InteractiveScanning, Completed, Rejected, BackgroundScanning, Deleted, Archived, Recognized, Transferred
	}

	/// <summary>A runtime session: the batches that a module creates or opens.</summary>
	public interface ISession
	{
		/// <summary>
		/// CreateBatch stores Created = 1 and OpenBatch stores Created = 0; apart from that flag
		/// the two do the same.
		/// </summary>
		IBatchSession CreateBatch(IBatchInfo info, ISessionType type);
		IBatchSession OpenBatch(IBatchInfo info, ISessionType type);
	}

	public interface IBatchSession
	{
		/// <summary>Records the batch's end: its state, loose pages, documents (with their pages and fields) and batch fields.</summary>
		void Close(BatchState state, List<IPage> loosePages, List<IDocument> documents, List<IBatchField> batchFields);
		/// <summary>
		/// Returns the same IEdit for the whole life of the batch session, so its IsInstantTransfer
		/// setting and its queued edits carry over between calls.
		/// </summary>
		IEdit GetEditSession();
	}

	/// <summary>The edits of a batch; with IsInstantTransfer off they wait for SendPendingChanges.</summary>
	public interface IEdit
	{
		void ChangeFormType(string docId);
		void CreateDocument(string docId);
		/// <summary>
		/// A null pageIds is stored as a null Param2, while an empty list is stored as an empty
		/// string.
		/// </summary>
		void DeleteDocument(string docId, List<string> pageIds);
		void DeletePage(string pageId, string docId);
		void ExportDocument(string docId, string exportName, string repositoryDocumentId);
		void MergeDocument(string removedDocId, string remainingDocId, List<string> pageIds);
		void MoveDocument(string docId, List<string> pageIds);
		void MoveDocumentIn(string docId, List<string> pageIds);
		void MoveDocumentOut(string docId, List<string> pageIds);
		void MovePage(string pageId, string destinationDocId);
		void MovePageIn(string pageId);
		void MovePageOut(string pageId);
		void RejectDocument(string docId, string rejectNote);
		void RejectPage(string pageId, string rejectNote, string docId);
		void ReplacePage(string pageId, string docId);
		void RotatePage(string pageId, string docId);
		void ScanPage(string pageId, string docId);
		void SplitDocument(string origDocId, string newDocId, List<string> pageIds);
		void UnrejectDocument(string docId);
		void UnrejectPage(string pageId, string docId);
		bool IsInteractive { get; set; }
		/// <summary>
		/// Setting this does not by itself flush edits that are already queued; they go out with
		/// the next recorded edit or with SendPendingChanges.
		/// </summary>
		bool IsInstantTransfer { get; set; }
		/// <summary>
		/// Writes the queued edits in the order they were recorded, each with the time it was
		/// recorded rather than the time it was sent, then empties the queue.
		/// </summary>
		void SendPendingChanges();
	}

	/// <summary>The administration module's actions (the first parameters as the module gives them).</summary>
	public interface IAdminSession
	{
		void Logon(string userId, string userName, bool successful);
		void Logoff();
		/// <summary>
		/// Each action becomes one StatsReportingEvent row named after the method, with its
		/// arguments in Param1 to Param3 in the order given and a null BatchSessionID.
		/// </summary>
		void BatchClassCreate(string p1, string p2);
		void BatchClassExport(string p1, string p2, string p3);
		void BatchClassImport(string p1, string p2, string p3);
		void BatchClassInsertDocClass(string p1, string p2, string p3);
		void BatchClassRemoveDocClass(string p1, string p2, string p3);
		void BatchClassInsertFolderClass(string p1, string p2, string p3);
		void BatchClassRemoveFolderClass(string p1, string p2, string p3);
		void BatchClassInsertQueue(string p1, string p2, string p3);
		void BatchClassRemoveQueue(string p1, string p2, string p3);
		void BatchClassInsertWorkflowAgent(string p1, string p2, string p3);
		void BatchClassRemoveWorkflowAgent(string p1, string p2, string p3);
		void BatchClassPublish(string p1, string p2);
		void BatchClassRemove(string p1, string p2);
		void BatchClassRename(string p1, string p2, string p3);
		void BatchClassSelectKtmMenu(string p1, string p2, string p3);
		void DocumentClassAddValidationScript(string p1);
		void DocumentClassEditValidationScript(string p1);
		void RenameDocClass(string p1, string p2);
		void RenameFolderClass(string p1, string p2);
		void FolderClassAddValidationScript(string p1);
		void FolderClassEditValidationScript(string p1);
		void FieldTypeAddScript(string p1);
		void FieldTypeEditScript(string p1);
		void CustomModuleAdd(string p1, string p2);
		void CustomModuleRemove(string p1, string p2);
		void WorkflowAgentAdd(string p1, string p2);
		void WorkflowAgentRemove(string p1, string p2);
		void ExportConnectorAdd(string p1, string p2, string p3);
		void ExportConnectorRemove(string p1, string p2, string p3);
		void EnableUserProfiles();
		void DisableUserProfiles();
		void EnableSingleSignon();
		void DisableSingleSignon();
		void GroupAddAssignedClass(string p1, string p2);
		void GroupRemoveAssignedClass(string p1, string p2);
		void GroupAddAssignedModule(string p1, string p2);
		void GroupRemoveAssignedModule(string p1, string p2);
		void GroupCopy(string p1, string p2);
		void GroupCreate(string p1);
		void GroupRemove(string p1);
		void GroupEditMembers(string p1);
		void GroupEnableAdminAccess(string p1);
		void GroupDisableAdminAccess(string p1);
		void GroupImport(string p1, string p2);
		void GroupExport(string p1, string p2);
		void UserAllowProfileManagement(string p1);
		void UserForbidProfileManagement(string p1);
		void GroupAllowProfileManagement(string p1);
		void GroupForbidProfileManagement(string p1);
		void UserAddAssignedClass(string p1, string p2);
		void UserRemoveAssignedClass(string p1, string p2);
		void UserAddAssignedModule(string p1, string p2);
		void UserRemoveAssignedModule(string p1, string p2);
		void UserCopy(string p1, string p2);
		void UserCreate(string p1);
		void UserRemove(string p1);
		void UserEnableAdminAccess(string p1);
		void UserDisableAdminAccess(string p1);
		void UserExport(string p1, string p2);
		void UserImport(string p1, string p2);
		void RecognitionProfileAddScript(string p1);
		void RecognitionProfileEditScript(string p1);
	}
}
