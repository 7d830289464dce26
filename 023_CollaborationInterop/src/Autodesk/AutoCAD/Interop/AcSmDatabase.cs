/*
 * Declares a minimal managed view of the COM sheet set types: event codes, lock status flags, and
 * IUnknown interfaces. Placeholder gap methods in these interfaces keep each declared method at
 * its native vtable slot. A handler implementing IAcSmEvents is passed to Register, which returns
 * a cookie that Unregister later takes back. OnChanged receives an event code and an IAcSmPersist,
 * and GetDatabase on that object reaches the database. The database can be locked or unlocked and
 * its lock state queried.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Autodesk.AutoCAD.Interop
{
    [System.Runtime.InteropServices.TypeIdentifierAttribute("1D699551-94BA-4D13-8C93-7AFBF62A713E", "Autodesk.AutoCAD.Interop.AcSmEvent")]
    public enum AcSmEvent
    {
        /// <summary>
        /// The values count up from 0 and cross the COM boundary as numbers, so inserting or
        /// reordering a member shifts every later code.
        /// </summary>
        SHEET_ADDED = 0,
        SHEET_DELETED = SHEET_ADDED + 1,
        SHEET_SUBSET_CREATED = SHEET_DELETED + 1,
        SHEET_SUBSET_DELETED = SHEET_SUBSET_CREATED + 1,
        SHEET_SELECTION_SET_CREATED = SHEET_SUBSET_DELETED + 1,
        SHEET_SELECTION_SET_DELETED = SHEET_SELECTION_SET_CREATED + 1,
        SHEET_VIEW_CREATED = SHEET_SELECTION_SET_DELETED + 1,
        SHEET_VIEW_DELETED = SHEET_VIEW_CREATED + 1,
        SHEET_VIEW_CATEGORY_CREATED = SHEET_VIEW_DELETED + 1,
        SHEET_VIEW_CATEGORY_DELETED = SHEET_VIEW_CATEGORY_CREATED + 1,
        MODEL_RESOURCE_ADDED = SHEET_VIEW_CATEGORY_DELETED + 1,
        MODEL_RESOURCE_DELETED = MODEL_RESOURCE_ADDED + 1,
        CALLOUT_BLOCK_ADDED = MODEL_RESOURCE_DELETED + 1,
        CALLOUT_BLOCK_DELETED = CALLOUT_BLOCK_ADDED + 1,
        SHEETS_RENUMBERED = CALLOUT_BLOCK_DELETED + 1,
        ACSM_DATABASE_CREATED = SHEETS_RENUMBERED + 1,
        ACSM_DATABASE_OPENED = ACSM_DATABASE_CREATED + 1,
        ACSM_DATABASE_IS_CLOSING = ACSM_DATABASE_OPENED + 1,
        ACSM_DATABASE_WATCH_ERROR = ACSM_DATABASE_IS_CLOSING + 1,
        ACSM_DATABASE_LOCKED = ACSM_DATABASE_WATCH_ERROR + 1,
        ACSM_DATABASE_UNLOCKED = ACSM_DATABASE_LOCKED + 1,
        ACSM_DATABASE_CHANGED = ACSM_DATABASE_UNLOCKED + 1,
        ACSM_DATABASE_INITNEW_BEGIN = ACSM_DATABASE_CHANGED + 1,
        ACSM_DATABASE_INITNEW_FAILED = ACSM_DATABASE_INITNEW_BEGIN + 1,
        ACSM_DATABASE_INITNEW_COMPLETE = ACSM_DATABASE_INITNEW_FAILED + 1,
        ACSM_DATABASE_LOAD_BEGIN = ACSM_DATABASE_INITNEW_COMPLETE + 1,
        ACSM_DATABASE_LOAD_FAILED = ACSM_DATABASE_LOAD_BEGIN + 1,
        ACSM_DATABASE_LOAD_COMPLETE = ACSM_DATABASE_LOAD_FAILED + 1,
        ACSM_DATABASE_RELOAD_COMPLETE = ACSM_DATABASE_LOAD_COMPLETE + 1,
        ACSM_DATABASE_MODIFIED_BY_USER = ACSM_DATABASE_RELOAD_COMPLETE + 1,
        ACSM_DATABASE_OPENING = ACSM_DATABASE_MODIFIED_BY_USER + 1,
        ACSM_DATABASE_CREATING = ACSM_DATABASE_OPENING + 1
    }

    [Guid("AE267B63-7071-44FB-8DDB-EDA73862AE19")]
    [ComImport()]
    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    [System.Runtime.InteropServices.TypeIdentifier]
    public interface IAcSmPersist
    {
        /// <summary>
        /// Stands for eight native slots so that GetDatabase lands on the right vtable entry;
        /// removing or reordering it would invoke a different native method.
        /// </summary>
        void _VtblGap1_8();

        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        AcSmDatabase GetDatabase();
    }

    [ComImport()]
    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    [Guid("13081BA4-07FA-43D2-9B28-63E58319B24A")]
    [System.Runtime.InteropServices.TypeIdentifier]
    public interface IAcSmEvents
    {        
        /// <summary>
        /// The single callback; the same method receives every event code, and comp is the
        /// component the event concerns.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        void OnChanged([In] AcSmEvent eventcode, [In, MarshalAs(UnmanagedType.Interface)] IAcSmPersist comp);        
    }

    [Guid("2223D95C-E397-4D4F-89D0-F9E7318E55FA")]
    [System.Runtime.InteropServices.TypeIdentifierAttribute("1D699551-94BA-4D13-8C93-7AFBF62A713E", "Autodesk.AutoCAD.Interop.AcSmLockStatus")]
    public enum AcSmLockStatus
    {
        /// <summary>
        /// Bit flags: SyncRemoteChanges is 0x21 and SyncOpenCloudInPregress is 0x41, both carrying
        /// the Local bit 0x01, so a test like status &amp; 0x01 matches them as well. Only UnLocked
        /// equals 0.
        /// </summary>
        AcSmLockStatus_UnLocked = 0,
        AcSmLockStatus_Locked_Local = 0x01,
        AcSmLockStatus_Locked_Remote = 0x02,
        AcSmLockStatus_Locked_ReadOnly = 0x04,
        AcSmLockStatus_Locked_NotConnected = 0x08,
        AcSmLockStatus_Locked_AccessDenied = 0x10,
        AcSmLockStatus_Locked_SyncRemoteChanges = 0x20 | 0x01,
        AcSmLockStatus_Locked_SyncOpenCloudInPregress = 0x40 | 0x01
    }

    [ComImport()]
    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    [Guid("17162FCB-39F8-4641-BDAC-F585A1108381")]
    [System.Runtime.InteropServices.TypeIdentifier]
    public interface IAcSmDatabase : IAcSmComponent
    {
        /// <summary>
        /// Reserves 18 slots ahead of GetFileName so it binds to the correct native entry.
        /// </summary>
        void _VtblGap1_18();

        /// <summary>
        ///   Gets the file name with path, including extension 
        /// </summary>
        /// <returns>The File Name</returns>
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetFileName();

        /// <summary>
        /// Skips three slots between GetFileName and LockDb.
        /// </summary>
        void _VtblGap2_3();
        
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        void LockDb([In][MarshalAs(UnmanagedType.IUnknown)] object /* IUnknown */ pObject);

        /// <summary>
        /// bCommit defaults to true when the caller omits it.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        void UnlockDb([In][MarshalAs(UnmanagedType.IUnknown)] object /* IUnknown */ pObject, [In] bool bCommit = true);

        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        AcSmLockStatus GetLockStatus();

        /// <summary>
        /// Skips four slots so that Register and Unregister keep their positions.
        /// </summary>
        void _VtblGap3_4();
        
        /// <summary>
        /// The returned cookie identifies this registration and must be kept for the matching
        /// Unregister call.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        int Register([In, MarshalAs(UnmanagedType.Interface)] IAcSmEvents eventHandler);

        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        void Unregister([In]int cookie);
    }    
}
