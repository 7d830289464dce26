using System;
using System.Collections.Generic;
using Autodesk.AutoCAD.ApplicationServices.Core;
using Autodesk.AutoCAD.Interop;
using Autodesk.AutoCAD.Runtime;
using CollaborationInterop;
using System.Runtime.InteropServices;
using CollaborationUtils;
using DesktopConnectorInterop;

namespace CollaborationInterop
{
    /// <summary>
    /// Registers with the sheet set manager for database events and, when DST locking is enabled,
    /// mirrors cloud file locks onto opened sheet set databases.
    /// </summary>
    public class SheetSets
    {
        AcSmSheetSetMgr m_ssMgr;
        int m_ssMgrCookie = -1;
        SheetSetEventHandler m_ssHandler = new SheetSetEventHandler();
        /// <summary>
        /// Cached once per process; a change to the system variable after the first read is not
        /// picked up.
        /// </summary>
        static bool? m_bShouldEnableDSTLock = null;

        static bool ShouldEnableDSTLock
        {
            get
            {
                if(m_bShouldEnableDSTLock == null)
                {
                    // A null result means the variable does not exist, which is treated as locking
                    // disabled.
                    object obj = Application.TryGetSystemVariable("EnableDSTLock");
                    if (obj == null)
                    {
                        m_bShouldEnableDSTLock = false;
                    }
                    else
                    {
                        // The variable is read as a short; any nonzero value enables locking.
                        m_bShouldEnableDSTLock = ((short)obj != 0);
                    }
                }

                return m_bShouldEnableDSTLock.Value;
            }
        }


        //the cookie is composed of database and ssmgr cookies
        //this can be used to do more cleanup when all databases are closed
        private struct CookieData
        {
            public int Database { get; set; }
            public int SheetSet { get; set; }

            public CookieData(int database, int sheetset)
            {
                this.Database = database;
                this.SheetSet = sheetset;
            }
        }

        //handler for ssmgr level events
        //this is where we do the work to attach a handler to each newly opened db and intercept lock related methods
        public class SheetSetEventHandler : IAcSmEvents
        {
            /// <summary>
            /// Maps a database file path to the cookie from registering this handler on that
            /// database, so each database is registered at most once and can be unregistered on
            /// close.
            /// </summary>
            Dictionary<string, int> m_cookies = new Dictionary<string, int>();

            public void OnChanged(AcSmEvent eventcode, IAcSmPersist comp)
            {
                // Telemetry runs for every event, even when DST locking is disabled.
                ConstructADP(eventcode, comp);

                if (!ShouldEnableDSTLock)
                {
                    return;
                }

                //only do our thing if sheet set manager has opened a sheet set which is how we can tell this is being used by AutoCAD
                if (eventcode == AcSmEvent.ACSM_DATABASE_OPENED)
                {
                    AcSmDatabase db = comp.GetDatabase();

                    string dbpath = db.GetFileName();
                    DocsDrive dcdrive = new DocsDrive();
                    if (dcdrive.Contains(dbpath))
                    {
                        // Only the lock outcome is used; the second element of the returned tuple
                        // is ignored.
                        DesktopConnectorDrive.LockFileResult result = dcdrive.LockFile(dbpath, true).Item1;
                        AdpWaypoint wp = new AdpWaypoint(WaypointNames.LockSheetSet);
                        wp.addAttribute<bool>(WaypointAttributes.IsCloud, true);
                        wp.addAttribute<string>(WaypointAttributes.DCItemId, dcdrive.GetItemId(dbpath));
                        wp.addAttribute<string>(WaypointAttributes.ProjectId, dcdrive.GetProjectId(dbpath));
                        wp.reached();
                        // in offline mode, we don't check client-server lock
                        // and there is no chance for dst to get the lock later
                        if (result != DesktopConnectorDrive.LockFileResult.Fail && 
                            result != DesktopConnectorDrive.LockFileResult.Error)
                        {
                            // The database lock is taken only when the cloud lock did not fail and
                            // the drive is not offline, so a database whose cloud file could not
                            // be locked stays unlocked in the sheet set manager.
                            db.LockDb(db);
                        }
                    }

                    // Keyed by path, so reopening an already tracked path does not register a
                    // second handler.
                    if (!m_cookies.ContainsKey(dbpath))
                    {
                        int dbCookie2 = db.Register(this);
                        m_cookies.Add(dbpath, dbCookie2);
                    }
                }
                else if (eventcode == AcSmEvent.ACSM_DATABASE_IS_CLOSING)
                {
                    AcSmDatabase db = comp.GetDatabase();
                    
                    string dbpath = db.GetFileName();
                    DocsDrive dcdrive = new DocsDrive();
                    // Unlock dc file if it's locked because of an incomplete save.
                    // This could be the case that DST wasn't able to save the DST DB because of a few limitations
                    // such as when DST DB dialog is visibile, we can't open/save another DB. We lock
                    // the DB file whenever we detect a child references change and unlock it when saving it
                    // for real or when the DST DB is closed.
                    if (dcdrive.Contains(dbpath) && 
                        dcdrive.GetFileLockStatus(dbpath).LockStatus.State == Autodesk.DesktopConnector.API.LockState.UNLOCKING)
                    {
                        bool syncLockOptionChecked =
                                CollaborationInterop.CloudCollaboration.syncLockOption ==
                                CollaborationInterop.CloudCollaboration.SyncLockOption.Enable;
                        dcdrive.UnLockFile(dbpath, syncLockOptionChecked, true);
                    }

                    // Cleanup only runs for databases this handler registered on; an untracked
                    // path keeps whatever lock it has.
                    if (m_cookies.ContainsKey(dbpath))
                    {
                        db.Unregister(m_cookies[dbpath]);
                        m_cookies.Remove(dbpath);

                        // Unlocks with commit set to true, so pending changes are committed as the
                        // lock is released.
                        if (db.GetLockStatus() != AcSmLockStatus.AcSmLockStatus_UnLocked)
                        {
                            db.UnlockDb(db, true);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Does nothing when DST locking is disabled; otherwise creates the sheet set manager from
        /// its COM class id and keeps the cookie for unregistering.
        /// </summary>
        public void RegisterSheetSetMgrEvents()
        {
            if (!ShouldEnableDSTLock)
            {
                return;
            }
            Type type = Type.GetTypeFromCLSID(new Guid("BCFA0AB8-CEFC-43E9-841B-8141F44FE240"));
            m_ssMgr = (AcSmSheetSetMgr)Activator.CreateInstance(type);
            m_ssMgrCookie = m_ssMgr.Register(m_ssHandler);
        }

        public void UnRegisterSheetSetMgrEvents()
        {
            if (!ShouldEnableDSTLock)
            {
                return;
            }
            // A cookie of -1 means not registered, so calling this twice, or without registering
            // first, is a no-op.
            if(m_ssMgrCookie != -1)
            {
                m_ssMgr.Unregister(m_ssMgrCookie);
                m_ssMgrCookie = -1;
            }
        }

        /// <summary>
        /// Emits telemetry waypoints for database open, lock and create events; every other event
        /// is ignored.
        /// </summary>
        private static void ConstructADP(AcSmEvent eventcode, IAcSmPersist comp)
        {
            switch (eventcode)
            {
                case AcSmEvent.ACSM_DATABASE_OPENED:
                case AcSmEvent.ACSM_DATABASE_LOCKED:
                case AcSmEvent.ACSM_DATABASE_CREATED:
                    {
                        var dstPath = comp.GetDatabase().GetFileName();
                        // Paths ending in .tmp are skipped, so a save-as through a temporary file
                        // is not reported as a sheet set event.
                        if (dstPath.ToLower().EndsWith(".tmp", StringComparison.Ordinal))
                        {
                            // save as scenario goes through temp path
                            return;
                        }
                        
                        var dcdrive = new DocsDrive();
                        var dstIsCloud = dcdrive.Contains(dstPath);
                        var dstItemId = dcdrive.GetItemId(dstPath);
                        var dstProjectId = dcdrive.GetProjectId(dstPath);

                        // Every waypoint carries the same cloud flag and identifiers, taken once
                        // from the database path.
                        Action<WaypointNames> ConstructWaypoint = (WaypointNames wayPointIndex) =>
                        {
                            var wp = new AdpWaypoint(wayPointIndex);
                            wp.addAttribute<bool>(WaypointAttributes.IsCloud, dstIsCloud);
                            wp.addAttribute<string>(WaypointAttributes.DCItemId, dstItemId);
                            wp.addAttribute<string>(WaypointAttributes.ProjectId, dstProjectId);
                            wp.reached();
                        };

                        if (eventcode == AcSmEvent.ACSM_DATABASE_OPENED)
                        {
                            ConstructWaypoint(WaypointNames.OpenSheetSet);
                        }
                        else if (eventcode == AcSmEvent.ACSM_DATABASE_LOCKED)
                        {
                            // A database lock event is reported as a completed save.
                            ConstructWaypoint(WaypointNames.AutoCadLockSheetSet);
                        }
                        else if (eventcode == AcSmEvent.ACSM_DATABASE_CREATED)
                        {
                            ConstructWaypoint(WaypointNames.CreateSheetSet);
                        }
                        break;
                    }
                default:
                    break;
            }
        }

    }
}
