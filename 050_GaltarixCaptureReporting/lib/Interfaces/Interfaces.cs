/*
 * Declares a second set of reporting contracts built around collections: documents, fields, pages
 * and batch fields are created through Add methods, and page lists travel as IPageCollection. A
 * runtime session is opened on an instance with OpenSession. OpenBatch or CreateBatch then take
 * only an IBatchInfo, with no session type. GetEditSession gives the edits, and
 * IBatchSession.Close takes batch fields, loose pages and documents. IAdminSession has its own
 * Open and Close and many more actions than the Integration IAdminSession, with named parameters.
 * Several member names and argument counts differ from the Integration shapes, so code that maps
 * one set onto the other has to match them member by member.
 */
using System.Collections.Generic;

namespace Galtarix.Capture.Reporting.Interfaces
{
	// The reporting interfaces that part 050 implements and part 051 calls: the shapes of part 051's
	// COM interfaces, with the page ids of a page collection and the batch states of both parts.
	public interface IAdminSession
	{
		/// <summary>
		/// Unlike Reporting.OpenAdminSession, opening is an instance method that returns nothing,
		/// so the object exists before its session opens.
		/// </summary>
		void Open(ISessionInfo info);
		ISessionInfo SessionInfo { get; }
		void Close();
		void Logon(string strUserId, string strUserName, bool bSuccessfulLogon);
		void Logoff();
		/// <summary>
		/// Some argument counts differ from the Integration IAdminSession: BatchClassCreate takes
		/// one string here and two there, and BatchClassExport and BatchClassImport take two here
		/// and three there.
		/// </summary>
		void BatchClassCreate(string batchClassName);
		void BatchClassExport(string batchClassName, string cabName);
		void BatchClassImport(string batchClassName, string cabName);
		void BatchClassInsertDocClass(string batchClassName, string docClassName);
		void BatchClassRemoveDocClass(string batchClassName, string docClassName);
		void BatchClassInsertFolderClass(string batchClassName, string folderClassName);
		void BatchClassRemoveFolderClass(string batchClassName, string folderClassName);
		void BatchClassInsertQueue(string batchClassName, string queueName);
		void BatchClassRemoveQueue(string batchClassName, string queueName);
		void BatchClassInsertWorkflowAgent(string batchClassName, string agentName);
		void BatchClassRemoveWorkflowAgent(string batchClassName, string agentName);
		void BatchClassPublish(string batchClassName);
		void BatchClassRemove(string batchClassName);
		void BatchClassRename(string originalName, string newName);
		void BatchClassSelectKtmMenu(string batchClassName, string menuText);
		/// <summary>
		/// BatchClassChangeProp, BatchClassVersionOption, DocumentClassAdd and many of the actions
		/// below have no method of the same name in the Integration IAdminSession.
		/// </summary>
		void BatchClassChangeProp(string batchClassName);
		void BatchClassVersionOption(string oldOption, string newOption);
		void BatchClassRepublishVersion(string batchClassName, string oldVersionNum, string newVersionNum);
		void BatchClassDeleteVersion(string batchClassName, string versionNum);
		void DocumentClassAddValidationScript(string docClassName);
		void DocumentClassEditValidationScript(string docClassName);
		void RenameDocClass(string originalDocClassName, string newDocClassName);
		void DocumentClassAdd(string docClassName);
		void DocumentClassRemove(string docClassName);
		void DocumentClassChangeProp(string docClassName);
		void DocumentClassAddFormType(string docClassName, string frmtName);
		void DocumentClassRemoveFormType(string docClassName, string frmtName);
		void DocumentClassRemoveValidationScript(string docClassName);
		void DocumentClassAddDatabaseValidation(string docClassName);
		void DocumentClassRemoveDatabaseValidation(string docClassName);
		void DocumentClassAddExportConnector(string batchClassName, string docClassName, string exportConnectorName);
		void DocumentClassRemoveExportConnector(string batchClassName, string docClassName, string exportConnectorName);
		void FormTypeRename(string docClassName, string originalFormTypeName, string newFormTypeName);
		void FormTypeAddSamplePage(string docClassName, string frmtName, string strIndex);
		void FormTypeRemoveSamplePage(string docClassName, string frmtName, string strIndex);
		void FormTypeChangeProp(string docClassName, string frmtName);
		void FolderClassAdd(string folderClassName);
		void FolderClassRename(string strOldName, string strNewName);
		void FolderClassRemove(string folderClassName);
		void FolderClassChangeProp(string folderClassName);
		void FolderClassAddValidationScript(string folderClassName);
		void FolderClassEditValidationScript(string folderClassName);
		void FolderClassRemoveValidationScript(string folderClassName);
		void FieldTypeAddScript(string fieldTypeName);
		void FieldTypeEditScript(string fieldTypeName);
		void FieldTypeAdd(string fieldTypeName);
		void FieldTypeRemove(string fieldTypeName);
		void FieldTypeRemoveScript(string fieldTypeName);
		void FieldTypeChangeProp(string fieldTypeName);
		/// <summary>
		/// The four SamplePage actions are the only members with four parameters, while
		/// Session.Event in the Integration engine stores three Param columns.
		/// </summary>
		void SamplePageInsertZone(string docClassName, string frmtName, string strSampleOrder, string strField);
		void SamplePageEditZone(string docClassName, string frmtName, string strSampleOrder, string strField);
		void SamplePageRemoveZone(string docClassName, string frmtName, string strSampleOrder, string strField);
		void SamplePagePasteZone(string docClassName, string frmtName, string strSampleOrder, string strField);
		/// <summary>
		/// CustomModuleAdd and CustomModuleRemove take three values here and two in the Integration
		/// interface; WorkflowAgentAdd takes two in both, and ExportConnectorAdd takes three in
		/// both.
		/// </summary>
		void CustomModuleAdd(string id, string name, string version);
		void CustomModuleRemove(string id, string name, string version);
		void WorkflowAgentAdd(string name, string version);
		void WorkflowAgentRemove(string name, string version);
		void ExportConnectorAdd(string id, string name, string version);
		void ExportConnectorRemove(string id, string name, string version);
		void EnableUserProfiles();
		void DisableUserProfiles();
		void EnableSingleSignon();
		void DisableSingleSignon();
		void GroupAddAssignedClass(string groupId, string batchClassName);
		void GroupRemoveAssignedClass(string groupId, string batchClassName);
		/// <summary>
		/// Takes three values here and two in the Integration GroupAddAssignedModule; the user
		/// variants below differ in the same way.
		/// </summary>
		void GroupAddAssignedModule(string groupId, string modId, string modName);
		void GroupRemoveAssignedModule(string groupId, string modId, string modName);
		void GroupCopy(string originalName, string newName);
		void GroupCreate(string groupId);
		void GroupRemove(string groupId);
		void GroupEditMembers(string groupId);
		void GroupEnableAdminAccess(string groupId);
		void GroupDisableAdminAccess(string groupId);
		void GroupImport(string groupId, string cabName);
		void GroupExport(string groupId, string cabName);
		void UserAllowProfileManagement(string userId);
		void UserForbidProfileManagement(string userId);
		/// <summary>
		/// Has no counterpart in the Integration IAdminSession.
		/// </summary>
		void UnauthorizedAccessUserProfile(string userId);
		void GroupAllowProfileManagement(string groupId);
		void GroupForbidProfileManagement(string groupId);
		void UserAddAssignedClass(string userId, string batchClassName);
		void UserRemoveAssignedClass(string userId, string batchClassName);
		void UserAddAssignedModule(string userId, string modId, string modName);
		void UserRemoveAssignedModule(string userId, string modId, string modName);
		void UserCopy(string originalName, string newName);
		void UserCreate(string userId);
		void UserRemove(string userId);
		void UserEnableAdminAccess(string userId);
		void UserDisableAdminAccess(string userId);
		void UserExport(string userId, string cabName);
		void UserImport(string userId, string cabName);
		void RecognitionProfileAdd(string recogProfileName);
		void RecognitionProfileRemove(string recogProfileName);
		void RecognitionProfileChangeProp(string recogProfileName);
		void RecognitionProfileRemoveScript(string recogProfileName);
		void RecognitionProfileAddScript(string recogProfileName);
		void RecognitionProfileEditScript(string recogProfileName);
		void SeparationProfileAdd(string strProfileName);
		void SeparationProfileRemove(string strProfileName);
		void SeparationProfileChangeProp(string strProfileName);
	}

	/// <summary>
	/// Offers the same edits as the Integration IEdit, with IPageCollection in place of
	/// List&lt;string&gt;. It has no SendPendingChanges, so nothing on this interface flushes
	/// queued edits.
	/// </summary>
	public interface IBatchEditSession
	{
		void ChangeFormType(string docId);
		void CreateDocument(string docId);
		void DeleteDocument(string docId, IPageCollection pages);
		void DeletePage(string pageId, string docId);
		void ExportDocument(string docId, string exportName, string repositoryDocumentId);
		void MergeDocument(string removedDocId, string remainingDocId, IPageCollection pages);
		void MoveDocument(string docId, IPageCollection pages);
		void MoveDocumentIn(string docId, IPageCollection pages);
		void MoveDocumentOut(string docId, IPageCollection pages);
		void MovePage(string pageId, string destinationDocId);
		void MovePageIn(string pageId);
		void MovePageOut(string pageId);
		void RejectDocument(string docId, string rejectNote);
		void RejectPage(string pageId, string rejectNote, string docId);
		void ReplacePage(string pageId, string docId);
		void RotatePage(string pageId, string docId);
		void ScanPage(string pageId, string docId);
		void SplitDocument(string origDocId, string newDocId, IPageCollection pages);
		void UnrejectDocument(string docId);
		void UnrejectPage(string pageId, string docId);
		bool IsInteractive { get; set; }
		bool IsInstantTransfer { get; set; }
	}

	public interface IBatchField
	{
		string Name { get; set; }
		string Value { get; set; }
	}

	public interface IBatchFieldCollection
	{
		/// <summary>
		/// Each Add method returns the item type, so a caller can set further properties on the
		/// returned object.
		/// </summary>
		IBatchField AddBatchField(string name, string value);
	}

	public interface IBatchInfo
	{
		/// <summary>
		/// ClassName matches Class in the Integration IBatchInfo; the other five members share
		/// their names with it.
		/// </summary>
		string ClassName { get; set; }
		string ClassDescription { get; set; }
		string Description { get; set; }
		string Id { get; set; }
		string Name { get; set; }
		int Priority { get; set; }
	}

	public interface IBatchSession
	{
		/// <summary>
		/// The argument order differs from the Integration Close: batch fields come first here and
		/// last there, while loose pages come before documents in both.
		/// </summary>
		void Close(BatchState state, IBatchFieldCollection batchFields, IPageCollection loosePages, IDocumentCollection documents);
		IBatchEditSession GetEditSession();
	}

	public interface IDocument
	{
		string Id { get; set; }
		/// <summary>
		/// DocumentClassName, FormTypeName, FormIdConfidence and IsFormIdConfident match Class,
		/// FormType, Confidence and IsConfident in the Integration IDocument. Fields and pages are
		/// added through AddField and AddPage instead of being exposed as lists.
		/// </summary>
		string DocumentClassName { get; set; }
		string FormTypeName { get; set; }
		int FormIdConfidence { get; set; }
		bool IsFormIdConfident { get; set; }
		bool IsCompleted { get; set; }
		IIndexField AddField(string name, string value);
		IPage AddPage(string id);
	}

	public interface IDocumentCollection
	{
		IDocument AddDocument(string id);
	}

	public interface IIndexField
	{
		string Name { get; set; }
		string Value { get; set; }
		int RowId { get; set; }
		int KeyStrokes { get; set; }
		bool IsValid { get; set; }
		int Confidence { get; set; }
		/// <summary>
		/// ConfidentCharacters matches ConfidentChars in the Integration IField; the other members
		/// share their names.
		/// </summary>
		int ConfidentCharacters { get; set; }
	}

	public interface IPage
	{
		string Id { get; set; }
	}

	public interface IPageCollection
	{
		IPage AddPage(string id);
		/// <summary>
		/// The page ids as a List&lt;string&gt;, the form that the Integration edits and
		/// IDocument.Pages use.
		/// </summary>
		List<string> PageIds { get; }
	}

	public interface IRuntimeSession
	{
		/// <summary>
		/// Nothing is returned here, unlike Reporting.Open, and OpenBatch and CreateBatch below
		/// take no ISessionType.
		/// </summary>
		void OpenSession(ISessionInfo info);
		void CloseSession();
		IBatchSession OpenBatch(IBatchInfo info);
		IBatchSession CreateBatch(IBatchInfo info);
	}

	public interface ISessionInfo
	{
		/// <summary>
		/// ReportingEnabled, IsInteractive, AuditEnabled and the Windows-user and machine members
		/// have no counterpart in the Integration ISessionInfo; the other seven members share their
		/// names with it.
		/// </summary>
		bool ReportingEnabled { get; set; }
		bool IsInteractive { get; set; }
		bool AuditEnabled { get; set; }
		int SiteId { get; set; }
		string SiteName { get; set; }
		string Station { get; set; }
		string ModuleId { get; set; }
		string ModuleName { get; set; }
		string UserId { get; set; }
		string UserName { get; set; }
		string WindowsUserID { get; set; }
		string WindowsUserName { get; set; }
		string MachineName { get; set; }
		string MachineAddress { get; set; }
	}

	/// <summary>The states of part 051 (Ready ... Deleted) and those that part 050 reports.</summary>
	public enum BatchState
	{
		/// <summary>
		/// Each value is a single bit, double the one before it, from 1 to 8192, although the enum
		/// carries no Flags attribute.
		/// </summary>
		InteractiveScanning = 1, Ready = 2, InProgress = 4, Suspended = 8, Rejected = 16, Error = 32, Completed = 64, Reserved = 128,
		/// <summary>
		/// The names shared with the Integration BatchState have explicit values here, while that
		/// enum numbers its members 0 to 7 by order; for example, Completed is 64 here and 1 there,
		/// so converting by number does not match names. Transferred exists only in that enum.
		/// </summary>
		BackgroundScanning = 256, InProgress2 = 512, Deleted = 1024, Archived = 2048, Recognized = 4096, Validated = 8192
	}
}
