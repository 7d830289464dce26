/*
 * Integer-backed enums for log levels, return codes, and waypoint attribute keys and waypoint
 * names.
 */
namespace CollaborationUtils
{
    // csharper-disable jsEnumFormat
    public enum LogType {
        /// <summary>
        /// Levels rise in severity from Verbose 0 to Fatal 5.
        /// </summary>
        Verbose = 0,
        Debug,
        Information,
        Warning,
        Error,
        Fatal
    };

    /// <summary>
    /// ToJSONResult sends these numbers as retCode, so renumbering a member changes what receivers
    /// see. Codes fall into ranges: 1001–1008, 1200, 2001–2005, 3001–3003 and 4001, with None as
    /// -1.
    /// </summary>
    public enum ReturnCode { // matches the enum in src\CollaborationUtils\DC_cmd_enums.h
        None = -1,
        Success = 0,
        DesktopConnectorApiRequiresUpdateError = 1001,
        DesktopConnectorRequiresUpdateError = 1002,
        DesktopConnectorForcedUpdateError = 1003,
        DesktopConnectorNotRunningError = 1004,
        DesktopConnectorNotInstalledError = 1005,
        DesktopConnectorHttpError = 1006,
        DesktopConnectorApiError = 1007,
        DesktopConnectorApiExpectedError = 1008,
        NoInternetConnectionError=1200,
        InternalError = 2001,
        InputParameterInvalid = 2002,
        RegistryOperationError = 2003,
        FailedOpenFileError = 2004,
        ResourceNotFound = 2005,
        FailToDeleteFile = 3001,
        FailToDownloadFolderOrFile = 3002,
        FailToSyncFolderOrFile = 3003,
        UserNotEntitled = 4001
    };

    public enum WaypointAttributes
    {
        /// <summary>
        /// Members after the first are numbered implicitly, so inserting one shifts every later
        /// value.
        /// </summary>
        SyncLockOption =0,
        UnlockModifiedOption,
        ProjectId,
        GetLockStatus,
        LockStatus,
        CanLock,
        CantLockReason,
        LockSuccess,
        ReadOnly,
        UnlockSuccess,
        IsCloud,
        DCItemId
    }

    /// <summary>
    /// Implicit numbering from 0 runs through both groups, so LockSheetSet is 6.
    /// </summary>
    public enum WaypointNames
    {
        // These are for drawing lock and unlock
        CloudCollabSystemVariables =0,
        LockFile,
        UnlockFile,

        // These are for sheetset
        CreateSheetSet,
        OpenSheetSet,
        AutoCadLockSheetSet,
        LockSheetSet
    }

}
