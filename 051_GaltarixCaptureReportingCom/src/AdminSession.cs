/*
 * Exposes the reporting admin session to COM clients by wrapping a reporting-side object of the
 * same class name. The constructor finds that object's type by rewriting this type's
 * assembly-qualified name and creates it through reflection. Every admin event method then
 * forwards its arguments unchanged to that object, and none of them checks for null or validates
 * the strings. Open must receive the concrete SessionInfo class because it unwraps the
 * reporting-side info from it. Close releases the wrapped object, so it has to be the last call on
 * an instance. Unlike BatchInfo and BatchFieldCollection, creation here is not gated on the
 * reporting setting.
 */
using System;
using System.Runtime.InteropServices;
using Galtarix.Capture.ReportingCom.Interfaces;

namespace Galtarix.Capture.ReportingCom
{
    /// <summary>
    /// ClassInterfaceType.None means COM clients reach this class only through the IAdminSession
    /// interface it implements. The ProgId and Guid are its registration identity, and clients bind
    /// to them.
    /// </summary>
    [ProgId("Galtarix.Capture.ReportingCom.AdminSession")]
    [ComVisible(true)]
    [ClassInterface(ClassInterfaceType.None)]
    [Guid("B2FC7EA0-8FCA-4579-B400-FCEDC4EEED2C")]
    public class AdminSession : Interfaces.IAdminSession
    {
        /// <summary>
        /// The reporting-side session built by the constructor. Every method dereferences it
        /// without a guard, and Close sets it to null, after which any further call throws
        /// NullReferenceException.
        /// </summary>
        private Galtarix.Capture.Reporting.Interfaces.IAdminSession _implementation;
        /// <summary>
        /// The COM-side info last passed to Open. It is kept so SessionInfo can hand back the same
        /// object the client supplied rather than the unwrapped reporting-side one.
        /// </summary>
        private ISessionInfo _info;

        /// <summary>
        /// COM activation through the ProgId needs this public parameterless constructor. The
        /// wrapped object is created immediately, so a missing reporting assembly makes
        /// construction itself throw.
        /// </summary>
        public AdminSession()
        {
            var assemblyQualifiedName = this.GetType().AssemblyQualifiedName;
            // Replace rewrites every occurrence, so both the namespace and the assembly name
            // change. For example, "Galtarix.Capture.ReportingCom.AdminSession,
            // Galtarix.Capture.ReportingCom, Version=..." becomes
            // "Galtarix.Capture.Reporting.AdminSession, Galtarix.Capture.Reporting, Version=...".
            // The version, culture and public key token are carried over as they are, so the
            // target assembly must match them.
            string fixedName = assemblyQualifiedName.Replace("Capture.ReportingCom", "Capture.Reporting");
            // Type.GetType returns null when the rewritten name cannot be resolved, and
            // Activator.CreateInstance then throws ArgumentNullException. A missing or mismatched
            // reporting assembly therefore makes the constructor fail instead of leaving
            // _implementation null.
            Type type = Type.GetType(fixedName);
            // The created type must have a public parameterless constructor and implement the
            // reporting-side IAdminSession, otherwise Activator.CreateInstance or the cast throws.
            _implementation = (Galtarix.Capture.Reporting.Interfaces.IAdminSession) Activator.CreateInstance(type);
        }

        /// <summary>
        /// Unwraps the client's info and opens the reporting session with it. Nothing here requires
        /// Open to come before the other forwarding methods, so call order is left to the caller
        /// and the wrapped object.
        /// </summary>
        public void Open(ISessionInfo info)
        {
            // This is stored before the cast, so if the cast below throws, SessionInfo still
            // returns the rejected object.
            _info = info;
            // The argument must be the concrete SessionInfo class, and any other ISessionInfo
            // implementation throws InvalidCastException. A null argument passes the cast and then
            // throws when Implementation is read.
            SessionInfo sessionInfo = (SessionInfo) _info;
            _implementation.Open(sessionInfo.Implementation);
        }

        /// <summary>
        /// Returns null until Open has been called, and Close does not clear it.
        /// </summary>
        public ISessionInfo SessionInfo
        {
            get { return _info; }
        }

        /// <summary>
        /// Must be the last call, because the wrapped session is released here; a second Close or
        /// any later forwarding call throws NullReferenceException.
        /// </summary>
        public void Close()
        {
            _implementation.Close();
            // Dropping the reference lets the reporting-side object be collected even while a COM
            // client still holds this wrapper.
            _implementation = null;
        }

        /// <summary>
        /// Forwards all three arguments in the same order and passes false as well as true for
        /// bSuccessfulLogon, so the wrapper never filters logon events by outcome.
        /// </summary>
        public void Logon(string strUserId, string strUserName, bool bSuccessfulLogon)
        {
            _implementation.Logon(strUserId, strUserName, bSuccessfulLogon);
        }

        public void Logoff()
        {
            _implementation.Logoff();
        }

        /// <summary>
        /// From here on each method forwards its arguments unchanged and in order. Names are not
        /// trimmed, checked for empty or null, or looked up here, so any such rules belong to the
        /// wrapped session.
        /// </summary>
        public void BatchClassCreate(string batchClassName)
        {
            _implementation.BatchClassCreate(batchClassName);
        }

        /// <summary>
        /// cabName is passed through as given; this method neither opens nor checks anything it
        /// names.
        /// </summary>
        public void BatchClassExport(string batchClassName, string cabName)
        {
            _implementation.BatchClassExport(batchClassName, cabName);
        }

        public void BatchClassImport(string batchClassName, string cabName)
        {
            _implementation.BatchClassImport(batchClassName, cabName);
        }

        public void BatchClassInsertDocClass(string batchClassName, string docClassName)
        {
            _implementation.BatchClassInsertDocClass(batchClassName, docClassName);
        }

        public void BatchClassRemoveDocClass(string batchClassName, string docClassName)
        {
            _implementation.BatchClassRemoveDocClass(batchClassName, docClassName);
        }

        public void BatchClassInsertFolderClass(string batchClassName, string folderClassName)
        {
            _implementation.BatchClassInsertFolderClass(batchClassName, folderClassName);
        }

        public void BatchClassRemoveFolderClass(string batchClassName, string folderClassName)
        {
            _implementation.BatchClassRemoveFolderClass(batchClassName, folderClassName);
        }

        public void BatchClassInsertQueue(string batchClassName, string queueName)
        {
            _implementation.BatchClassInsertQueue(batchClassName, queueName);
        }

        public void BatchClassRemoveQueue(string batchClassName, string queueName)
        {
            _implementation.BatchClassRemoveQueue(batchClassName, queueName);
        }

        public void BatchClassInsertWorkflowAgent(string batchClassName, string agentName)
        {
            _implementation.BatchClassInsertWorkflowAgent(batchClassName, agentName);
        }

        public void BatchClassRemoveWorkflowAgent(string batchClassName, string agentName)
        {
            _implementation.BatchClassRemoveWorkflowAgent(batchClassName, agentName);
        }

        public void BatchClassPublish(string batchClassName)
        {
            _implementation.BatchClassPublish(batchClassName);
        }

        public void BatchClassRemove(string batchClassName)
        {
            _implementation.BatchClassRemove(batchClassName);
        }

        /// <summary>
        /// The old name is passed first and the new one second, and swapping them at a call site
        /// would not be caught here.
        /// </summary>
        public void BatchClassRename(string originalName, string newName)
        {
            _implementation.BatchClassRename(originalName, newName);
        }

        public void BatchClassSelectKtmMenu(string batchClassName, string menuText)
        {
            _implementation.BatchClassSelectKtmMenu(batchClassName, menuText);
        }

        public void BatchClassChangeProp(string batchClassName)
        {
            _implementation.BatchClassChangeProp(batchClassName);
        }

        /// <summary>
        /// Unlike its neighbours this takes no batch class name, only the two option strings.
        /// </summary>
        public void BatchClassVersionOption(string oldOption, string newOption)
        {
            _implementation.BatchClassVersionOption(oldOption, newOption);
        }

        /// <summary>
        /// Version numbers arrive as strings and are forwarded without parsing, so values such as
        /// "1" and "1.0" reach the wrapped session exactly as written.
        /// </summary>
        public void BatchClassRepublishVersion(string batchClassName, string oldVersionNum, string newVersionNum)
        {
            _implementation.BatchClassRepublishVersion(batchClassName, oldVersionNum, newVersionNum);
        }

        public void BatchClassDeleteVersion(string batchClassName, string versionNum)
        {
            _implementation.BatchClassDeleteVersion(batchClassName, versionNum);
        }

        /// <summary>
        /// Document class events take the document class name first. Only the export connector pair
        /// below puts the batch class name ahead of it.
        /// </summary>
        public void DocumentClassAddValidationScript(string docClassName)
        {
            _implementation.DocumentClassAddValidationScript(docClassName);
        }

        public void DocumentClassEditValidationScript(string docClassName)
        {
            _implementation.DocumentClassEditValidationScript(docClassName);
        }

        public void RenameDocClass(string originalDocClassName, string newDocClassName)
        {
            _implementation.RenameDocClass(originalDocClassName, newDocClassName);
        }

        public void DocumentClassAdd(string docClassName)
        {
            _implementation.DocumentClassAdd(docClassName);
        }

        public void DocumentClassRemove(string docClassName)
        {
            _implementation.DocumentClassRemove(docClassName);
        }

        public void DocumentClassChangeProp(string docClassName)
        {
            _implementation.DocumentClassChangeProp(docClassName);
        }

        public void DocumentClassAddFormType(string docClassName, string frmtName)
        {
            _implementation.DocumentClassAddFormType(docClassName, frmtName);
        }

        public void DocumentClassRemoveFormType(string docClassName, string frmtName)
        {
            _implementation.DocumentClassRemoveFormType(docClassName, frmtName);
        }

        public void DocumentClassRemoveValidationScript(string docClassName)
        {
            _implementation.DocumentClassRemoveValidationScript(docClassName);
        }

        public void DocumentClassAddDatabaseValidation(string docClassName)
        {
            _implementation.DocumentClassAddDatabaseValidation(docClassName);
        }

        public void DocumentClassRemoveDatabaseValidation(string docClassName)
        {
            _implementation.DocumentClassRemoveDatabaseValidation(docClassName);
        }

        public void DocumentClassAddExportConnector(string batchClassName, string docClassName, string exportConnectorName)
        {
            _implementation.DocumentClassAddExportConnector(batchClassName, docClassName, exportConnectorName);
        }

        public void DocumentClassRemoveExportConnector(string batchClassName, string docClassName, string exportConnectorName)
        {
            _implementation.DocumentClassRemoveExportConnector(batchClassName, docClassName, exportConnectorName);
        }

        /// <summary>
        /// The form type and sample page methods name the document class first and the form type
        /// second, and swapping them is not detected here.
        /// </summary>
        public void FormTypeRename(string docClassName, string originalFormTypeName, string newFormTypeName)
        {
            _implementation.FormTypeRename(docClassName, originalFormTypeName, newFormTypeName);
        }

        /// <summary>
        /// strIndex stays a string and is not parsed, so an out-of-range or non-numeric index is
        /// only rejected, if at all, by the wrapped session.
        /// </summary>
        public void FormTypeAddSamplePage(string docClassName, string frmtName, string strIndex)
        {
            _implementation.FormTypeAddSamplePage(docClassName, frmtName, strIndex);
        }

        public void FormTypeRemoveSamplePage(string docClassName, string frmtName, string strIndex)
        {
            _implementation.FormTypeRemoveSamplePage(docClassName, frmtName, strIndex);
        }

        public void FormTypeChangeProp(string docClassName, string frmtName)
        {
            _implementation.FormTypeChangeProp(docClassName, frmtName);
        }

        /// <summary>
        /// The four zone methods share one argument shape: document class, form type, sample order
        /// as a string, then field name.
        /// </summary>
        public void SamplePageInsertZone(string docClassName, string frmtName, string strSampleOrder, string strField)
        {
            _implementation.SamplePageInsertZone(docClassName, frmtName, strSampleOrder, strField);
        }

        public void SamplePageEditZone(string docClassName, string frmtName, string strSampleOrder, string strField)
        {
            _implementation.SamplePageEditZone(docClassName, frmtName, strSampleOrder, strField);
        }

        public void SamplePageRemoveZone(string docClassName, string frmtName, string strSampleOrder, string strField)
        {
            _implementation.SamplePageRemoveZone(docClassName, frmtName, strSampleOrder, strField);
        }

        public void SamplePagePasteZone(string docClassName, string frmtName, string strSampleOrder, string strField)
        {
            _implementation.SamplePagePasteZone(docClassName, frmtName, strSampleOrder, strField);
        }

        /// <summary>
        /// Folder class and field type events below each take a single name, except
        /// FolderClassRename, which takes the old name and then the new one.
        /// </summary>
        public void FolderClassAdd(string folderClassName)
        {
            _implementation.FolderClassAdd(folderClassName);
        }

        public void FolderClassRename(string strOldName, string strNewName)
        {
            _implementation.FolderClassRename(strOldName, strNewName);
        }

        public void FolderClassRemove(string folderClassName)
        {
            _implementation.FolderClassRemove(folderClassName);
        }

        public void FolderClassChangeProp(string folderClassName)
        {
            _implementation.FolderClassChangeProp(folderClassName);
        }

        public void FolderClassRemoveValidationScript(string folderClassName)
        {
            _implementation.FolderClassRemoveValidationScript(folderClassName);
        }

        public void FolderClassAddValidationScript(string folderClassName)
        {
            _implementation.FolderClassAddValidationScript(folderClassName);
        }

        public void FolderClassEditValidationScript(string folderClassName)
        {
            _implementation.FolderClassEditValidationScript(folderClassName);
        }

        public void FieldTypeAddScript(string fieldTypeName)
        {
            _implementation.FieldTypeAddScript(fieldTypeName);
        }

        public void FieldTypeEditScript(string fieldTypeName)
        {
            _implementation.FieldTypeEditScript(fieldTypeName);
        }

        public void FieldTypeAdd(string fieldTypeName)
        {
            _implementation.FieldTypeAdd(fieldTypeName);
        }

        public void FieldTypeRemove(string fieldTypeName)
        {
            _implementation.FieldTypeRemove(fieldTypeName);
        }

        public void FieldTypeRemoveScript(string fieldTypeName)
        {
            _implementation.FieldTypeRemoveScript(fieldTypeName);
        }

        public void FieldTypeChangeProp(string fieldTypeName)
        {
            _implementation.FieldTypeChangeProp(fieldTypeName);
        }

        /// <summary>
        /// Custom modules and export connectors are identified by id, name and version together,
        /// while workflow agents take only name and version.
        /// </summary>
        public void CustomModuleAdd(string id, string name, string version)
        {
            _implementation.CustomModuleAdd(id, name, version);
        }

        public void CustomModuleRemove(string id, string name, string version)
        {
            _implementation.CustomModuleRemove(id, name, version);
        }

        public void WorkflowAgentAdd(string name, string version)
        {
            _implementation.WorkflowAgentAdd(name, version);
        }

        public void WorkflowAgentRemove(string name, string version)
        {
            _implementation.WorkflowAgentRemove(name, version);
        }

        public void ExportConnectorAdd(string id, string name, string version)
        {
            _implementation.ExportConnectorAdd(id, name, version);
        }

        public void ExportConnectorRemove(string id, string name, string version)
        {
            _implementation.ExportConnectorRemove(id, name, version);
        }

        /// <summary>
        /// The four profile and sign-on toggles take no arguments and return nothing, so the
        /// wrapper cannot tell whether a state actually changed.
        /// </summary>
        public void EnableUserProfiles()
        {
            _implementation.EnableUserProfiles();
        }

        public void DisableUserProfiles()
        {
            _implementation.DisableUserProfiles();
        }

        public void EnableSingleSignon()
        {
            _implementation.EnableSingleSignon();
        }

        public void DisableSingleSignon()
        {
            _implementation.DisableSingleSignon();
        }

        /// <summary>
        /// Group and user events largely share names; only groups have EditMembers, and only users
        /// have UnauthorizedAccessUserProfile. The module assignment pair takes the module id
        /// before its name.
        /// </summary>
        public void GroupAddAssignedClass(string groupId, string batchClassName)
        {
            _implementation.GroupAddAssignedClass(groupId, batchClassName);
        }

        public void GroupRemoveAssignedClass(string groupId, string batchClassName)
        {
            _implementation.GroupRemoveAssignedClass(groupId, batchClassName);
        }

        public void GroupAddAssignedModule(string groupId, string modId, string modName)
        {
            _implementation.GroupAddAssignedModule(groupId, modId, modName);
        }

        public void GroupRemoveAssignedModule(string groupId, string modId, string modName)
        {
            _implementation.GroupRemoveAssignedModule(groupId, modId, modName);
        }

        /// <summary>
        /// GroupCopy and UserCopy pass originalName then newName, the same order as the rename
        /// methods.
        /// </summary>
        public void GroupCopy(string originalName, string newName)
        {
            _implementation.GroupCopy(originalName, newName);
        }

        public void GroupCreate(string groupId)
        {
            _implementation.GroupCreate(groupId);
        }

        public void GroupRemove(string groupId)
        {
            _implementation.GroupRemove(groupId);
        }

        public void GroupEditMembers(string groupId)
        {
            _implementation.GroupEditMembers(groupId);
        }

        public void GroupEnableAdminAccess(string groupId)
        {
            _implementation.GroupEnableAdminAccess(groupId);
        }

        public void GroupDisableAdminAccess(string groupId)
        {
            _implementation.GroupDisableAdminAccess(groupId);
        }

        public void GroupImport(string groupId, string cabName)
        {
            _implementation.GroupImport(groupId, cabName);
        }

        public void GroupExport(string groupId, string cabName)
        {
            _implementation.GroupExport(groupId, cabName);
        }

        public void UserAllowProfileManagement(string userId)
        {
            _implementation.UserAllowProfileManagement(userId);
        }

        public void UserForbidProfileManagement(string userId)
        {
            _implementation.UserForbidProfileManagement(userId);
        }

        public void UnauthorizedAccessUserProfile(string userId)
        {
            _implementation.UnauthorizedAccessUserProfile(userId);
        }

        public void GroupAllowProfileManagement(string groupId)
        {
            _implementation.GroupAllowProfileManagement(groupId);
        }

        public void GroupForbidProfileManagement(string groupId)
        {
            _implementation.GroupForbidProfileManagement(groupId);
        }

        public void UserAddAssignedClass(string userId, string batchClassName)
        {
            _implementation.UserAddAssignedClass(userId, batchClassName);
        }

        public void UserRemoveAssignedClass(string userId, string batchClassName)
        {
            _implementation.UserRemoveAssignedClass(userId, batchClassName);
        }

        public void UserAddAssignedModule(string userId, string modId, string modName)
        {
            _implementation.UserAddAssignedModule(userId, modId, modName);
        }

        public void UserRemoveAssignedModule(string userId, string modId, string modName)
        {
            _implementation.UserRemoveAssignedModule(userId, modId, modName);
        }

        public void UserCopy(string originalName, string newName)
        {
            _implementation.UserCopy(originalName, newName);
        }

        public void UserCreate(string userId)
        {
            _implementation.UserCreate(userId);
        }

        public void UserRemove(string userId)
        {
            _implementation.UserRemove(userId);
        }

        public void UserEnableAdminAccess(string userId)
        {
            _implementation.UserEnableAdminAccess(userId);
        }

        public void UserDisableAdminAccess(string userId)
        {
            _implementation.UserDisableAdminAccess(userId);
        }

        public void UserExport(string userId, string cabName)
        {
            _implementation.UserExport(userId, cabName);
        }

        public void UserImport(string userId, string cabName)
        {
            _implementation.UserImport(userId, cabName);
        }

        /// <summary>
        /// Recognition profile events include adding, editing and removing a script. The separation
        /// profile events that follow cover only add, remove and property changes.
        /// </summary>
        public void RecognitionProfileAdd(string recogProfileName)
        {
            _implementation.RecognitionProfileAdd(recogProfileName);
        }

        public void RecognitionProfileRemove(string recogProfileName)
        {
            _implementation.RecognitionProfileRemove(recogProfileName);
        }

        public void RecognitionProfileChangeProp(string recogProfileName)
        {
            _implementation.RecognitionProfileChangeProp(recogProfileName);
        }

        public void RecognitionProfileRemoveScript(string recogProfileName)
        {
            _implementation.RecognitionProfileRemoveScript(recogProfileName);
        }

        public void RecognitionProfileAddScript(string recogProfileName)
        {
            _implementation.RecognitionProfileAddScript(recogProfileName);
        }

        public void RecognitionProfileEditScript(string recogProfileName)
        {
            _implementation.RecognitionProfileEditScript(recogProfileName);
        }

        public void SeparationProfileAdd(string strProfileName)
        {
            _implementation.SeparationProfileAdd(strProfileName);
        }

        public void SeparationProfileRemove(string strProfileName)
        {
            _implementation.SeparationProfileRemove(strProfileName);
        }

        /// <summary>
        /// Like every method here it returns nothing, so a failure reaches the COM client only as
        /// an exception thrown by the wrapped session.
        /// </summary>
        public void SeparationProfileChangeProp(string strProfileName)
        {
            _implementation.SeparationProfileChangeProp(strProfileName);
        }
    }
}
