/*
 * Records administration actions through two independent channels: an audit table written by a
 * batch-catalog database client, and a reporting engine admin session that receives a subset of
 * the same events. Open must run first. It stores the session info, creates the database client,
 * reads whether user tracking is on, and opens the reporting session only when reporting is
 * enabled. Each public action method writes its audit record first and then, for actions the
 * reporting engine accepts, forwards the event if reporting is enabled and a session exists. The
 * session info object is shared state: audit setup fills its machine and Windows user fields, and
 * every later audit record copies them out. Close releases the database client and, when reporting
 * is enabled, closes the reporting engine.
 */
using Galtarix.Capture.Reporting.Interfaces;

namespace Galtarix.Capture.Reporting
{
    using System;

    public class AdminSession : IAdminSession
    {
        /// <summary>
        /// Reporting engine admin session. It stays null until Open runs with reporting enabled and
        /// is cleared by Close, so every forwarding method tests it before use.
        /// </summary>
        Galtarix.Reporting.Integration.IAdminSession _implementation = null;
        /// <summary>
        /// Session information handed to Open. Every other member reads its flags and identity
        /// fields, so Open has to be called before any of them.
        /// </summary>
        ISessionInfo _info = null;

        /// <summary>
        /// Database client that writes the audit records. InitializeAuditSession creates it lazily,
        /// and Close disposes it and resets it to null.
        /// </summary>
        private BCDBCom.BatchCatDBClient m_oBCDbClient;

        /// <summary>
        /// Prepares auditing for the session. The client is created and opened only when none
        /// exists, and the tracking flag is read from the database at that moment. When auditing is
        /// on, the stats database is opened in audit mode and attached to the client. Machine and
        /// Windows user details are captured once per session info.
        /// </summary>
        private void InitializeAuditSession()
        {
            // AuditEnabled is refreshed only when a new client is created. If a client already
            // exists, the value the session info holds is kept as is.
            if (null == m_oBCDbClient)
            {
                m_oBCDbClient = new BCDBCom.BatchCatDBClient();
                m_oBCDbClient.OpenDatabase();
                // This flag gates both the stats database setup below and every later
                // InsertActionAudit call.
                _info.AuditEnabled = m_oBCDbClient.IsUserTrackingEnabled();
            }

            //If user wants to track audit info, open audit DB
            if (_info.AuditEnabled)
            {
                Galtarix.IKdoLib.KdoDatabase oKdoDatabase;
                oKdoDatabase = new Galtarix.IKdoLib.KdoDatabase();
                // The activation password is set before OpenStatsDB is called, and the audit flag
                // is set after it, before the database is passed to the client.
                oKdoDatabase.ActivatePassword = Galtarix.Capture.Reporting.Global.ACTIVATE_PWD;
                oKdoDatabase.OpenStatsDB();
                oKdoDatabase.StatsAuditDB = true;
                // A ref parameter of type object needs a variable of exactly that type, so the
                // database is first assigned to an object local.
                object oStatsDatabase = oKdoDatabase;
                m_oBCDbClient.SetDatabase(ref oStatsDatabase);
            }

            // Initialize machinename, machineaddress etc. only if this is first call
            if (_info.AuditEnabled && String.IsNullOrEmpty(_info.WindowsUserID))
            {
                // Arguments passed by ref must be definitely assigned before the call, hence the
                // empty starting values.
                String strWindowsUserName = "";
                String strWindowsUserFullName = "";

                _info.MachineName = System.Environment.MachineName;
                _info.MachineAddress = Global.GetIPAddr();

                // Yields the short Windows user name and the full name through the two ref
                // arguments.
                Global.GetCurrentUserInfo(ref strWindowsUserName, ref strWindowsUserFullName);

                _info.WindowsUserID = strWindowsUserName;
                _info.WindowsUserName = strWindowsUserFullName;
            }
        }

        /// <summary>
        /// Open Reporting Admin session
        /// </summary>
        /// <param name="info">ISessionInfo which contains session information</param>
        public void Open(ISessionInfo info)
        {
            // The info is stored before InitializeAuditSession, because that method both reads and
            // writes it.
            _info = info;
            InitializeAuditSession();

            // Auditing has already been set up whatever this flag says; only the reporting session
            // depends on it.
            if (!_info.ReportingEnabled)
            {
                return;
            }

            // The reporting engine takes the wrapped object, so the interface is cast to the
            // concrete SessionInfo. An ISessionInfo of another class would raise
            // InvalidCastException here.
            _implementation = Galtarix.Reporting.Integration.Reporting.OpenAdminSession(((Galtarix.Capture.Reporting.SessionInfo)_info).Implementation);
        }

        /// <summary>
        /// Current Administration module session information
        /// </summary>
        public ISessionInfo SessionInfo
        {
            // Returns the object passed to Open, including any machine and user fields filled in
            // during audit setup.
            get { return _info; }
        }

        /// <summary>
        /// Close admin session
        /// </summary>
        public void Close()
        {
            // The client is released even when reporting is disabled. Resetting it to null makes a
            // later Open build a fresh client and re-read the tracking flag.
            if (null != m_oBCDbClient)
            {
                m_oBCDbClient.Dispose();
                m_oBCDbClient = null;
            }

            // The reporting flag is read from the session info, so Close also needs Open to have
            // run.
            if (!_info.ReportingEnabled)
            {
                return;
            }

            // Close Reporting Engine database
            try
            {
                // Any error from closing the reporting engine is swallowed, so _implementation is
                // still cleared below.
                Galtarix.Reporting.Integration.Reporting.Close();
            }
            catch { }

            _implementation = null;
        }

        /// <summary>
        /// Writes one audit row for an action. It returns without writing when auditing is off or
        /// no client exists. The four free-text parameters carry action-specific values in order.
        /// For example, BatchClassRename("A", "B") stores ActionKey
        /// (int)AdminActionType.BatchClassRename with Param1 "A", Param2 "B", and Param3 and Param4
        /// empty.
        /// </summary>
        private void InsertActionAudit(AdminActionType oActionKeyID, String sParam1 = "", String sParam2 = "", String sParam3 = "", String sParam4 = "")
        {
            if (!_info.AuditEnabled)
            {
                return;
            }
            if (null != m_oBCDbClient)
            {
                // An exception from the insert is not handled here; it reaches the public caller,
                // which then skips its own reporting step.
                try
                {
                    BCDBCom.ActionAuditRecord oItem = new BCDBCom.ActionAuditRecord();
                    oItem.ActionKey = (int)oActionKeyID;
                    // Local time is recorded, not UTC.
                    oItem.ActionDateTime = System.DateTime.Now;
                    // Identity fields come from the session info. The Windows and machine fields
                    // are filled only if audit setup ran with auditing on.
                    oItem.ModuleName = _info.ModuleName;
                    oItem.ModuleUniqueID = _info.ModuleId;
                    oItem.UserID = _info.UserId;
                    oItem.UserName = _info.UserName;
                    oItem.WindowsUserID = _info.WindowsUserID;
                    oItem.WindowsUserName = _info.WindowsUserName;
                    oItem.StationID = _info.Station;
                    oItem.MachineName = _info.MachineName;
                    oItem.MachineAddress = _info.MachineAddress;
                    oItem.SiteID = _info.SiteId;
                    oItem.SiteName = _info.SiteName;
                    oItem.Param1 = sParam1;
                    oItem.Param2 = sParam2;
                    oItem.Param3 = sParam3;
                    oItem.Param4 = sParam4;
                    m_oBCDbClient.InsertActionAudit(oItem);
                }
                catch (System.Runtime.InteropServices.COMException)
                {
                    throw;
                }
            }

        }

        /// <summary>
        /// The audit key depends on the flag: true records LogonSuccess and false records
        /// LogonError. In both cases the user id and name go into Param1 and Param2, and the same
        /// flag is forwarded to reporting.
        /// </summary>
        public void Logon(String strUserId, String strUserName, bool bSuccessfulLogon)
        {
            InsertActionAudit((bSuccessfulLogon ? AdminActionType.LogonSuccess : AdminActionType.LogonError), strUserId, strUserName, "", "");

            // This guard recurs in every forwarding method. _implementation is null when Open saw
            // reporting disabled or after Close, so both conditions are tested before the call.
            if (!_info.ReportingEnabled || (null == _implementation))
            {
                return;
            }

            _implementation.Logon(strUserId, strUserName, bSuccessfulLogon);
        }

        /// <summary>
        /// Logoff carries no parameters in either the audit row or the reporting call.
        /// </summary>
        public void Logoff()
        {
            InsertActionAudit(AdminActionType.Logoff, "", "", "", "");

            if (!_info.ReportingEnabled || (null == _implementation))
            {
                return;
            }

            _implementation.Logoff();
        }

        /// <summary>
        /// For batch class events the reporting call takes an extra second argument, passed here as
        /// an empty string.
        /// </summary>
        public void BatchClassCreate(String batchClassName)
        {
            InsertActionAudit(AdminActionType.BatchClassCreate, batchClassName, "", "", "");

            if (!_info.ReportingEnabled || (null == _implementation))
            {
                return;
            }

            _implementation.BatchClassCreate(batchClassName, "");
        }

        /// <summary>
        /// The audit row stores the batch class and cab name in Param1 and Param2. The reporting
        /// call puts the empty string between them, so the cab name becomes its third argument.
        /// </summary>
        public void BatchClassExport(String batchClassName, String cabName)
        {
            InsertActionAudit(AdminActionType.BatchClassExport, batchClassName, cabName, "", "");

            if (!_info.ReportingEnabled || (null == _implementation))
            {
                return;
            }

            _implementation.BatchClassExport(batchClassName, "", cabName);
        }

        /// <summary>
        /// Same argument layout as export: the audit gets the name and cab, and reporting gets the
        /// name, an empty string, then the cab.
        /// </summary>
        public void BatchClassImport(String batchClassName, String cabName)
        {
            InsertActionAudit(AdminActionType.BatchClassImport, batchClassName, cabName, "", "");

            if (!_info.ReportingEnabled || (null == _implementation))
            {
                return;
            }

            _implementation.BatchClassImport(batchClassName, "", cabName);
        }

        /// <summary>
        /// Audit Param2 holds the document class name, which is the third argument of the reporting
        /// call.
        /// </summary>
        public void BatchClassInsertDocClass(String batchClassName, String docClassName)
        {
            InsertActionAudit(AdminActionType.BatchClassInsertDocClass, batchClassName, docClassName, "", "");

            if (!_info.ReportingEnabled || (null == _implementation))
            {
                return;
            }

            _implementation.BatchClassInsertDocClass(batchClassName, "", docClassName);
        }

        /// <summary>
        /// Mirror of the insert above, using the remove action key and reporting method.
        /// </summary>
        public void BatchClassRemoveDocClass(String batchClassName, String docClassName)
        {
            InsertActionAudit(AdminActionType.BatchClassRemoveDocClass, batchClassName, docClassName, "", "");

            if (!_info.ReportingEnabled || (null == _implementation))
            {
                return;
            }

            _implementation.BatchClassRemoveDocClass(batchClassName, "", docClassName);
        }

        /// <summary>
        /// Folder class insertion uses the same layout as document class insertion.
        /// </summary>
        public void BatchClassInsertFolderClass(String batchClassName, String folderClassName)
        {
            InsertActionAudit(AdminActionType.BatchClassInsertFolderClass, batchClassName, folderClassName, "", "");

            if (!_info.ReportingEnabled || (null == _implementation))
            {
                return;
            }

            _implementation.BatchClassInsertFolderClass(batchClassName, "", folderClassName);
        }

        /// <summary>
        /// Mirror of folder class insertion with the remove key.
        /// </summary>
        public void BatchClassRemoveFolderClass(String batchClassName, String folderClassName)
        {
            InsertActionAudit(AdminActionType.BatchClassRemoveFolderClass, batchClassName, folderClassName, "", "");

            if (!_info.ReportingEnabled || (null == _implementation))
            {
                return;
            }

            _implementation.BatchClassRemoveFolderClass(batchClassName, "", folderClassName);
        }

        /// <summary>
        /// The queue name goes to audit Param2 and to the third reporting argument.
        /// </summary>
        public void BatchClassInsertQueue(String batchClassName, String queueName)
        {
            InsertActionAudit(AdminActionType.BatchClassInsertQueue, batchClassName, queueName, "", "");

            if (!_info.ReportingEnabled || (null == _implementation))
            {
                return;
            }

            _implementation.BatchClassInsertQueue(batchClassName, "", queueName);
        }

        /// <summary>
        /// Mirror of queue insertion with the remove key.
        /// </summary>
        public void BatchClassRemoveQueue(String batchClassName, String queueName)
        {
            InsertActionAudit(AdminActionType.BatchClassRemoveQueue, batchClassName, queueName, "", "");

            if (!_info.ReportingEnabled || (null == _implementation))
            {
                return;
            }

            _implementation.BatchClassRemoveQueue(batchClassName, "", queueName);
        }

        /// <summary>
        /// The agent name goes to audit Param2 and to the third reporting argument.
        /// </summary>
        public void BatchClassInsertWorkflowAgent(String batchClassName, String agentName)
        {
            InsertActionAudit(AdminActionType.BatchClassInsertWorkflowAgent, batchClassName, agentName, "", "");

            if (!_info.ReportingEnabled || (null == _implementation))
            {
                return;
            }

            _implementation.BatchClassInsertWorkflowAgent(batchClassName, "", agentName);
        }

        /// <summary>
        /// Mirror of agent insertion with the remove key.
        /// </summary>
        public void BatchClassRemoveWorkflowAgent(String batchClassName, String agentName)
        {
            InsertActionAudit(AdminActionType.BatchClassRemoveWorkflowAgent, batchClassName, agentName, "", "");

            if (!_info.ReportingEnabled || (null == _implementation))
            {
                return;
            }

            _implementation.BatchClassRemoveWorkflowAgent(batchClassName, "", agentName);
        }

        /// <summary>
        /// Only the batch class name is recorded, and reporting gets an empty second argument.
        /// </summary>
        public void BatchClassPublish(String batchClassName)
        {
            InsertActionAudit(AdminActionType.BatchClassPublish, batchClassName, "", "", "");

            if (!_info.ReportingEnabled || (null == _implementation))
            {
                return;
            }

            _implementation.BatchClassPublish(batchClassName, "");
        }

        /// <summary>
        /// Same layout as publish, using the remove key.
        /// </summary>
        public void BatchClassRemove(String batchClassName)
        {
            InsertActionAudit(AdminActionType.BatchClassRemove, batchClassName, "", "", "");

            if (!_info.ReportingEnabled || (null == _implementation))
            {
                return;
            }

            _implementation.BatchClassRemove(batchClassName, "");
        }

        /// <summary>
        /// Unlike the other batch class calls, reporting receives the original and new names first
        /// and the empty string last.
        /// </summary>
        public void BatchClassRename(String originalName, String newName)
        {
            InsertActionAudit(AdminActionType.BatchClassRename, originalName, newName, "", "");

            if (!_info.ReportingEnabled || (null == _implementation))
            {
                return;
            }

            _implementation.BatchClassRename(originalName, newName, "");
        }

        /// <summary>
        /// The audit key is BatchClassKtmMenuSelected while the reporting method is
        /// BatchClassSelectKtmMenu. The menu text goes to Param2 and to the third reporting
        /// argument.
        /// </summary>
        public void BatchClassSelectKtmMenu(String batchClassName, String menuText)
        {
            InsertActionAudit(AdminActionType.BatchClassKtmMenuSelected, batchClassName, menuText, "", "");

            if (!_info.ReportingEnabled || (null == _implementation))
            {
                return;
            }

            _implementation.BatchClassSelectKtmMenu(batchClassName, "", menuText);
        }

        /// <summary>
        /// Audit only: this event is never sent to the reporting engine.
        /// </summary>
        public void BatchClassChangeProp(String batchClassName)
        {
            InsertActionAudit(AdminActionType.BatchClassChangeProp, batchClassName, "", "", "");
        }

        /// <summary>
        /// Audit only. No batch class name is involved; Param1 holds the old option and Param2 the
        /// new one.
        /// </summary>
        public void BatchClassVersionOption(String oldOption, String newOption)
        {
            InsertActionAudit(AdminActionType.BatchClassVersionOption, oldOption, newOption, "", "");
        }

        /// <summary>
        /// Audit only, using three parameters: class name, old version and new version.
        /// </summary>
        public void BatchClassRepublishVersion(String batchClassName, String oldVersionNum, String newVersionNum)
        {
            InsertActionAudit(AdminActionType.BatchClassRepublishVersion, batchClassName, oldVersionNum, newVersionNum, "");
        }

        /// <summary>
        /// Audit only; the version number is stored as text in Param2.
        /// </summary>
        public void BatchClassDeleteVersion(String batchClassName, String versionNum)
        {
            InsertActionAudit(AdminActionType.BatchClassDeleteVersion, batchClassName, versionNum, "", "");
        }

        /// <summary>
        /// Validation script add and edit are forwarded with the document class name alone.
        /// </summary>
        public void DocumentClassAddValidationScript(String docClassName)
        {
            InsertActionAudit(AdminActionType.DocumentClassAddValidationScript, docClassName, "", "", "");

            if (!_info.ReportingEnabled || (null == _implementation))
            {
                return;
            }

            _implementation.DocumentClassAddValidationScript(docClassName);
        }

        /// <summary>
        /// Same as adding a validation script, with the edit key and reporting method.
        /// </summary>
        public void DocumentClassEditValidationScript(String docClassName)
        {
            InsertActionAudit(AdminActionType.DocumentClassEditValidationScript, docClassName, "", "", "");

            if (!_info.ReportingEnabled || (null == _implementation))
            {
                return;
            }

            _implementation.DocumentClassEditValidationScript(docClassName);
        }

        /// <summary>
        /// Rename is forwarded with both names; the audit stores them in Param1 and Param2.
        /// </summary>
        public void RenameDocClass(String originalDocClassName, String newDocClassName)
        {
            InsertActionAudit(AdminActionType.DocumentClassRename, originalDocClassName, newDocClassName, "", "");

            if (!_info.ReportingEnabled || (null == _implementation))
            {
                return;
            }

            _implementation.RenameDocClass(originalDocClassName, newDocClassName);
        }

        /// <summary>
        /// Document class add, remove, property change, form type changes, script removal and
        /// database validation changes below are written to the audit table only.
        /// </summary>
        public void DocumentClassAdd(String docClassName)
        {
            InsertActionAudit(AdminActionType.DocumentClassAdd, docClassName, "", "", "");
        }

        public void DocumentClassRemove(String docClassName)
        {
            InsertActionAudit(AdminActionType.DocumentClassRemove, docClassName, "", "", "");
        }

        public void DocumentClassChangeProp(String docClassName)
        {
            InsertActionAudit(AdminActionType.DocumentClassChangeProp, docClassName, "", "", "");
        }

        public void DocumentClassAddFormType(String docClassName, String formtypeName)
        {
            InsertActionAudit(AdminActionType.DocumentClassAddFormType, docClassName, formtypeName, "", "");
        }

        public void DocumentClassRemoveFormType(String docClassName, String formtypeName)
        {
            InsertActionAudit(AdminActionType.DocumentClassRemoveFormType, docClassName, formtypeName, "", "");
        }

        public void DocumentClassRemoveValidationScript(String docClassName)
        {
            InsertActionAudit(AdminActionType.DocumentClassRemoveValidationScript, docClassName, "", "", "");
        }

        public void DocumentClassAddDatabaseValidation(String docClassName)
        {
            InsertActionAudit(AdminActionType.DocumentClassAddDatabaseValidation, docClassName, "", "", "");
        }

        public void DocumentClassRemoveDatabaseValidation(String docClassName)
        {
            InsertActionAudit(AdminActionType.DocumentClassRemoveDatabaseValidation, docClassName, "", "", "");
        }

        /// <summary>
        /// Audit only. This is one of the few document class events that uses three parameters:
        /// batch class, document class and connector.
        /// </summary>
        public void DocumentClassAddExportConnector(String batchClassName, String docClassName, String exportConnectorName)
        {
            InsertActionAudit(AdminActionType.DocumentClassAddExportConnector, batchClassName, docClassName, exportConnectorName, "");
        }

        public void DocumentClassRemoveExportConnector(String batchClassName, String docClassName, String exportConnectorName)
        {
            InsertActionAudit(AdminActionType.DocumentClassRemoveExportConnector, batchClassName, docClassName, exportConnectorName, "");
        }

        /// <summary>
        /// Audit only. The document class, the old form type name and the new one fill Param1 to
        /// Param3.
        /// </summary>
        public void FormTypeRename(String docClassName, String originalFormTypeName, String newFormTypeName)
        {
            InsertActionAudit(AdminActionType.FormTypeRename, docClassName, originalFormTypeName, newFormTypeName, "");
        }

        /// <summary>
        /// Audit only; the sample page index arrives as a string and is stored unchanged in Param3.
        /// </summary>
        public void FormTypeAddSamplePage(String docClassName, String formTypeName, String strIndex)
        {
            InsertActionAudit(AdminActionType.FormTypeAddSamplePage, docClassName, formTypeName, strIndex, "");
        }

        /// <summary>
        /// Audit only, with the same layout as adding a sample page.
        /// </summary>
        public void FormTypeRemoveSamplePage(String docClassName, String formTypeName, String strIndex)
        {
            InsertActionAudit(AdminActionType.FormTypeRemoveSamplePage, docClassName, formTypeName, strIndex, "");
        }

        /// <summary>
        /// Audit only, recording the document class and the form type.
        /// </summary>
        public void FormTypeChangeProp(String docClassName, String formTypeName)
        {
            InsertActionAudit(AdminActionType.FormTypeChangeProp, docClassName, formTypeName, "", "");
        }

        /// <summary>
        /// Audit only; adding a folder class is not forwarded.
        /// </summary>
        public void FolderClassAdd(String folderClassName)
        {
            InsertActionAudit(AdminActionType.FolderClassAdd, folderClassName, "", "", "");
        }

        /// <summary>
        /// Forwarded under the reporting method name RenameFolderClass, with the old name first.
        /// </summary>
        public void FolderClassRename(String strOldName, String strNewName)
        {
            InsertActionAudit(AdminActionType.FolderClassRename, strOldName, strNewName, "", "");

            if (!_info.ReportingEnabled || (null == _implementation))
            {
                return;
            }

            _implementation.RenameFolderClass(strOldName, strNewName);
        }

        /// <summary>
        /// Folder class removal, property change and script removal are audit only.
        /// </summary>
        public void FolderClassRemove(String folderClassName)
        {
            InsertActionAudit(AdminActionType.FolderClassRemove, folderClassName, "", "", "");
        }

        public void FolderClassChangeProp(String folderClassName)
        {
            InsertActionAudit(AdminActionType.FolderClassChangeProp, folderClassName, "", "", "");
        }

        public void FolderClassRemoveValidationScript(String folderClassName)
        {
            InsertActionAudit(AdminActionType.FolderClassRemoveValidationScript, folderClassName, "", "", "");
        }

        /// <summary>
        /// Adding and editing a folder class validation script are forwarded with the folder class
        /// name alone.
        /// </summary>
        public void FolderClassAddValidationScript(String folderClassName)
        {
            InsertActionAudit(AdminActionType.FolderClassAddValidationScript, folderClassName, "", "", "");

            if (!_info.ReportingEnabled || (null == _implementation))
            {
                return;
            }

            _implementation.FolderClassAddValidationScript(folderClassName);
        }

        /// <summary>
        /// Same as adding, with the edit key and reporting method.
        /// </summary>
        public void FolderClassEditValidationScript(String folderClassName)
        {
            InsertActionAudit(AdminActionType.FolderClassEditValidationScript, folderClassName, "", "", "");

            if (!_info.ReportingEnabled || (null == _implementation))
            {
                return;
            }

            _implementation.FolderClassEditValidationScript(folderClassName);
        }

        /// <summary>
        /// Adding and editing field type scripts are forwarded; adding, removing, property changes
        /// and script removal below are not.
        /// </summary>
        public void FieldTypeAddScript(String fieldTypeName)
        {
            InsertActionAudit(AdminActionType.FieldTypeAddScript, fieldTypeName, "", "", "");

            if (!_info.ReportingEnabled || (null == _implementation))
            {
                return;
            }

            _implementation.FieldTypeAddScript(fieldTypeName);
        }

        /// <summary>
        /// Same as adding a script, with the edit key and reporting method.
        /// </summary>
        public void FieldTypeEditScript(String fieldTypeName)
        {
            InsertActionAudit(AdminActionType.FieldTypeEditScript, fieldTypeName, "", "", "");

            if (!_info.ReportingEnabled || (null == _implementation))
            {
                return;
            }

            _implementation.FieldTypeEditScript(fieldTypeName);
        }

        /// <summary>
        /// Audit only; field type events below this point are not forwarded.
        /// </summary>
        public void FieldTypeAdd(String fieldTypeName)
        {
            InsertActionAudit(AdminActionType.FieldTypeAdd, fieldTypeName, "", "", "");
        }

        public void FieldTypeRemove(String fieldTypeName)
        {
            InsertActionAudit(AdminActionType.FieldTypeRemove, fieldTypeName, "", "", "");
        }

        public void FieldTypeRemoveScript(String fieldTypeName)
        {
            InsertActionAudit(AdminActionType.FieldTypeRemoveScript, fieldTypeName, "", "", "");
        }

        public void FieldTypeChangeProp(String fieldTypeName)
        {
            InsertActionAudit(AdminActionType.FieldTypeChangeProp, fieldTypeName, "", "", "");
        }

        /// <summary>
        /// The sample page zone events are the only ones here that fill all four audit parameters:
        /// document class, form type, sample order and field. They are audit only.
        /// </summary>
        public void SamplePageInsertZone(String docClassName, String formTypeName, String strSampleOrder, String strField)
        {
            InsertActionAudit(AdminActionType.SamplePageInsertZone, docClassName, formTypeName, strSampleOrder, strField);
        }

        /// <summary>
        /// Same four-parameter audit row as zone insertion, with the edit key.
        /// </summary>
        public void SamplePageEditZone(String docClassName, String formTypeName, String strSampleOrder, String strField)
        {
            InsertActionAudit(AdminActionType.SamplePageEditZone, docClassName, formTypeName, strSampleOrder, strField);
        }

        /// <summary>
        /// Same four-parameter audit row, with the remove key.
        /// </summary>
        public void SamplePageRemoveZone(String docClassName, String formTypeName, String strSampleOrder, String strField)
        {
            InsertActionAudit(AdminActionType.SamplePageRemoveZone, docClassName, formTypeName, strSampleOrder, strField);
        }

        /// <summary>
        /// Same four-parameter audit row, with the paste key.
        /// </summary>
        public void SamplePagePasteZone(String docClassName, String formTypeName, String strSampleOrder, String strField)
        {
            InsertActionAudit(AdminActionType.SamplePagePasteZone, docClassName, formTypeName, strSampleOrder, strField);
        }

        /// <summary>
        /// The audit stores id, name and version, but the reporting call receives only name and
        /// version.
        /// </summary>
        public void CustomModuleAdd(String id, String name, String version)
        {
            InsertActionAudit(AdminActionType.CustomModuleAdd, id, name, version, "");

            if (!_info.ReportingEnabled || (null == _implementation))
            {
                return;
            }

            _implementation.CustomModuleAdd(name, version);
        }

        /// <summary>
        /// Mirror of adding a custom module: the id is audited but not forwarded.
        /// </summary>
        public void CustomModuleRemove(String id, String name, String version)
        {
            InsertActionAudit(AdminActionType.CustomModuleRemove, id, name, version, "");

            if (!_info.ReportingEnabled || (null == _implementation))
            {
                return;
            }

            _implementation.CustomModuleRemove(name, version);
        }

        /// <summary>
        /// Workflow agents have no id; name and version go to both channels.
        /// </summary>
        public void WorkflowAgentAdd(String name, String version)
        {
            InsertActionAudit(AdminActionType.WorkflowAgentAdd, name, version, "", "");

            if (!_info.ReportingEnabled || (null == _implementation))
            {
                return;
            }

            _implementation.WorkflowAgentAdd(name, version);
        }

        /// <summary>
        /// Mirror of adding a workflow agent.
        /// </summary>
        public void WorkflowAgentRemove(String name, String version)
        {
            InsertActionAudit(AdminActionType.WorkflowAgentRemove, name, version, "", "");

            if (!_info.ReportingEnabled || (null == _implementation))
            {
                return;
            }

            _implementation.WorkflowAgentRemove(name, version);
        }

        /// <summary>
        /// Unlike custom modules, export connectors pass the id to reporting as well.
        /// </summary>
        public void ExportConnectorAdd(String id, String name, String version)
        {
            InsertActionAudit(AdminActionType.ExportConnectorAdd, id, name, version, "");

            if (!_info.ReportingEnabled || (null == _implementation))
            {
                return;
            }

            _implementation.ExportConnectorAdd(id, name, version);
        }

        /// <summary>
        /// Mirror of adding an export connector, with the id forwarded too.
        /// </summary>
        public void ExportConnectorRemove(String id, String name, String version)
        {
            InsertActionAudit(AdminActionType.ExportConnectorRemove, id, name, version, "");

            if (!_info.ReportingEnabled || (null == _implementation))
            {
                return;
            }

            _implementation.ExportConnectorRemove(id, name, version);
        }

        /// <summary>
        /// The user profile and single sign-on toggles carry no parameters; each records its own
        /// action key and makes a matching reporting call.
        /// </summary>
        public void EnableUserProfiles()
        {
            InsertActionAudit(AdminActionType.EnableUserProfiles, "", "", "", "");

            if (!_info.ReportingEnabled || (null == _implementation))
            {
                return;
            }

            _implementation.EnableUserProfiles();
        }

        /// <summary>
        /// Parameterless toggle, like enabling user profiles.
        /// </summary>
        public void DisableUserProfiles()
        {
            InsertActionAudit(AdminActionType.DisableUserProfiles, "", "", "", "");

            if (!_info.ReportingEnabled || (null == _implementation))
            {
                return;
            }

            _implementation.DisableUserProfiles();
        }

        /// <summary>
        /// Parameterless toggle with its own key and reporting call.
        /// </summary>
        public void EnableSingleSignon()
        {
            InsertActionAudit(AdminActionType.EnableSingleSignon, "", "", "", "");

            if (!_info.ReportingEnabled || (null == _implementation))
            {
                return;
            }

            _implementation.EnableSingleSignon();
        }

        /// <summary>
        /// Parameterless toggle with its own key and reporting call.
        /// </summary>
        public void DisableSingleSignon()
        {
            InsertActionAudit(AdminActionType.DisableSingleSignon, "", "", "", "");

            if (!_info.ReportingEnabled || (null == _implementation))
            {
                return;
            }

            _implementation.DisableSingleSignon();
        }

        /// <summary>
        /// Group id in Param1 and batch class name in Param2; both go to the reporting call.
        /// </summary>
        public void GroupAddAssignedClass(String groupId, String batchClassName)
        {
            InsertActionAudit(AdminActionType.GroupAddAssignedClass, groupId, batchClassName, "", "");

            if (!_info.ReportingEnabled || (null == _implementation))
            {
                return;
            }

            _implementation.GroupAddAssignedClass(groupId, batchClassName);
        }

        /// <summary>
        /// Mirror of assigning a batch class to a group.
        /// </summary>
        public void GroupRemoveAssignedClass(String groupId, String batchClassName)
        {
            InsertActionAudit(AdminActionType.GroupRemoveAssignedClass, groupId, batchClassName, "", "");

            if (!_info.ReportingEnabled || (null == _implementation))
            {
                return;
            }

            _implementation.GroupRemoveAssignedClass(groupId, batchClassName);
        }

        /// <summary>
        /// The module name is audited in Param3 but not sent to reporting, which receives the group
        /// id and module id only.
        /// </summary>
        public void GroupAddAssignedModule(String groupId, String modId, String modName)
        {
            InsertActionAudit(AdminActionType.GroupAddAssignedModule, groupId, modId, modName, "");

            if (!_info.ReportingEnabled || (null == _implementation))
            {
                return;
            }

            _implementation.GroupAddAssignedModule(groupId, modId);
        }

        /// <summary>
        /// Mirror of module assignment: the module name is audited but not forwarded.
        /// </summary>
        public void GroupRemoveAssignedModule(String groupId, String modId, String modName)
        {
            InsertActionAudit(AdminActionType.GroupRemoveAssignedModule, groupId, modId, modName, "");

            if (!_info.ReportingEnabled || (null == _implementation))
            {
                return;
            }

            _implementation.GroupRemoveAssignedModule(groupId, modId);
        }

        /// <summary>
        /// The source group name goes first and the new name second, in both channels.
        /// </summary>
        public void GroupCopy(String originalName, String newName)
        {
            InsertActionAudit(AdminActionType.GroupCopy, originalName, newName, "", "");

            if (!_info.ReportingEnabled || (null == _implementation))
            {
                return;
            }

            _implementation.GroupCopy(originalName, newName);
        }

        /// <summary>
        /// Group creation, removal, member editing and admin access changes take only the group id.
        /// </summary>
        public void GroupCreate(String groupId)
        {
            InsertActionAudit(AdminActionType.GroupCreate, groupId, "", "", "");

            if (!_info.ReportingEnabled || (null == _implementation))
            {
                return;
            }

            _implementation.GroupCreate(groupId);
        }

        /// <summary>
        /// Takes only the group id, like group creation.
        /// </summary>
        public void GroupRemove(String groupId)
        {
            InsertActionAudit(AdminActionType.GroupRemove, groupId, "", "", "");

            if (!_info.ReportingEnabled || (null == _implementation))
            {
                return;
            }

            _implementation.GroupRemove(groupId);
        }

        /// <summary>
        /// Takes only the group id; which members changed is not recorded.
        /// </summary>
        public void GroupEditMembers(String groupId)
        {
            InsertActionAudit(AdminActionType.GroupEditMembers, groupId, "", "", "");

            if (!_info.ReportingEnabled || (null == _implementation))
            {
                return;
            }

            _implementation.GroupEditMembers(groupId);
        }

        /// <summary>
        /// The enable and disable admin access events differ only in their action key and reporting
        /// method.
        /// </summary>
        public void GroupEnableAdminAccess(String groupId)
        {
            InsertActionAudit(AdminActionType.GroupEnableAdminAccess, groupId, "", "", "");

            if (!_info.ReportingEnabled || (null == _implementation))
            {
                return;
            }

            _implementation.GroupEnableAdminAccess(groupId);
        }

        /// <summary>
        /// Mirror of enabling admin access.
        /// </summary>
        public void GroupDisableAdminAccess(String groupId)
        {
            InsertActionAudit(AdminActionType.GroupDisableAdminAccess, groupId, "", "", "");

            if (!_info.ReportingEnabled || (null == _implementation))
            {
                return;
            }

            _implementation.GroupDisableAdminAccess(groupId);
        }

        /// <summary>
        /// The cab file name goes to audit Param2 and to the second reporting argument.
        /// </summary>
        public void GroupImport(String groupId, String cabName)
        {
            InsertActionAudit(AdminActionType.GroupImport, groupId, cabName, "", "");

            if (!_info.ReportingEnabled || (null == _implementation))
            {
                return;
            }

            _implementation.GroupImport(groupId, cabName);
        }

        /// <summary>
        /// Same layout as group import.
        /// </summary>
        public void GroupExport(String groupId, String cabName)
        {
            InsertActionAudit(AdminActionType.GroupExport, groupId, cabName, "", "");

            if (!_info.ReportingEnabled || (null == _implementation))
            {
                return;
            }

            _implementation.GroupExport(groupId, cabName);
        }

        /// <summary>
        /// Allowing profile management is forwarded; the unauthorized-access event below is audit
        /// only.
        /// </summary>
        public void UserAllowProfileManagement(String userId)
        {
            InsertActionAudit(AdminActionType.UserAllowProfileManagement, userId, "", "", "");

            if (!_info.ReportingEnabled || (null == _implementation))
            {
                return;
            }

            _implementation.UserAllowProfileManagement(userId);
        }

        /// <summary>
        /// Audit only: a denied profile access attempt leaves no trace in the reporting engine.
        /// </summary>
        public void UnauthorizedAccessUserProfile(String userId)
        {
            InsertActionAudit(AdminActionType.UnauthorizedAccessUserProfile, userId, "", "", "");
        }

        /// <summary>
        /// Mirror of allowing profile management for a user.
        /// </summary>
        public void UserForbidProfileManagement(String userId)
        {
            InsertActionAudit(AdminActionType.UserForbidProfileManagement, userId, "", "", "");

            if (!_info.ReportingEnabled || (null == _implementation))
            {
                return;
            }

            _implementation.UserForbidProfileManagement(userId);
        }

        /// <summary>
        /// Group-level version of the user profile management permission.
        /// </summary>
        public void GroupAllowProfileManagement(String groupId)
        {
            InsertActionAudit(AdminActionType.GroupAllowProfileManagement, groupId, "", "", "");

            if (!_info.ReportingEnabled || (null == _implementation))
            {
                return;
            }

            _implementation.GroupAllowProfileManagement(groupId);
        }

        /// <summary>
        /// Mirror of allowing profile management for a group.
        /// </summary>
        public void GroupForbidProfileManagement(String groupId)
        {
            InsertActionAudit(AdminActionType.GroupForbidProfileManagement, groupId, "", "", "");

            if (!_info.ReportingEnabled || (null == _implementation))
            {
                return;
            }

            _implementation.GroupForbidProfileManagement(groupId);
        }

        /// <summary>
        /// The user id and batch class name go to both channels.
        /// </summary>
        public void UserAddAssignedClass(String userId, String batchClassName)
        {
            InsertActionAudit(AdminActionType.UserAddAssignedClass, userId, batchClassName, "", "");

            if (!_info.ReportingEnabled || (null == _implementation))
            {
                return;
            }

            _implementation.UserAddAssignedClass(userId, batchClassName);
        }

        /// <summary>
        /// Mirror of assigning a batch class to a user.
        /// </summary>
        public void UserRemoveAssignedClass(String userId, String batchClassName)
        {
            InsertActionAudit(AdminActionType.UserRemoveAssignedClass, userId, batchClassName, "", "");

            if (!_info.ReportingEnabled || (null == _implementation))
            {
                return;
            }

            _implementation.UserRemoveAssignedClass(userId, batchClassName);
        }

        /// <summary>
        /// As with groups, the module name is audited in Param3 and dropped from the reporting
        /// call.
        /// </summary>
        public void UserAddAssignedModule(String userId, String modId, String modName)
        {
            InsertActionAudit(AdminActionType.UserAddAssignedModule, userId, modId, modName, "");

            if (!_info.ReportingEnabled || (null == _implementation))
            {
                return;
            }

            _implementation.UserAddAssignedModule(userId, modId);
        }

        /// <summary>
        /// Mirror of user module assignment: the module name is audited only.
        /// </summary>
        public void UserRemoveAssignedModule(String userId, String modId, String modName)
        {
            InsertActionAudit(AdminActionType.UserRemoveAssignedModule, userId, modId, modName, "");

            if (!_info.ReportingEnabled || (null == _implementation))
            {
                return;
            }

            _implementation.UserRemoveAssignedModule(userId, modId);
        }

        /// <summary>
        /// The source user name goes first and the new name second, in both channels.
        /// </summary>
        public void UserCopy(String originalName, String newName)
        {
            InsertActionAudit(AdminActionType.UserCopy, originalName, newName, "", "");

            if (!_info.ReportingEnabled || (null == _implementation))
            {
                return;
            }

            _implementation.UserCopy(originalName, newName);
        }

        /// <summary>
        /// User creation, removal and admin access changes take only the user id.
        /// </summary>
        public void UserCreate(String userId)
        {
            InsertActionAudit(AdminActionType.UserCreate, userId, "", "", "");

            if (!_info.ReportingEnabled || (null == _implementation))
            {
                return;
            }

            _implementation.UserCreate(userId);
        }

        /// <summary>
        /// Takes only the user id, like user creation.
        /// </summary>
        public void UserRemove(String userId)
        {
            InsertActionAudit(AdminActionType.UserRemove, userId, "", "", "");

            if (!_info.ReportingEnabled || (null == _implementation))
            {
                return;
            }

            _implementation.UserRemove(userId);
        }

        /// <summary>
        /// The enable and disable admin access events differ only in their action key and reporting
        /// method.
        /// </summary>
        public void UserEnableAdminAccess(String userId)
        {
            InsertActionAudit(AdminActionType.UserEnableAdminAccess, userId, "", "", "");

            if (!_info.ReportingEnabled || (null == _implementation))
            {
                return;
            }

            _implementation.UserEnableAdminAccess(userId);
        }

        /// <summary>
        /// Mirror of enabling admin access for a user.
        /// </summary>
        public void UserDisableAdminAccess(String userId)
        {
            InsertActionAudit(AdminActionType.UserDisableAdminAccess, userId, "", "", "");

            if (!_info.ReportingEnabled || (null == _implementation))
            {
                return;
            }

            _implementation.UserDisableAdminAccess(userId);
        }

        /// <summary>
        /// The cab file name goes to audit Param2 and to the second reporting argument.
        /// </summary>
        public void UserExport(String userId, String cabName)
        {
            InsertActionAudit(AdminActionType.UserExport, userId, cabName, "", "");

            if (!_info.ReportingEnabled || (null == _implementation))
            {
                return;
            }

            _implementation.UserExport(userId, cabName);
        }

        /// <summary>
        /// Same layout as user export.
        /// </summary>
        public void UserImport(String userId, String cabName)
        {
            InsertActionAudit(AdminActionType.UserImport, userId, cabName, "", "");

            if (!_info.ReportingEnabled || (null == _implementation))
            {
                return;
            }

            _implementation.UserImport(userId, cabName);
        }

        /// <summary>
        /// Recognition profile add, remove, property change and script removal are audit only.
        /// </summary>
        public void RecognitionProfileAdd(String recogProfileName)
        {
            InsertActionAudit(AdminActionType.RecognitionProfileAdd, recogProfileName, "", "", "");
        }

        public void RecognitionProfileRemove(String recogProfileName)
        {
            InsertActionAudit(AdminActionType.RecognitionProfileRemove, recogProfileName, "", "", "");
        }

        public void RecognitionProfileChangeProp(String recogProfileName)
        {
            InsertActionAudit(AdminActionType.RecognitionProfileChangeProp, recogProfileName, "", "", "");
        }

        public void RecognitionProfileRemoveScript(String recogProfileName)
        {
            InsertActionAudit(AdminActionType.RecognitionProfileRemoveScript, recogProfileName, "", "", "");
        }

        /// <summary>
        /// Adding and editing recognition profile scripts are the only recognition profile events
        /// forwarded to reporting.
        /// </summary>
        public void RecognitionProfileAddScript(String recogProfileName)
        {
            InsertActionAudit(AdminActionType.RecognitionProfileAddScript, recogProfileName, "", "", "");

            if (!_info.ReportingEnabled || (null == _implementation))
            {
                return;
            }

            _implementation.RecognitionProfileAddScript(recogProfileName);
        }

        /// <summary>
        /// Same as adding a script, with the edit key and reporting method.
        /// </summary>
        public void RecognitionProfileEditScript(String recogProfileName)
        {
            InsertActionAudit(AdminActionType.RecognitionProfileEditScript, recogProfileName, "", "", "");

            if (!_info.ReportingEnabled || (null == _implementation))
            {
                return;
            }

            _implementation.RecognitionProfileEditScript(recogProfileName);
        }

        /// <summary>
        /// Separation profile events are written to the audit table only and never reach the
        /// reporting engine.
        /// </summary>
        public void SeparationProfileAdd(String strProfileName)
        {
            InsertActionAudit(AdminActionType.SeparationProfileAdd, strProfileName, "", "", "");
        }

        public void SeparationProfileRemove(String strProfileName)
        {
            InsertActionAudit(AdminActionType.SeparationProfileRemove, strProfileName, "", "", "");
        }

        public void SeparationProfileChangeProp(String strProfileName)
        {
            InsertActionAudit(AdminActionType.SeparationProfileChangeProp, strProfileName, "", "", "");
        }
    }
}
