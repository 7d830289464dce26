/*
 * Enums for drive types, local states, access rights, project types and commands, with explicit
 * values. DriveType and CommandId members also carry Description strings, readable through
 * System.ComponentModel.
 */
using System.ComponentModel;

namespace DesktopConnectorInterop
{
    /// <summary>
    /// Description attributes give a text identifier per member, separate from its numeric value.
    /// </summary>
    public enum DriveType {
        [Description("Undefined")]
        Undefined = 0,
        [Description("Autodesk.DataSourceType.BIMDocs")]
        BIMDocs = 1,
        [Description("Autodesk.DataSourceType.BIMTeam")]
        BIMTeam = 2,
        [Description("Autodesk.DataSourceType.Drive")]
        Drive = 3,
        [Description("Autodesk.DataSourceType.Fusion")]
        Fusion = 4
    };

    public enum LocalState {
        eNew = 0,
        eStale = 1,
        eModified = 2,
        eCached = 3,
        eNotCached = 4,
        eError = 5,
        eConflict = 6,
        eNotApplicable = 7,
        eNonNewFolder = 8
    };

    /// <summary>
    /// Each right is one bit. All combines View, Create, Delete, Rename, Move, Edit and Control as
    /// 0x3F | 0x200 = 0x23F, so Publish, Download, Collaborate, AdminAccess and LockFile are not in
    /// it.
    /// </summary>
    public enum AccessPermissions {
        None = 0,
        View = 0x0001,
        Create = 0x0002,
        Delete = 0x0004,
        Rename = 0x0008,
        Move = 0x0010,
        Edit = 0x0020,
        Publish = 0x0040,
        Download = 0x0080,
        Collaborate = 0x0100,
        Control = 0x0200,
        AdminAccess = 0x0400,
        LockFile = 0x0800,
        All = View | Create | Delete | Rename | Move | Edit | Control
    };

    // Not using the enum.
    public enum ProjectType {
        None = 0,
        ACC = 1,
        BIM360 = 2
    };

    /// <summary>
    /// Descriptions give each command a "Platform." text identifier, and values run 0 to 5.
    /// </summary>
    public enum CommandId {
        [Description("Platform.Delete")]
        Delete = 0,
        [Description("Platform.Open")]
        Open = 1,
        [Description("Platform.Sync")]
        Synchronize = 2,
        [Description("Platform.Download")]
        Download = 3,
        [Description("Platform.ClearCache")]
        ClearCache = 4,
        [Description("Platform.NewFolder")]
        NewFolder = 5
    }
}
