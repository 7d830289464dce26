/*
 * Implements the reporting engine's interfaces by writing rows to the statistics database through
 * KdoDatabase. The static Reporting class holds at most one Session, and opening a new one closes
 * the previous one, which stamps its EndDateTime and closes its database. A Session inserts its
 * launch row when it is built. Each BatchSession it creates inserts its batch row at once and
 * writes through that same Session's KdoDatabase. A batch's Edit queues edit events and writes
 * them through Session.Event, and BatchSession.Close adds the final state, pages, documents and
 * fields. AdminSession is a Session whose actions go straight to Session.Event with no batch
 * session id. Event names come from CallerMemberName, so the interface method names are what gets
 * stored.
 */
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using Galtarix.IKdoLib;

namespace Galtarix.Reporting.Integration
{
	/// <summary>
	/// The reporting engine. It keeps one session at a time (a module's runtime session or the
	/// administration session) and records it in the statistics database: the session in
	/// StatsModuleLaunch, each batch a module creates or opens in StatsReportingBatch (with its
	/// documents, pages and fields when it closes), and edits and administration actions in
	/// StatsReportingEvent.
	/// </summary>
	public static class Reporting
	{
		/// <summary>
		/// Holds the one open session, which may be an AdminSession since that class derives from
		/// Session; it is null when no session is open.
		/// </summary>
		private static Session sm_oSession;

		/// <summary>Opens the runtime session of a module; a session still open is closed first.</summary>
		public static ISession Open(ISessionInfo info)
		{
			// Ends the previous launch row and closes its database before the new Session opens
			// its own.
			Close();
			// If the Session constructor throws, the field stays null because Close has already
			// cleared it.
			sm_oSession = new Session(info);
			return sm_oSession;
		}

		public static IAdminSession OpenAdminSession(ISessionInfo info)
		{
			Close();
			AdminSession oSession = new AdminSession(info);
			sm_oSession = oSession;
			return oSession;
		}

		/// <summary>Ends the open session; with none open it does nothing.</summary>
		public static void Close()
		{
			Session oSession = sm_oSession;
			// The field is cleared before Session.Close runs, so if the UPDATE or the database
			// close throws, the engine no longer holds that session and a second Close does
			// nothing.
			sm_oSession = null;
			if (oSession != null)
			{
				oSession.Close();
			}
		}

		public static ISessionInfo CreateSessionInfo()
		{
			// These factories return new internal property bags; nothing they create is attached
			// to the open session.
			return new SessionInfo();
		}

		public static ISessionType CreateSessionType()
		{
			return new SessionType();
		}

		public static IBatchInfo CreateBatchInfo()
		{
			return new BatchInfo();
		}

		public static IBatchField CreateBatchField(string name, string value)
		{
			return new BatchField { Name = name, Value = value };
		}

		public static IDocument CreateDocument(string id)
		{
			// Only Id is set here; the caller fills the other properties and the Fields and Pages
			// lists before passing the document to BatchSession.Close.
			return new Document { Id = id };
		}

		public static IField CreateField(string name, string value)
		{
			return new Field { Name = name, Value = value };
		}

		public static IPage CreatePage(string id)
		{
			return new Page { Id = id };
		}
	}

	internal class SessionInfo : ISessionInfo
	{
		public string ModuleId { get; set; }
		public string ModuleName { get; set; }
		public int SiteId { get; set; }
		public string SiteName { get; set; }
		public string Station { get; set; }
		public string UserId { get; set; }
		public string UserName { get; set; }
	}

	internal class SessionType : ISessionType
	{
		public bool IsAutomaticClassification { get; set; }
		public bool IsCorrection { get; set; }
		public bool IsRecognition { get; set; }
		public bool IsValidation { get; set; }
		public bool IsAttended { get; set; }

		/// <summary>The flags that are set, e.g. "Validation,Attended".</summary>
		public override string ToString()
		{
			// The order of the if statements fixes the order of the flags, whatever order they
			// were set in; for example, IsRecognition and IsAutomaticClassification together give
			// "AutomaticClassification,Recognition".
			List<string> oFlags = new List<string>();
			if (IsAutomaticClassification) oFlags.Add("AutomaticClassification");
			if (IsCorrection) oFlags.Add("Correction");
			if (IsRecognition) oFlags.Add("Recognition");
			if (IsValidation) oFlags.Add("Validation");
			if (IsAttended) oFlags.Add("Attended");
			return string.Join(",", oFlags);
		}
	}

	internal class BatchInfo : IBatchInfo
	{
		public string Id { get; set; }
		public string Name { get; set; }
		public int Priority { get; set; }
		public string Class { get; set; }
		public string ClassDescription { get; set; }
		public string Description { get; set; }
	}

	internal class BatchField : IBatchField
	{
		public string Name { get; set; }
		public string Value { get; set; }
	}

	internal class Field : IField
	{
		public string Name { get; set; }
		public string Value { get; set; }
		public int RowId { get; set; }
		public int KeyStrokes { get; set; }
		public bool IsValid { get; set; }
		public int Confidence { get; set; }
		public int ConfidentChars { get; set; }
	}

	internal class Page : IPage
	{
		public string Id { get; set; }
	}

	internal class Document : IDocument
	{
		public string Id { get; set; }
		public string Class { get; set; }
		public string FormType { get; set; }
		public int Confidence { get; set; }
		public bool IsConfident { get; set; }
		public bool IsCompleted { get; set; }
		/// <summary>
		/// Both lists are created once and are get-only, so they are not null for a Document built
		/// here.
		/// </summary>
		public List<IField> Fields { get; } = new List<IField>();
		public List<string> Pages { get; } = new List<string>();
	}

	/// <summary>A module's session: its row in StatsModuleLaunch, open on the statistics database until Close.</summary>
	internal class Session : ISession
	{
		/// <summary>
		/// Each session has one KdoDatabase, and every BatchSession and Edit of that session writes
		/// through it; it is open from the constructor until Close.
		/// </summary>
		internal readonly KdoDatabase Database = new KdoDatabase();
		/// <summary>
		/// Uses the "B" format, a braced GUID such as {xxxxxxxx-xxxx-xxxx-xxxx-xxxxxxxxxxxx}; this
		/// one string links the launch row to its batch rows and event rows.
		/// </summary>
		private readonly string m_strLaunchId = Guid.NewGuid().ToString("B");

		internal Session(ISessionInfo oInfo)
		{
			// OpenStatsDB has to run before any ExecuteParameters call. The launch row is inserted
			// at once, and its EndDateTime is set only by Close.
			Database.OpenStatsDB();
			// The values follow the SQL text in the order @p0 to @p4; all times in this file are
			// local DateTime.Now values.
			Database.ExecuteParameters("INSERT INTO StatsModuleLaunch (ModuleLaunchID, ModuleName, StationID, UserID, StartDateTime) VALUES (@p0, @p1, @p2, @p3, @p4)",
				m_strLaunchId, oInfo.ModuleName, oInfo.Station, oInfo.UserId, DateTime.Now);
		}

		internal string LaunchId
		{
			get { return m_strLaunchId; }
		}

		public IBatchSession CreateBatch(IBatchInfo info, ISessionType type)
		{
			// The last argument becomes the Created column, stored as 1 for CreateBatch and 0 for
			// OpenBatch.
			return new BatchSession(this, info, type, true);
		}

		public IBatchSession OpenBatch(IBatchInfo info, ISessionType type)
		{
			return new BatchSession(this, info, type, false);
		}

		/// <summary>An edit of a batch session, or with no batch session an administration action.</summary>
		internal void Event(string strBatchSessionId, string strName, DateTime dtmWhen, string strParam1, string strParam2, string strParam3)
		{
			// Each event gets a new GUID. A null strBatchSessionId, as with administration
			// actions, leaves BatchSessionID null. dtmWhen is the time passed in, which for queued
			// edits is the time they were recorded.
			Database.ExecuteParameters("INSERT INTO StatsReportingEvent (EventID, ModuleLaunchID, BatchSessionID, EventDateTime, EventName, Param1, Param2, Param3) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7)",
				Guid.NewGuid().ToString("B"), m_strLaunchId, strBatchSessionId, dtmWhen, strName, strParam1, strParam2, strParam3);
		}

		internal void Close()
		{
			// The finally clause closes the database even when the UPDATE throws; that exception
			// still reaches Reporting.Close after the cleanup.
			try
			{
				Database.ExecuteParameters("UPDATE StatsModuleLaunch SET EndDateTime = @p0 WHERE ModuleLaunchID = @p1", DateTime.Now, m_strLaunchId);
			}
			finally
			{
				Database.Close();
			}
		}
	}

	/// <summary>A batch that a module created or opened: its row in StatsReportingBatch from the start.</summary>
	internal class BatchSession : IBatchSession
	{
		/// <summary>
		/// This batch writes through the session's Database, which Session.Close closes, so edits
		/// and the batch Close belong before the session ends.
		/// </summary>
		private readonly Session m_oSession;
		/// <summary>
		/// The batch session id, separate from the caller's BatchID; it keys the
		/// StatsReportingBatch row and tags this batch's page, document, field and event rows.
		/// </summary>
		private readonly string m_strId = Guid.NewGuid().ToString("B");
		private readonly Edit m_oEdit;

		internal BatchSession(Session oSession, IBatchInfo oInfo, ISessionType oType, bool bCreated)
		{
			m_oSession = oSession;
			// The Edit gets the same id as the batch, so its events point at this batch row.
			m_oEdit = new Edit(oSession, m_strId);
			// SessionType holds the comma-joined flag string, Created is 1 or 0, and EndDateTime
			// and State stay unset until Close.
			oSession.Database.ExecuteParameters("INSERT INTO StatsReportingBatch (BatchSessionID, BatchID, ModuleLaunchID, BatchName, BatchClassName, BatchClassDescription, Description, Priority, SessionType, Created, StartDateTime) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10)",
				m_strId, oInfo.Id, oSession.LaunchId, oInfo.Name, oInfo.Class, oInfo.ClassDescription, oInfo.Description, oInfo.Priority, oType.ToString(), bCreated ? 1 : 0, DateTime.Now);
		}

		public IEdit GetEditSession()
		{
			return m_oEdit;
		}

		/// <summary>Edits still waiting for SendPendingChanges are not recorded.</summary>
		public void Close(BatchState state, List<IPage> loosePages, List<IDocument> documents, List<IBatchField> batchFields)
		{
			KdoDatabase oDb = m_oSession.Database;
			// State holds the enum member name; for example, BatchState.Completed is stored as
			// "Completed".
			oDb.ExecuteParameters("UPDATE StatsReportingBatch SET EndDateTime = @p0, State = @p1 WHERE BatchSessionID = @p2", DateTime.Now, state.ToString(), m_strId);
			// A null list is treated as empty. Loose pages are written first, each with a null
			// DocumentID.
			foreach (IPage oPage in loosePages ?? new List<IPage>())
			{
				AddPage(oPage.Id, null);
			}
			foreach (IDocument oDoc in documents ?? new List<IDocument>())
			{
				// Each document row is followed by that document's page rows and then its field
				// rows. IsConfident and IsCompleted are stored as 1 or 0.
				oDb.ExecuteParameters("INSERT INTO StatsReportingDocument (BatchSessionID, DocumentID, DocumentClassName, FormTypeName, Confidence, IsConfident, IsCompleted) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6)",
					m_strId, oDoc.Id, oDoc.Class, oDoc.FormType, oDoc.Confidence, oDoc.IsConfident ? 1 : 0, oDoc.IsCompleted ? 1 : 0);
				foreach (string strPageId in oDoc.Pages)
				{
					AddPage(strPageId, oDoc.Id);
				}
				foreach (IField oField in oDoc.Fields)
				{
					oDb.ExecuteParameters("INSERT INTO StatsReportingField (BatchSessionID, DocumentID, Name, Value, RowID, KeyStrokes, IsValid, Confidence, ConfidentChars) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8)",
						m_strId, oDoc.Id, oField.Name, oField.Value, oField.RowId, oField.KeyStrokes, oField.IsValid ? 1 : 0, oField.Confidence, oField.ConfidentChars);
				}
			}
			// Batch fields reuse StatsReportingField but set only BatchSessionID, Name and Value,
			// so the document and field-statistics columns are not given.
			foreach (IBatchField oField in batchFields ?? new List<IBatchField>())
			{
				oDb.ExecuteParameters("INSERT INTO StatsReportingField (BatchSessionID, Name, Value) VALUES (@p0, @p1, @p2)", m_strId, oField.Name, oField.Value);
			}
		}

		/// <summary>
		/// Shared by loose pages, which pass a null strDocumentId, and by document pages.
		/// </summary>
		private void AddPage(string strPageId, string strDocumentId)
		{
			m_oSession.Database.ExecuteParameters("INSERT INTO StatsReportingPage (BatchSessionID, PageID, DocumentID) VALUES (@p0, @p1, @p2)", m_strId, strPageId, strDocumentId);
		}
	}

	/// <summary>
	/// The edits of a batch session, each recorded as an event named after the edit with its ids
	/// (a list of pages as their ids joined by commas): at once when IsInstantTransfer is on, else
	/// kept until SendPendingChanges.
	/// </summary>
	internal class Edit : IEdit
	{
		private readonly Session m_oSession;
		private readonly string m_strBatchSessionId;
		/// <summary>
		/// Each item holds the edit name, the time it was recorded and three params, as Item1 to
		/// Item5, in the order that SendPendingChanges passes them to Session.Event.
		/// </summary>
		private readonly List<Tuple<string, DateTime, string, string, string>> m_oPending = new List<Tuple<string, DateTime, string, string, string>>();

		internal Edit(Session oSession, string strBatchSessionId)
		{
			m_oSession = oSession;
			m_strBatchSessionId = strBatchSessionId;
		}

		public bool IsInteractive { get; set; }
		public bool IsInstantTransfer { get; set; }

		/// <summary>
		/// CallerMemberName gives Record the name of this method, so this edit is stored as the
		/// event "ChangeFormType".
		/// </summary>
		public void ChangeFormType(string docId) { Record(docId); }
		public void CreateDocument(string docId) { Record(docId); }
		/// <summary>
		/// A page-id list becomes one comma-joined param; for example, ["p1","p2"] becomes "p1,p2".
		/// </summary>
		public void DeleteDocument(string docId, List<string> pageIds) { Record(docId, Ids(pageIds)); }
		public void DeletePage(string pageId, string docId) { Record(pageId, docId); }
		public void ExportDocument(string docId, string exportName, string repositoryDocumentId) { Record(docId, exportName, repositoryDocumentId); }
		public void MergeDocument(string removedDocId, string remainingDocId, List<string> pageIds) { Record(removedDocId, remainingDocId, Ids(pageIds)); }
		public void MoveDocument(string docId, List<string> pageIds) { Record(docId, Ids(pageIds)); }
		public void MoveDocumentIn(string docId, List<string> pageIds) { Record(docId, Ids(pageIds)); }
		public void MoveDocumentOut(string docId, List<string> pageIds) { Record(docId, Ids(pageIds)); }
		public void MovePage(string pageId, string destinationDocId) { Record(pageId, destinationDocId); }
		public void MovePageIn(string pageId) { Record(pageId); }
		public void MovePageOut(string pageId) { Record(pageId); }
		public void RejectDocument(string docId, string rejectNote) { Record(docId, rejectNote); }
		public void RejectPage(string pageId, string rejectNote, string docId) { Record(pageId, rejectNote, docId); }
		public void ReplacePage(string pageId, string docId) { Record(pageId, docId); }
		public void RotatePage(string pageId, string docId) { Record(pageId, docId); }
		public void ScanPage(string pageId, string docId) { Record(pageId, docId); }
		public void SplitDocument(string origDocId, string newDocId, List<string> pageIds) { Record(origDocId, newDocId, Ids(pageIds)); }
		public void UnrejectDocument(string docId) { Record(docId); }
		public void UnrejectPage(string pageId, string docId) { Record(pageId, docId); }

		public void SendPendingChanges()
		{
			// The queue is cleared only after every write succeeds; an exception leaves every
			// queued edit in the queue, including those already written.
			foreach (var oEdit in m_oPending)
			{
				m_oSession.Event(m_strBatchSessionId, oEdit.Item1, oEdit.Item2, oEdit.Item3, oEdit.Item4, oEdit.Item5);
			}
			m_oPending.Clear();
		}

		private static string Ids(List<string> oIds)
		{
			// A null list stays null, and an empty list gives an empty string.
			return oIds == null ? null : string.Join(",", oIds);
		}

		/// <summary>
		/// Callers pass at most three arguments so that strEdit is filled by CallerMemberName; an
		/// explicit fourth argument would replace the edit name.
		/// </summary>
		private void Record(string strParam1, string strParam2 = null, string strParam3 = null, [CallerMemberName] string strEdit = null)
		{
			// Every edit goes into the queue first, even with instant transfer on, so the first
			// edit after IsInstantTransfer is switched on also sends the edits queued earlier.
			m_oPending.Add(Tuple.Create(strEdit, DateTime.Now, strParam1, strParam2, strParam3));
			if (IsInstantTransfer)
			{
				SendPendingChanges();
			}
		}
	}

	/// <summary>The administration session: each action an event named after it, with the parameters it was given.</summary>
	internal class AdminSession : Session, IAdminSession
	{
		/// <summary>
		/// The base constructor opens the database and inserts the launch row just as a module
		/// session does.
		/// </summary>
		internal AdminSession(ISessionInfo oInfo) : base(oInfo)
		{
		}

		/// <summary>
		/// The time is taken when the action is called, and nothing is queued: each action is
		/// written at once with a null batch session id.
		/// </summary>
		private void Action(string strParam1 = null, string strParam2 = null, string strParam3 = null, [CallerMemberName] string strAction = null)
		{
			Event(null, strAction, DateTime.Now, strParam1, strParam2, strParam3);
		}

		/// <summary>
		/// successful is stored in Param3 as "1" or "0".
		/// </summary>
		public void Logon(string userId, string userName, bool successful) { Action(userId, userName, successful ? "1" : "0"); }
		/// <summary>
		/// With no arguments all three params are null, and the event is stored under the name
		/// Logoff.
		/// </summary>
		public void Logoff() { Action(); }
		public void BatchClassCreate(string p1, string p2) { Action(p1, p2); }
		public void BatchClassExport(string p1, string p2, string p3) { Action(p1, p2, p3); }
		public void BatchClassImport(string p1, string p2, string p3) { Action(p1, p2, p3); }
		public void BatchClassInsertDocClass(string p1, string p2, string p3) { Action(p1, p2, p3); }
		public void BatchClassRemoveDocClass(string p1, string p2, string p3) { Action(p1, p2, p3); }
		public void BatchClassInsertFolderClass(string p1, string p2, string p3) { Action(p1, p2, p3); }
		public void BatchClassRemoveFolderClass(string p1, string p2, string p3) { Action(p1, p2, p3); }
		public void BatchClassInsertQueue(string p1, string p2, string p3) { Action(p1, p2, p3); }
		public void BatchClassRemoveQueue(string p1, string p2, string p3) { Action(p1, p2, p3); }
		public void BatchClassInsertWorkflowAgent(string p1, string p2, string p3) { Action(p1, p2, p3); }
		public void BatchClassRemoveWorkflowAgent(string p1, string p2, string p3) { Action(p1, p2, p3); }
		public void BatchClassPublish(string p1, string p2) { Action(p1, p2); }
		public void BatchClassRemove(string p1, string p2) { Action(p1, p2); }
		public void BatchClassRename(string p1, string p2, string p3) { Action(p1, p2, p3); }
		public void BatchClassSelectKtmMenu(string p1, string p2, string p3) { Action(p1, p2, p3); }
		public void DocumentClassAddValidationScript(string p1) { Action(p1); }
		public void DocumentClassEditValidationScript(string p1) { Action(p1); }
		public void RenameDocClass(string p1, string p2) { Action(p1, p2); }
		public void RenameFolderClass(string p1, string p2) { Action(p1, p2); }
		public void FolderClassAddValidationScript(string p1) { Action(p1); }
		public void FolderClassEditValidationScript(string p1) { Action(p1); }
		public void FieldTypeAddScript(string p1) { Action(p1); }
		public void FieldTypeEditScript(string p1) { Action(p1); }
		public void CustomModuleAdd(string p1, string p2) { Action(p1, p2); }
		public void CustomModuleRemove(string p1, string p2) { Action(p1, p2); }
		public void WorkflowAgentAdd(string p1, string p2) { Action(p1, p2); }
		public void WorkflowAgentRemove(string p1, string p2) { Action(p1, p2); }
		public void ExportConnectorAdd(string p1, string p2, string p3) { Action(p1, p2, p3); }
		public void ExportConnectorRemove(string p1, string p2, string p3) { Action(p1, p2, p3); }
		/// <summary>
		/// The four switch actions below pass no arguments, so each event row holds only the action
		/// name and its time.
		/// </summary>
		public void EnableUserProfiles() { Action(); }
		public void DisableUserProfiles() { Action(); }
		public void EnableSingleSignon() { Action(); }
		public void DisableSingleSignon() { Action(); }
		public void GroupAddAssignedClass(string p1, string p2) { Action(p1, p2); }
		public void GroupRemoveAssignedClass(string p1, string p2) { Action(p1, p2); }
		public void GroupAddAssignedModule(string p1, string p2) { Action(p1, p2); }
		public void GroupRemoveAssignedModule(string p1, string p2) { Action(p1, p2); }
		public void GroupCopy(string p1, string p2) { Action(p1, p2); }
		public void GroupCreate(string p1) { Action(p1); }
		public void GroupRemove(string p1) { Action(p1); }
		public void GroupEditMembers(string p1) { Action(p1); }
		public void GroupEnableAdminAccess(string p1) { Action(p1); }
		public void GroupDisableAdminAccess(string p1) { Action(p1); }
		public void GroupImport(string p1, string p2) { Action(p1, p2); }
		public void GroupExport(string p1, string p2) { Action(p1, p2); }
		public void UserAllowProfileManagement(string p1) { Action(p1); }
		public void UserForbidProfileManagement(string p1) { Action(p1); }
		public void GroupAllowProfileManagement(string p1) { Action(p1); }
		public void GroupForbidProfileManagement(string p1) { Action(p1); }
		public void UserAddAssignedClass(string p1, string p2) { Action(p1, p2); }
		public void UserRemoveAssignedClass(string p1, string p2) { Action(p1, p2); }
		public void UserAddAssignedModule(string p1, string p2) { Action(p1, p2); }
		public void UserRemoveAssignedModule(string p1, string p2) { Action(p1, p2); }
		public void UserCopy(string p1, string p2) { Action(p1, p2); }
		public void UserCreate(string p1) { Action(p1); }
		public void UserRemove(string p1) { Action(p1); }
		public void UserEnableAdminAccess(string p1) { Action(p1); }
		public void UserDisableAdminAccess(string p1) { Action(p1); }
		public void UserExport(string p1, string p2) { Action(p1, p2); }
		public void UserImport(string p1, string p2) { Action(p1, p2); }
		public void RecognitionProfileAddScript(string p1) { Action(p1); }
		/// <summary>
		/// Like every action here, this writes one StatsReportingEvent row at once, through the
		/// same database that holds the launch row.
		/// </summary>
		public void RecognitionProfileEditScript(string p1) { Action(p1); }
	}
}
