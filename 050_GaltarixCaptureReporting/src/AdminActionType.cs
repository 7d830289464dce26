/*
 * Enumerates the administrative and logon actions that can be recorded, each with a fixed integer
 * code. Codes fall into numeric blocks by the kind of object the member names: logon events below
 * 100, batch class changes in the 100s, user changes in the 200s, group changes in the 300s,
 * module and script changes in the 400s, and further blocks from 1000 upward. Every member has an
 * explicit value, so reordering members leaves each code unchanged, while renumbering one changes
 * the integer it converts to.
 */
using Galtarix.Capture.Reporting.Interfaces;

namespace Galtarix.Capture.Reporting
{
  public enum AdminActionType
  {
    /// <summary>
    /// Sentinel for an unset action; it is negative, so it cannot collide with any real code, all
    /// of which start at 1.
    /// </summary>
    NotSet = -1, // default - do not use to encode changes

    /// <summary>
    /// Logon events take the lowest codes, 1 to 3; 0 is left unassigned, so a default-initialised
    /// value of this enum matches no member.
    /// </summary>
    LogonSuccess = 1,
    LogonError = 2,
    Logoff = 3,

    // Batch Class changes
    BatchClassCreate = 101,
    BatchClassRemove = 102,
    BatchClassPublish = 103,
    BatchClassImport = 104,
    BatchClassExport = 105,
    BatchClassRename = 106,
    BatchClassInsertDocClass = 107,
    BatchClassRemoveDocClass = 108,
    BatchClassInsertFolderClass = 109,
    BatchClassRemoveFolderClass = 110,
    BatchClassKtmMenuSelected = 111,
    BatchClassInsertQueue = 112,
    BatchClassRemoveQueue = 113,
    BatchClassInsertWorkflowAgent = 114,
    BatchClassRemoveWorkflowAgent = 115,
    BatchClassChangeProp = 116,
    BatchClassVersionOption = 117,
    BatchClassRepublishVersion = 118,
    BatchClassDeleteVersion = 119,

    // User Changes/Settings
    UserCreate = 201,
    UserRemove = 202,
    UserImport = 203,
    UserExport = 204,
    UserCopy = 205,
    UserEnableAdminAccess = 206,
    UserAddAssignedModule = 207,
    UserAddAssignedClass = 208,
    UserDisableAdminAccess = 209,
    UserRemoveAssignedModule = 210,
    UserRemoveAssignedClass = 211,
    EnableUserProfiles = 212,
    DisableUserProfiles = 213,
    UserAllowProfileManagement = 214,
    UserForbidProfileManagement = 215,
    UnauthorizedAccessUserProfile = 216,


    // Group Changes/Settings
    GroupCreate = 301,
    GroupRemove = 302,
    GroupImport = 303,
    GroupExport = 304,
    GroupCopy = 305,
    GroupEnableAdminAccess = 306,
    GroupAddAssignedModule = 307,
    GroupAddAssignedClass = 308,
    GroupEditMembers = 309,
    GroupDisableAdminAccess = 310,
    GroupRemoveAssignedModule = 311,
    GroupRemoveAssignedClass = 312,
    GroupAllowProfileManagement = 313,
    GroupForbidProfileManagement = 314,

    // Modules, etc.
    ExportConnectorAdd = 401,
    ExportConnectorRemove = 402,
    CustomModuleAdd = 403,
    CustomModuleRemove = 404,
    WorkflowAgentAdd = 405,
    WorkflowAgentRemove = 406,
    FieldTypeAddScript = 407,
    FieldTypeEditScript = 408,
    FolderClassAddValidationScript = 409,
    FolderClassEditValidationScript = 410,
    DocumentClassAddValidationScript = 411,
    DocumentClassEditValidationScript = 412,
    RecognitionProfileAddScript = 413,
    RecognitionProfileEditScript = 414,
    DocumentClassRename = 415,
    FolderClassRename = 416,

    /// <summary>
    /// Single sign-on toggles sit apart at 1003 and 1004; the blocks that follow start at 1500,
    /// 1600, 1700, 1750, 1800 and 1850, leaving room to add members beside related ones.
    /// </summary>
    EnableSingleSignon = 1003,
    DisableSingleSignon = 1004,

    FieldTypeAdd = 1500,
    FieldTypeRemove = 1501,
    FieldTypeRemoveScript = 1502,
    FieldTypeChangeProp = 1503,

    DocumentClassAdd = 1600,
    DocumentClassRemove = 1601,
    DocumentClassChangeProp = 1602,
    DocumentClassAddFormType = 1603,
    DocumentClassRemoveFormType = 1604,
    DocumentClassRemoveValidationScript = 1605,
    DocumentClassAddDatabaseValidation = 1606,
    DocumentClassRemoveDatabaseValidation = 1607,
    DocumentClassAddExportConnector = 1608,
    DocumentClassRemoveExportConnector = 1609,

    FormTypeAdd = 1700,
    FormTypeRemove = 1701,
    FormTypeRename = 1702,
    FormTypeAddSamplePage = 1703,
    FormTypeRemoveSamplePage = 1704,
    FormTypeChangeProp = 1705,
    SamplePageInsertZone = 1706,
    SamplePageRemoveZone = 1707,
    SamplePageEditZone = 1708,
    SamplePagePasteZone = 1709,

    FolderClassAdd = 1750,
    FolderClassRemove = 1751,
    FolderClassChangeProp = 1752,
    FolderClassRemoveValidationScript = 1753,

    RecognitionProfileAdd = 1800,
    RecognitionProfileRemove = 1801,
    /// <summary>
    /// 1802 is not assigned, so values inside a block are not always consecutive; code must not
    /// derive one member from another by adding an offset.
    /// </summary>
    RecognitionProfileChangeProp = 1803,
    RecognitionProfileRemoveScript = 1804,

    SeparationProfileAdd = 1850,
    SeparationProfileRemove = 1851,
    SeparationProfileChangeProp = 1852
  }
}
