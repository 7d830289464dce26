/*
 * Declares the dual COM interfaces and the batch state enum that COM clients use to report capture
 * activity. A client fills an ISessionInfo, passes it to IRuntimeSession.OpenSession, and then
 * gets an IBatchSession from CreateBatch or OpenBatch. It builds documents, pages, index fields
 * and batch fields through the Add methods of the collection interfaces and hands them to
 * IBatchSession.Close. The shown classes that implement these interfaces forward each call to a
 * reporting object of the same class name, when one was created, and otherwise return defaults.
 * Each Guid is the identity under which COM registers the interface, so changing one breaks
 * clients bound to the old value.
 */
using System.Runtime.InteropServices;

namespace Galtarix.Capture.ReportingCom.Interfaces
{
    /// <summary>
    /// InterfaceIsDual exposes every member both through IDispatch, for late-bound script callers,
    /// and through the vtable, so members must stay in this order for early-bound clients. Each
    /// administrative action is described only by the names or ids passed as strings.
    /// </summary>
    [ComVisible(true), 
        Guid("7200AD38-65BF-4389-BB98-90A8DAD8CDFB"),
        InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface IAdminSession
    {
		void Open(ISessionInfo info);
        /// <summary>
        /// Returns the session info object for the admin session, such as the one passed to Open.
        /// </summary>
        ISessionInfo SessionInfo { get; }
		void Close();
		void Logon(string strUserId, string strUserName, bool bSuccessfulLogon);
		void Logoff();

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

        void SamplePageInsertZone(string docClassName, string frmtName, string strSampleOrder, string strField);
        void SamplePageEditZone(string docClassName, string frmtName, string strSampleOrder, string strField);
        void SamplePageRemoveZone(string docClassName, string frmtName, string strSampleOrder, string strField);
		void SamplePagePasteZone(string docClassName, string frmtName, string strSampleOrder, string strField);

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
	/// The page-moving and document-moving members take an IPageCollection. The shown
	/// PageCollection holds a reporting object only when reporting was enabled at construction, and
	/// otherwise its AddPage still returns a Page wrapper.
	/// </summary>
	[ComVisible(true),
	Guid("814C93A4-0DC1-4200-A2CF-0CE8D9AB13EF"),
	InterfaceType(ComInterfaceType.InterfaceIsDual)]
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
		/// <summary>
		/// RuntimeSession passes the session's IsInteractive value into every BatchSession it
		/// creates, whether or not reporting is active.
		/// </summary>
		bool IsInteractive { get; set; }

        bool IsInstantTransfer { get; set; }
    }

	[ComVisible(true),
	Guid("DAA59D58-9FE8-44C0-A0DC-0E9225C959A1"),
	InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface IBatchField
    {
        string Name { get; set; }
        string Value { get; set; }
    }

	[ComVisible(true),
	Guid("D75DAE80-87D5-491A-B9A8-D1ED9A5B22F6"),
	InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface IBatchFieldCollection
    {
        IBatchField AddBatchField(string name, string value);
    }

	[ComVisible(true),
	Guid("1BCFB421-4790-49F2-AA7A-57C10A9F165F"),
	InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface IBatchInfo
    {
        string ClassName { get; set; }
        string ClassDescription { get; set; }
        string Description { get; set; }
        string Id { get; set; }
        string Name { get; set; }
        int Priority { get; set; }
    }

	[ComVisible(true),
	Guid("83DA01B8-93AE-4877-AA02-798AF46E2D04"),
	InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface IBatchSession
    {
        /// <summary>
        /// The three collections are meant to be filled through AddBatchField, AddPage and
        /// AddDocument before they are passed here together with the final state.
        /// </summary>
        void Close(BatchState state, IBatchFieldCollection batchFields, IPageCollection loosePages,  IDocumentCollection documents);
        IBatchEditSession GetEditSession();
    }

	[ComVisible(true),
	Guid("B3C4797D-F139-4530-99A5-856A8EAABDC8"),
	InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface IDocument
    {
        string Id { get; set; }
        string DocumentClassName { get; set; }
        string FormTypeName { get; set; }
        int FormIdConfidence { get; set; }
        bool IsFormIdConfident { get; set; }
        bool IsCompleted { get; set; }

        IIndexField AddField(string name, string value);

        IPage AddPage(string id);
    }

	/// <summary>
	/// DocumentCollection decides once, in its constructor, whether reporting is on, so a
	/// collection made while reporting is off stays inactive for its whole life.
	/// </summary>
	[ComVisible(true),
	Guid("531033FF-91E2-4849-95A4-BFB5608CAD6E"),
	InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface IDocumentCollection
    {
        /// <summary>
        /// The shown implementation always returns a new Document wrapper, wrapping null when
        /// reporting is off, so callers can set fields on the result without checking.
        /// </summary>
        IDocument AddDocument(string id);
    }

	/// <summary>
	/// The shown IndexField wrapper returns null for Name and Value, -1 for the int members and
	/// false for IsValid when it has no reporting object, and ignores every set in that case.
	/// </summary>
	[ComVisible(true),
	Guid("C21E76D2-DFED-4808-B204-7D5BC72CA2C3"),
	InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface IIndexField
    {
        string Name { get; set; }
        string Value { get; set; }
        int RowId { get; set; }
        int KeyStrokes { get; set; }
        bool IsValid { get; set; }
        int Confidence { get; set; }
        int ConfidentCharacters { get; set; }
    }

	[ComVisible(true),
	Guid("89CD4E2C-1059-496F-8D92-93F892F435FC"),
	InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface IPage
    {
        string Id { get; set; }
    }

	[ComVisible(true),
	Guid("EF1D0071-6520-46C3-8118-12A6B8E95AFA"),
	InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface IPageCollection
    {
        /// <summary>
        /// The shown implementation returns a Page wrapper around null when reporting is off; that
        /// Page then reads Id as null and ignores writes.
        /// </summary>
        IPage AddPage(string id);
    }

    [ComVisible(true),
        Guid("384F1488-D317-4D99-99D2-FD7BE9DC1795"),
        InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface IRuntimeSession
    {
		/// <summary>
		/// The shown implementation stores info first and forwards it only when
		/// info.ReportingEnabled is true and a reporting object exists. It casts info to the
		/// SessionInfo class, so passing any other ISessionInfo object throws InvalidCastException.
		/// </summary>
		void OpenSession(ISessionInfo info);
		/// <summary>
		/// The shown implementation returns at once if OpenSession was never called. After it
		/// forwards the close, it drops the reporting object, so later CreateBatch or OpenBatch
		/// calls return sessions without reporting.
		/// </summary>
		void CloseSession();
		/// <summary>
		/// CreateBatch and OpenBatch read the info stored by OpenSession, so OpenSession has to be
		/// called first. Both return a BatchSession even when reporting is off, wrapping null, and
		/// info must be the BatchInfo class because it is cast to reach its reporting object.
		/// </summary>
		IBatchSession OpenBatch(IBatchInfo info);
		IBatchSession CreateBatch(IBatchInfo info);
    }

	[ComVisible(true),
	Guid("84D31E82-BEF6-4AFD-A5C4-69485149047B"), 
	InterfaceType(ComInterfaceType.InterfaceIsDual)]
	public interface ISessionInfo
	{
		/// <summary>
		/// In SessionInfo this starts from Settings.ReportingEnabled(), which is true only when the
		/// Reporting element's Enable attribute, trimmed, equals "1". For example " 1 " gives true,
		/// while "true" or a missing attribute, which defaults to "0", gives false. It also reads
		/// false whenever there is no reporting object.
		/// </summary>
		bool ReportingEnabled { get; set; }
		/// <summary>
		/// SessionInfo keeps this value in its own field, starting from
		/// Environment.UserInteractive, so unlike the other members it does not depend on the
		/// reporting object.
		/// </summary>
		bool IsInteractive { get; set; }
		bool AuditEnabled { get; set; }
		/// <summary>
		/// SessionInfo returns -1 here, and an empty string for the string members, when it has no
		/// reporting object.
		/// </summary>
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

    /// <summary>
    /// Each value is a distinct power of two, for example Ready is 2 and Deleted is 1024. COM
    /// clients see these exact numbers, so renumbering a member changes what they send.
    /// </summary>
    [ComVisible(true),
    Guid("578B9F31-FC7E-4ECC-A34A-6169AA02192C")]
    public enum BatchState
    {
        Ready = 2,
		InProgress = 4,
		Suspended = 8,
		Error = 32,
		Completed = 64,
		Reserved = 128,
		InProgress2 = 512, // This InProgress corresponds to the "InUse" status, which some 3rd party software use to "lock" the batch in the database
		Deleted = 1024
    }
}
