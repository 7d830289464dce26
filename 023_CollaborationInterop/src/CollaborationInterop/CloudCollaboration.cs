using System;
using System.Linq;
using System.Collections.Generic;
using System.Globalization;

using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.Windows;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Runtime;
using Exception = System.Exception;
using System.IO;
using Autodesk.AutoCAD.Internal;
using System.Threading;
using Autodesk.AutoCAD.DatabaseServices.Internal;
using AppHomeInterop;
using Application = Autodesk.AutoCAD.ApplicationServices.Core.Application;

namespace CollaborationInterop
{
    public static class CloudCollaboration
    {
        private static SheetSets _SheetSets = null;
        private static DesktopConnectorInterop.DocsDrive Drive = new DesktopConnectorInterop.DocsDrive();
        private static FileOperations FileOps = new FileOperations();
        /// <summary>
        /// Keys are full paths lowercased with the invariant culture, so every lookup and write
        /// must lowercase the same way or it will miss the entry. A path with no entry is treated
        /// as never opened by this add-in, and unlockCloudDrawing then does nothing for it.
        /// </summary>
        private static Dictionary<string, FileLockState> drawingMap = new Dictionary<string, FileLockState>();

        /// <summary>
        /// Sync and lock option applied to each drawing
        /// </summary>
        internal static SyncLockOption syncLockOption = SyncLockOption.Enable;

        /// <summary>
        /// When true, an unmodified drawing is unlocked without a sync. Set it to false to make
        /// every unlock report the drawing as modified, unless the caller asks to ignore this
        /// option.
        /// </summary>
        private static bool unlockRespectModified = true;
        /// <summary>
        /// Reads the two options once, when the type is first used. A missing variable keeps the
        /// default, and any read or cast failure is swallowed so that type initialization cannot
        /// throw.
        /// </summary>
        static CloudCollaboration()
        {
            try
            {
                object optionValue = Autodesk.AutoCAD.ApplicationServices.Core.Application.TryGetSystemVariable("CloudCollabSyncLockOption");
                if (optionValue != null)
                {
                    // The variable is read as a short and cast straight to the enum, so 0, 1 and 2
                    // map to Enable, DisableQueueSyncAndLock and DisableAll. Any other value
                    // passes through without a check.
                    syncLockOption = (SyncLockOption)(short)optionValue;
                }

                object modifiedOption = Autodesk.AutoCAD.ApplicationServices.Core.Application.TryGetSystemVariable("CloudCollabModifiedOption");
                if (modifiedOption != null)
                {
                    // Any nonzero value turns the option on.
                    unlockRespectModified = (short)modifiedOption != 0;
                }
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Cached on first read and never refreshed, so a change to DCDOCSSUPPORT later in the
        /// session has no effect here.
        /// </summary>
        private static bool? m_bIsDcDocsSupportFileLockingEnabled = null;
        public static bool isDcDocsSupportFileLockingEnabled
        {
            get
            {
                if (m_bIsDcDocsSupportFileLockingEnabled == null)
                {
                    object varvalue = Application.TryGetSystemVariable("DCDOCSSUPPORT");

                    if (varvalue == null)
                    {
                        // A missing variable counts as locking enabled.
                        m_bIsDcDocsSupportFileLockingEnabled = true;
                    }
                    else
                    {
                        // Only bit 0x80 counts. For example, 0x81 gives true and 0x01 gives false.
                        m_bIsDcDocsSupportFileLockingEnabled = ((short)varvalue & 0x80) == 0x80;
                    }
                }

                return m_bIsDcDocsSupportFileLockingEnabled.Value;
            }
        }

        /// <summary>
        /// Wires every handler and must run once. Nothing here checks for a second call, so calling
        /// it again adds each handler a second time.
        /// </summary>
        public static void Initialize(CollaborationUtils.IProxy proxy)
        {
            Application.DocumentManager.DocumentCreated += DocumentManager_DocumentCreated;
            Application.DocumentManager.DocumentCreated += DocumentManager_DocumentCreated_Database;
            Application.DocumentManager.DocumentCreated += DocumentManager_DocumentCreated_ReportRelatedData;
            Application.DocumentManager.DocumentActivated += DocumentManager_DocumentActivated;
            // DocumentToBeDestroyed records whether the drawing was modified, and
            // DocumentDestroyed reads that record later to decide whether the unlock syncs.
            Application.DocumentManager.DocumentToBeDestroyed += DocumentManager_DocumentToBeDestroyed; ;
            Application.DocumentManager.DocumentDestroyed += DocumentManager_DocumentDestroyed;

            // Which open path runs depends on this flag. When it is on, the FileOperations events
            // lock before the open and can veto it. When it is off, DocumentCreated locks after
            // the open and can only downgrade to read-only. The check happens only here, so
            // changing the flag after Initialize leaves these subscriptions as they were.
            if (DcCloudCollaboration.isDCDocSupportEnabled)
            {
                // gc-11408 to handle this event only when dc docs file support enabled hands off to dcdocs
                FileOps.FileWillOpen += FileOperations_FileWillOpen;
                FileOps.FileOpenAborted += FileOperations_FileOpenAborted;
                FileOps.FileHasClosed += FileOperations_FileHasClosed;
            }

            // Set before the loop below and before any document event can need the proxy, since
            // GetDependencyFiles reads Proxy.Instance.
            CollaborationUtils.Proxy.Instance = proxy;

            AddFolderToCommonDialogs();

            CollaborationUtils.AdpWaypoint wp = new CollaborationUtils.AdpWaypoint(CollaborationUtils.WaypointNames.CloudCollabSystemVariables);
            wp.addAttribute(CollaborationUtils.WaypointAttributes.SyncLockOption, syncLockOption.ToString());
            wp.addAttribute(CollaborationUtils.WaypointAttributes.UnlockModifiedOption, unlockRespectModified);
            wp.reached();

            // for drawings already opened, add database event handler to enable WSSync and WSLock
            foreach (Document doc in Application.DocumentManager)
                addDatabaseEventHandler(doc.Database);

            _SheetSets = new SheetSets();
            _SheetSets.RegisterSheetSetMgrEvents();
        }

        // gc-11408 handle this event only when dc docs file support enabled hands off to dcdocs
        private static void FileOperations_FileOpenAborted(FileOperationsEventArgs e)
        {
            //if case of .dcdocs file drawing open fails
            if (Autodesk.AutoCAD.DatabaseServices.Internal.DcDocsFile.isDCDOCSFileSource(e.FilePath))
            {
                // account for the code assuming that dcdoc file is local
                if (!CloudCollaboration.isDcDocsSupportFileLockingEnabled)
                {
                    // A .dcdocs source is skipped unless bit 0x80 of DCDOCSSUPPORT is set. The
                    // same gate appears in all three file-operation handlers.
                    return;
                }
            }

            if (!DcCloudCollaboration.isDCDocSupportEnabled)
            {
                // if these env flag is off, call for the file hands off to DCDOCS
                return;
            }

            try
            {
                // An aborted open is treated as unmodified, so no changes are pushed. Only a state
                // of CloudLockByMe reaches the unlock itself; any other state just clears the
                // entry.
                unlockCloudDrawing(e.FilePath, e.ReadOnly, false, false);
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Runs before the file is read, so a veto set on e here stops the open. Exceptions are
        /// swallowed so that a lock failure never breaks the open itself.
        /// </summary>
        private static void FileOperations_FileWillOpen(FileOperationsEventArgs e)
        {
            //if case of .dcdocs file
            if (Autodesk.AutoCAD.DatabaseServices.Internal.DcDocsFile.isDCDOCSFileSource(e.FilePath))
            {
                // account for the code assuming that dcdoc file is local
                if (!CloudCollaboration.isDcDocsSupportFileLockingEnabled)
                {
                    return;
                }
            }

            if (!DcCloudCollaboration.isDCDocSupportEnabled)
            {
                // if these env flag is off, call for the file hands off to DCDOCS
                return;
            }

            try
            {
                TryToLockBeforeDrawingOpened(e);
            }
            catch (Exception)
            {
            }
        }

        private static void FileOperations_FileHasClosed(FileOperationsEventArgs e)
        {
            //if case of .dcdocs file
            if (Autodesk.AutoCAD.DatabaseServices.Internal.DcDocsFile.isDCDOCSFileSource(e.FilePath))
            {
                // account for the code assuming that dcdoc file is local
                if (!CloudCollaboration.isDcDocsSupportFileLockingEnabled)
                {
                    return;
                }
            }

            if (!DcCloudCollaboration.isDCDocSupportEnabled)
            {
                // if these env flag is off, call for the file hands off to DCDOCS
                return;
            }

            try
            {
                // The drawing is treated as modified unless the host knows it was not.
                // KnownToBeUnmodified also bypasses unlockRespectModified, so a file known to be
                // clean is never forced into a sync.
                unlockCloudDrawing(e.FilePath, e.ReadOnly, !e.KnownToBeUnmodified, e.KnownToBeUnmodified);
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Only mirrors the subscriptions that depend on the flag, plus the sheet set events. The
        /// DocumentManager and Database handlers stay attached. _SheetSets is set at the end of
        /// Initialize, so calling this without a completed Initialize throws.
        /// </summary>
        public static void Terminate()
        {
            if (DcCloudCollaboration.isDCDocSupportEnabled)
            {
                // gc-11408 to handle this event only when dc docs file support enabled hands off to dcdocs

                FileOps.FileWillOpen -= FileOperations_FileWillOpen;
                FileOps.FileOpenAborted -= FileOperations_FileOpenAborted;
                FileOps.FileHasClosed -= FileOperations_FileHasClosed;
            }

            _SheetSets.UnRegisterSheetSetMgrEvents();
        }

        // for elms
        private static void DocumentManager_DocumentActivated(object sender, DocumentCollectionEventArgs e)
        {
            // A null document clears the active database.
            modifiedCloudDwgData.ActivatedDb = (e.Document != null) ? e.Document.Database : null;
        }

        private static void DocumentManager_DocumentToBeDestroyed(object sender, DocumentCollectionEventArgs e)
        {
            // Without an entitlement, no modified state is recorded and the later unlock treats
            // the drawing as unmodified.
            if (!Entitlement.Instance.Check())
                return;

            var doc = e.Document;

            //if the document is local, return
            if (null == doc || null == doc.Database || !DesktopConnectorInterop.DesktopConnectorDrive.IsFileInDrives(doc.Database.Filename))
            {
                return;
            }

            // Must happen here, while doc.Database is still available. DocumentDestroyed only
            // receives the file name.
            modifiedCloudDwgData.ToBeDestroyed(doc.Database);           
        }
        /// <summary>
        /// Reports files under "&lt;drawing folder&gt;\&lt;drawing name&gt;\Related data\". For
        /// example, C:\Drive\A\plan.dwg reports references under c:\drive\a\plan\related data\. The
        /// reported paths are lowercased, and the event is raised even when the list is empty.
        /// </summary>
        private static void DocumentManager_DocumentCreated_ReportRelatedData(object sender, DocumentCollectionEventArgs e)
        {
            if (DcCloudCollaboration.isDCDocSupportEnabled)
            {
                // if these env flag is on, call for the file hands off to DCDOCS
                return;
            }
            var doc = e.Document;
            //if the document is local, return
            if (null == doc || null == doc.Database)
            {
                return;
            }

            string banner = doc.Database.Filename;
            if (Entitlement.Instance.Check() && DesktopConnectorInterop.DesktopConnectorDrive.IsFileInDrives(banner))
            {
                List<string> relatedFiles = new List<string>();

                //Get related path files
                var designFiles = GetDependencyFiles(doc.Database);
                if (designFiles != null && designFiles.Count() > 0)
                {
                    // Filter Folder
                    string dwgPath = Path.GetFullPath(doc.Database.Filename).ToLower(CultureInfo.InvariantCulture);
                    string dwgFolder = Path.GetDirectoryName(dwgPath);

                    // The trailing separator keeps a sibling folder such as "related data2" from
                    // matching the prefix test.
                    string relatedDataFolder =
                        (Path.Combine(dwgFolder, Path.GetFileNameWithoutExtension(dwgPath), "Related data") + Path.DirectorySeparatorChar)
                        .ToLower(CultureInfo.InvariantCulture);
                    
                    foreach (var filePath in designFiles)
                    {
                        // designFiles may not hold absolute paths, so convert them to absolute paths
                        string absoluteFilePath = Path.GetFullPath(filePath).ToLower(CultureInfo.InvariantCulture);
                        if (absoluteFilePath.StartsWith(relatedDataFolder,StringComparison.InvariantCulture))
                        {
                            relatedFiles.Add(absoluteFilePath);
                        }
                    }
                }

                EventNotifier.Instance.RaiseCloudFileOpen(banner, relatedFiles);
            }
        }

        // for elms
        private static void DocumentManager_DocumentCreated_Database(object sender, DocumentCollectionEventArgs e)
        {
            Document doc = e.Document;
            if (doc != null)
                addDatabaseEventHandler(doc.Database);
        }

        // elms; add handlers for all local and cloud-based drawings
        private static void addDatabaseEventHandler(Database db)
        {
            if (Entitlement.Instance.Check() && db != null)
            {
                // Two handlers on BeginSave. Db_BeginSave marks the path as being saved, and
                // Db_BeginSaveAs unlocks the old path when the target differs.
                db.BeginSave += Db_BeginSave;
                db.BeginSave += Db_BeginSaveAs;
                db.SaveComplete += Db_SaveComplete;
                db.AbortSave += Db_AbortSave;
            }
        }

        private static bool isAutoSavePath(string filePath)
        {
            // Autosave writes .sv$ files, and these must never touch lock state.
            return filePath.ToLower(CultureInfo.InvariantCulture).EndsWith(".sv$", StringComparison.InvariantCulture);
        }

        private static void Db_SaveComplete(object sender, DatabaseIOEventArgs e)
        {
            var path = e.FileName;

            //Ignore SAV$.
            if(isAutoSavePath(path))
            {
                return;
            }

            //Local drawing
            if (DesktopConnectorInterop.DesktopConnectorDrive.IsFileInDrives(path) == false)
            {
                drawingMap[path.ToLower(CultureInfo.InvariantCulture)] = FileLockState.LocalFile;
                EventNotifier.Instance.RaiseFileLockStateChanged(path, FileLockState.LocalFile);
                return;
            }

            //Cloud drawing, first open procedure:first try to lock, then subscribe action changed
            if (!DcCloudCollaboration.isDCDocSupportEnabled)
            {
                // A save-as into the cloud drive creates a path with no entry yet. The drawing is
                // locked at that point, using the active document, which assumes the saved
                // document is the active one.
                if (drawingMap.ContainsKey(path.ToLower(CultureInfo.InvariantCulture)) == false)
                {
                    TryToLockAfterDrawingOpened(Application.DocumentManager.MdiActiveDocument);
                }
            }

            // Ends the window during which unlockCloudDrawing refuses to unlock this path. The
            // local-file branch returns early, but it never added the path in the first place.
            pathsBeingSaved.Remove(path);
        }

        private static void Db_AbortSave(object sender, EventArgs e)
        {
            string path = (sender as Database).Filename;
            // Ignore SAV$.
            if (isAutoSavePath(path))
            {
                return;
            }

            if (DesktopConnectorInterop.DesktopConnectorDrive.IsFileInDrives(path))
            {
                // Without this, an aborted save would leave the path in pathsBeingSaved and block
                // every later unlock of it.
                pathsBeingSaved.Remove(path);
            }
        }

        // Save as
        private static void Db_BeginSaveAs(object sender, DatabaseIOEventArgs e)
        {
            string newPath = e.FileName;
            if (string.IsNullOrEmpty(newPath))
            {
                return;
            }

            // Ignore SAV$.
            if (isAutoSavePath(newPath))
            {
                return;
            }

            Database database = sender as Database;
            if (database == null)
            {
                return;
            }

            string oldPath = database.Filename;
            if (DesktopConnectorInterop.DesktopConnectorDrive.IsFileInDrives(oldPath) && !DcCloudCollaboration.isDCDocSupportEnabled)
            {
                // The comparison is exact and case-sensitive, so a change only in letter case
                // counts as a new path and releases the old lock.
                if (newPath != oldPath)
                {
                    // Uses the modified flag recorded by Db_BeginSave before the entry for the old
                    // name is removed.
                    unlockCloudDrawing(oldPath, false, modifiedCloudDwgData.IsModified(database));
                    modifiedCloudDwgData.Remove(database.Filename);
                }
            }
        }


        private static void Db_BeginSave(object sender, DatabaseIOEventArgs e)
        {
            var path = e.FileName;
            if (DesktopConnectorInterop.DesktopConnectorDrive.IsFileInDrives(path))
            {
                //Save to cloud drawing, just need check Login.
                if (!WSUtils.IsLoggedIn())
                {
                    // Login runs before the save continues, so the cloud write is not attempted
                    // while signed out.
                    WSUtils.Login();
                }
                
                if (!DcCloudCollaboration.isDCDocSupportEnabled)
                {
                    modifiedCloudDwgData.Add(path, sender as Database);
                }
                
                // Each path is added only once, so one Remove in SaveComplete or AbortSave clears
                // it.
                if (!pathsBeingSaved.Contains(path))
                    pathsBeingSaved.Add(path);
                    
            }
        }
        /// <summary>
        /// Lock after open, used only when the FileOperations path is off.
        /// </summary>
        private static void DocumentManager_DocumentCreated(object sender, DocumentCollectionEventArgs e)
        {
            if (DcCloudCollaboration.isDCDocSupportEnabled)
            {
                // if these env flag is on, open cloud is not allowed
                return;
            }

            if (Entitlement.Instance.Check())
                TryToLockAfterDrawingOpened(e.Document);
        }

        //Only Open cloud drawing refused:convert to ReadOnly
        //Can't refuse opening, just downgrade
        private static bool TryToDowngradeDoc(Document doc)
        {
            bool result = false;
            try
            {
                CollaborationUtils.DocProxy.Instance.DowngradeDocOpen(doc);
                result = true;
            }
            catch (Exception)
            {

            }

            return result;
        }
        private static void TryToLockBeforeDrawingOpened(FileOperationsEventArgs e)
        {
            if (!DcCloudCollaboration.isDCDocSupportEnabled)
            {
                // if these env flag is off, open cloud is not allowed
                return;
            }

            // gc-11408 instead of using document, use the file opened
            if (syncLockOption == SyncLockOption.DisableAll)
            {
                return;
            }

            string fileName = e.FilePath;
            if (string.IsNullOrEmpty(fileName))
                return;

            // gc-11408 internallly downgrading the command to readonly doesnt notify the open command, we need to know if the command is open or xref to proceed or dont proceed
            if (e.ReadOnly == true)
            {

                // gc-11408 in case of readonly opens, begin doc save does not get called to reliably set the filename
                if (DesktopConnectorInterop.DesktopConnectorDrive.IsFileInDrives(fileName))
                {
                    if (!drawingMap.ContainsKey(fileName.ToLower(CultureInfo.InvariantCulture)))
                    {
                        // An existing entry is kept, so a read-only reopen does not overwrite a
                        // lock this process already holds.
                        drawingMap[fileName.ToLower(CultureInfo.InvariantCulture)] = FileLockState.CloudNotLocked;
                    }

                    // Reference loads are skipped unless they reload the primary drawing, so
                    // opening xrefs does not queue a sync for each one.
                    if ((e.ReferenceFile==false)||(e.ReloadPrimary == true))
                    {
                        //gc-11408 requesting DC to sync on next change, this is to be called, when an open readonly is called
                        Drive.SyncOnNextOpen(fileName);
                    }

                }
                else// readonly opens of a local file - acedDocManager does notifies the file locking layer of a local file open
                {
                    // readonly support, special consideration for readonly opens when openTimoOnLock = 0
                    drawingMap[fileName.ToLower(CultureInfo.InvariantCulture)] = FileLockState.LocalFile;
                    EventNotifier.Instance.RaiseFileLockStateChanged(fileName, FileLockState.LocalFile);
                }
                return;
            }

            //////////////readonly mode off
    
            //Cloud drawing
            if (DesktopConnectorInterop.DesktopConnectorDrive.IsFileInDrives(fileName))
            {
   

                //Check Availability
                CollaborationUtils.ReturnCode reason = Drive.GetAvailability();
                if (reason != CollaborationUtils.ReturnCode.Success)
                {
                    drawingMap[fileName.ToLower(CultureInfo.InvariantCulture)] = FileLockState.CloudNotLocked;
                    EventNotifier.Instance.RaiseFileLockStateChanged(fileName, FileLockState.CloudNotLocked);
                    EventNotifier.Instance.RaiseDesktopConnectorError(reason);
                    // VetoRead stops the open outright while the connector is unavailable. The
                    // post-open path can only downgrade in this case.
                    e.Veto(FileOperationsEventArgs.VetoStatusType.VetoRead);
                    return;
                }

                if (Drive.Contains(fileName))
                {
                    // lockDocsFile may veto the open through e. The VetoStatus check below depends
                    // on lockDocsFile setting the veto before it returns.
                    lockDocsFile(e, syncLockOption == SyncLockOption.Enable);

                    // if the above call didnt veto the call, proceed with open
                    if (e.VetoStatus== FileOperationsEventArgs.VetoStatusType.None)
                    {
                        // do not allow multiple check ins before a command is fully done
                        // without this acedDocManager does open for readonly impling that we should set syncOnNextOpen
                        Drive.SyncOnNextOpen(fileName);
                    }
                }
                else //drawing is not in cloud sync folder,no need to lock,just try to do EF check
                    {
                        //Not call GetFileStatus:Because it needs longer time to return result
                        //Just need know can open this drawing
                        //the config of openTimeoOnLock is 0, eg: incase of externalreferences/ and when 
                        //opening the remote file again this call is hit., there could be a previous failure that can saved as a file status that can be read here
                        drawingMap[fileName.ToLower(CultureInfo.InvariantCulture)] = FileLockState.CloudLockByMe;

                        EventNotifier.Instance.RaiseFileLockStateChanged(fileName, FileLockState.CloudLockByMe);
                    }
            }
            else//The local file that will always be opened for editing
            {
                drawingMap[fileName.ToLower(CultureInfo.InvariantCulture)] = FileLockState.LocalFile;
                EventNotifier.Instance.RaiseFileLockStateChanged(fileName, FileLockState.LocalFile);
                return;
            }
        }

        /// <summary>
        /// The post-open counterpart of TryToLockBeforeDrawingOpened. The document is already open,
        /// so a failure downgrades it to read-only.
        /// </summary>
        private static void TryToLockAfterDrawingOpened(Document doc)
        {
            if (DcCloudCollaboration.isDCDocSupportEnabled)
            {
                // if these env flag is on, lock is not allowed
                return;
            }

            if (syncLockOption == SyncLockOption.DisableAll)
            {
                return;
            }

            if (null == doc || null == doc.Database)
            {
                return;
            }

            string fileName = doc.Database.Filename;
            if (string.IsNullOrEmpty(fileName))
                return;

            //Open as 'readonly'
            if (doc.IsReadOnly)
            {
                // An existing entry is left alone, so a read-only second copy does not replace the
                // state of an editable copy.
                if (DesktopConnectorInterop.DesktopConnectorDrive.IsFileInDrives(fileName) && !drawingMap.ContainsKey(fileName.ToLower(CultureInfo.InvariantCulture)))
                {
                    drawingMap[fileName.ToLower(CultureInfo.InvariantCulture)] = FileLockState.CloudNotLocked;
                }
                return;
            }

            //Cloud drawing
            if (DesktopConnectorInterop.DesktopConnectorDrive.IsFileInDrives(fileName))
            {
                //Check Availability
                CollaborationUtils.ReturnCode reason = Drive.GetAvailability();
                if (reason != CollaborationUtils.ReturnCode.Success)
                {
                    //Downgrade & file status changed event
                    TryToDowngradeDoc(doc);
                    drawingMap[fileName.ToLower(CultureInfo.InvariantCulture)] = FileLockState.CloudNotLocked;
                    EventNotifier.Instance.RaiseFileLockStateChanged(fileName, FileLockState.CloudNotLocked);
                    EventNotifier.Instance.RaiseDesktopConnectorError(reason);
                    return;
                }

                if (Drive.Contains(fileName))
                {
                    lockDocsFile(fileName, doc, syncLockOption == SyncLockOption.Enable);
                }
                else //drawing is not in cloud sync folder
                {
                    //Not call GetFileStatus:Because it needs longer time to return result
                    //Just need know can open this drawing
                    drawingMap[fileName.ToLower(CultureInfo.InvariantCulture)] = FileLockState.CloudLockByMe;
                    EventNotifier.Instance.RaiseFileLockStateChanged(fileName, FileLockState.CloudLockByMe);
                }
            }
            else//The local file that will always be opened for editing
            {
                drawingMap[fileName.ToLower(CultureInfo.InvariantCulture)] = FileLockState.LocalFile;
                EventNotifier.Instance.RaiseFileLockStateChanged(fileName, FileLockState.LocalFile);
            }
        }

        private static void lockDocsFile(string filePath, Autodesk.AutoCAD.ApplicationServices.Document doc, bool syncLockEnabled)
        {
            if (DcCloudCollaboration.isDCDocSupportEnabled)
            {
                // if these env flag is on, lock is not allowed
                return;
            }

            //Add File Lock log before the file is saved for lock count collection
            bool isFileLocked = FileLockLogger.IsFileLocked(filePath);

            var (result, lockedBySmartTechId, lockedTime) = Drive.LockFile(filePath, syncLockEnabled);
            switch (result)
            {
                case DesktopConnectorInterop.DesktopConnectorDrive.LockFileResult.Success:
                    {
                        //Add File Lock log before the file is saved for lock count collection
                        FileLockLogger.LockFile(filePath);

                        //TryToLockAfterDrawingOpened
                        drawingMap[filePath.ToLower(CultureInfo.InvariantCulture)] = FileLockState.CloudLockByMe;
                        EventNotifier.Instance.RaiseFileLockStateChanged(filePath, FileLockState.CloudLockByMe);
                    }
                    break;
                case DesktopConnectorInterop.DesktopConnectorDrive.LockFileResult.LockByMe:
                    {
                        //Add File Lock log before the file is saved for lock count collection
                        FileLockLogger.LockFile(filePath);

                        //TryToLockAfterDrawingOpened
                        if (isFileLocked)
                        {
                            drawingMap[filePath.ToLower(CultureInfo.InvariantCulture)] = FileLockState.CloudLockByMe;
                            EventNotifier.Instance.RaiseFileLockStateChanged(filePath, FileLockState.CloudLockByMe);
                        }
                        else
                        {
                            drawingMap[filePath.ToLower(CultureInfo.InvariantCulture)] = FileLockState.CloudLockByMeOnOtherLocation;
                            EventNotifier.Instance.RaiseFileLockStateChanged(filePath, FileLockState.CloudLockByMeOnOtherLocation, lockedBySmartTechId, lockedTime);
                        }

                    }
                    break;
                case DesktopConnectorInterop.DesktopConnectorDrive.LockFileResult.LockByOthers:
                    TryToDowngradeDoc(doc);
                    drawingMap[filePath.ToLower(CultureInfo.InvariantCulture)] = FileLockState.CloudLockByOthers;
                    EventNotifier.Instance.RaiseFileLockStateChanged(filePath, FileLockState.CloudLockByOthers, lockedBySmartTechId, lockedTime); ;
                    break;
                case DesktopConnectorInterop.DesktopConnectorDrive.LockFileResult.Fail:
                    TryToDowngradeDoc(doc);
                    drawingMap[filePath.ToLower(CultureInfo.InvariantCulture)] = FileLockState.CloudLockFail;
                    EventNotifier.Instance.RaiseFileLockStateChanged(filePath, FileLockState.CloudLockFail);
                    break;
                // No entry is written, so the later unlock returns at once for this path.
                case DesktopConnectorInterop.DesktopConnectorDrive.LockFileResult.Error:
                    // denote that sync and/or lock is not enabled
                    break;
                default:
                    // Raised without touching drawingMap, so any earlier state for the path
                    // remains.
                    EventNotifier.Instance.RaiseFileLockStateChanged(filePath, FileLockState.CloudLockError);
                    break;
            }
        }

        /// <summary>
        /// The pre-open variant, which vetoes the open instead of downgrading. Here a lock held
        /// from another location is vetoed unless the logger already had the file. In that case
        /// nothing is recorded and the open goes ahead.
        /// </summary>
        private static void lockDocsFile(Autodesk.AutoCAD.Runtime.FileOperationsEventArgs e, bool syncLockEnabled)
        {
            if (!DcCloudCollaboration.isDCDocSupportEnabled)
            {
                return;
            }
            string filePath = e.FilePath;
            //Add File Lock log before the file is saved for lock count collection
            bool isFileLocked = FileLockLogger.IsFileLocked(filePath);


            var (result, lockedBySmartTechId, lockedTime) = Drive.LockFile(filePath, syncLockEnabled);
            switch (result)
            {
                case DesktopConnectorInterop.DesktopConnectorDrive.LockFileResult.Success:
                    {
                        //Add File Lock log before the file is saved for lock count collection
                        FileLockLogger.LockFile(filePath);

                        //TryToLockAfterDrawingOpened
                        drawingMap[filePath.ToLower(CultureInfo.InvariantCulture)] = FileLockState.CloudLockByMe;
                        EventNotifier.Instance.RaiseFileLockStateChanged(filePath, FileLockState.CloudLockByMe);
                    }
                    break;
                case DesktopConnectorInterop.DesktopConnectorDrive.LockFileResult.LockByMe:
                    {
                        if (!isFileLocked)
                        {
                            //TryToLockAfterDrawingOpened
                            drawingMap[filePath.ToLower(CultureInfo.InvariantCulture)] = FileLockState.CloudLockByMeOnOtherLocation;
                            EventNotifier.Instance.RaiseFileLockStateChanged(filePath, FileLockState.CloudLockByMeOnOtherLocation, lockedBySmartTechId, lockedTime);
                            e.Veto(FileOperationsEventArgs.VetoStatusType.VetoRead);
                        }
                    }
                    break;
                case DesktopConnectorInterop.DesktopConnectorDrive.LockFileResult.LockByOthers:
                    // The veto is set before the state event is raised, so handlers of the event
                    // see the open as already refused.
                    e.Veto(FileOperationsEventArgs.VetoStatusType.VetoRead);
                    drawingMap[filePath.ToLower(CultureInfo.InvariantCulture)] = FileLockState.CloudLockByOthers;
                    EventNotifier.Instance.RaiseFileLockStateChanged(filePath, FileLockState.CloudLockByOthers, lockedBySmartTechId, lockedTime); ;
                    break;
                case DesktopConnectorInterop.DesktopConnectorDrive.LockFileResult.Fail:
                    e.Veto(FileOperationsEventArgs.VetoStatusType.VetoRead);
                    drawingMap[filePath.ToLower(CultureInfo.InvariantCulture)] = FileLockState.CloudLockFail;
                    EventNotifier.Instance.RaiseFileLockStateChanged(filePath, FileLockState.CloudLockFail);
                    break;
                case DesktopConnectorInterop.DesktopConnectorDrive.LockFileResult.Error:
                    // denote that sync and/or lock is not enabled
                    // no op: internal operation, no cloud version found etc
                    break;
                default:
                    EventNotifier.Instance.RaiseFileLockStateChanged(filePath, FileLockState.CloudLockError);
                    break;
            }
        }

        /// <summary>
        /// Holds paths exactly as given by the save events. The Contains test in unlockCloudDrawing
        /// is case-sensitive, unlike the lookups in drawingMap.
        /// </summary>
        private static List<string> pathsBeingSaved = new List<string>();

        /// <summary>
        /// Releases the lock held by this process for filePath. drawingModified decides whether the
        /// connector syncs. ignoreUnlockRespectModified stops unlockRespectModified=false from
        /// forcing a sync.
        /// </summary>
        private static void unlockCloudDrawing(string filePath, bool isReadOnly, bool drawingModified = true, bool ignoreUnlockRespectModified = false)
        {
            if (!drawingMap.ContainsKey(filePath.ToLower(CultureInfo.InvariantCulture)))
            {
                return;
            }

            // if state is not lock for me, clean the file;
            if (drawingMap[filePath.ToLower(CultureInfo.InvariantCulture)] != FileLockState.CloudLockByMe)
            {
                if (drawingMap[filePath.ToLower(CultureInfo.InvariantCulture)] != FileLockState.LocalFile)
                {
                    List<string> filepathList = new List<string>(); ;
                    filepathList.Add(filePath);

                    Drive.FilesClosedWithinRunningProcess(filepathList);
                }
                
                drawingMap.Remove(filePath.ToLower(CultureInfo.InvariantCulture));
                return;
            }

            // Checked after the cleanup above, so stale entries are still cleared under
            // DisableAll. Entries held by CloudLockByMe stay in drawingMap.
            if (syncLockOption == SyncLockOption.DisableAll)
            {
                return;
            }

            // gc-11408 stop checkin file when we performed Open readonly and close file
            // also avoid unlocking, since either we never attempted or lock was successful
            if (isReadOnly && DcCloudCollaboration.isDCDocSupportEnabled)
                return;

            //unlocking during WBLOCK because: check in then check out same file and lost modifications after closing
            // also avoid unlocking, since either we never attempted or lock was successful
            if (pathsBeingSaved.Contains(filePath))
                return;

            if (DesktopConnectorInterop.DesktopConnectorDrive.IsFileInDrives(filePath))
            {
                CollaborationUtils.ReturnCode reason = Drive.GetAvailability();
                if (reason != CollaborationUtils.ReturnCode.Success)
                {
                    // The entry stays in drawingMap, so a later close can retry the unlock.
                    EventNotifier.Instance.RaiseDesktopConnectorError(reason);
                    return;
                }

                if (Drive.Contains(filePath))
                {
                    Boolean syncUnlockCloudFileEnabled = syncLockOption == SyncLockOption.Enable;
                    // For example, with unlockRespectModified=false and no ignore flag, an
                    // unmodified drawing is still sent as modified.
                    bool isModified = drawingModified || (!unlockRespectModified && !ignoreUnlockRespectModified);

                    // The entry is removed only when the unlock succeeds. On failure the state
                    // stays CloudLockByMe.
                    if (Drive.UnLockFile(filePath, syncUnlockCloudFileEnabled, isModified))
                    {
                        //Add File Lock log before the file is saved for lock count collection
                        FileLockLogger.UnlockFile(filePath);
                        drawingMap.Remove(filePath.ToLower(CultureInfo.InvariantCulture));
                        EventNotifier.Instance.RaiseFileLockStateChanged(filePath, FileLockState.CloudUnLock);
                    }
                }
            }
        }

        //For Elms
        private static void DocumentManager_DocumentDestroyed(object sender, DocumentDestroyedEventArgs e)
        {
            if (!Entitlement.Instance.Check())
                return;

            string filePath = e.FileName;
            var fileExists = File.Exists(filePath);
            // A deleted file is skipped without unlocking, and its entry stays in drawingMap.
            if (fileExists == false)
            {
                return;
            }

            // Check whether the same Drawing exist.
            if (Application.DocumentManager?.Cast<Document>()?.Where(i => i != null && i.Database != null)?.Any(i => string.Equals(i.Database.Filename, filePath, StringComparison.OrdinalIgnoreCase) && !i.IsReadOnly) == true)
            {
                return;
            }

            // A drawing counts as modified if it was recorded at teardown or through IsBreakDown.
            // Either way its record is dropped.
            bool isModified = modifiedCloudDwgData.IsTobeDestroyed(filePath) || modifiedCloudDwgData.IsBreakDown(filePath);
            if (isModified)
            {
                modifiedCloudDwgData.Remove(filePath);
            }            

            if (!DcCloudCollaboration.isDCDocSupportEnabled)
            {
                unlockCloudDrawing(e.FileName, false, isModified);
            }
        }

        private static List<string> GetDependencyFiles(Autodesk.AutoCAD.DatabaseServices.Database db)
        {
            return CollaborationUtils.Proxy.Instance.GetReferenceFiles(db);
        }

        /// <summary>
        /// Gets the DC docs root path, from the drive or else from the registry
        /// </summary>
        /// <returns></returns>
        private static (CollaborationUtils.ReturnCode,string) GetRootFolder()
        {
            string strDocsFolder = string.Empty;
            CollaborationUtils.ReturnCode result = Drive.GetAvailability();
            if (result == CollaborationUtils.ReturnCode.Success)
                 strDocsFolder = Drive.WorkspaceRoot;

            if(string.IsNullOrEmpty(strDocsFolder))
                  strDocsFolder = RegistryUtils.GetRootFolder();
            if(string.IsNullOrEmpty(strDocsFolder))
                CollaborationUtils.Logger.Instance.Log(CollaborationUtils.LogType.Error, "You should login to Desktop Connector first to access Autodesk Docs folder.");

            return new( result, strDocsFolder );
        }
        /// <summary>
        /// Call this once after plugin is loaded
        /// </summary>
        private static void AddFolderToCommonDialogs()
        {
            try
            {
                (CollaborationUtils.ReturnCode result, string strDocsFolder) = GetRootFolder();
                if (string.IsNullOrEmpty(strDocsFolder) || false == Directory.Exists(strDocsFolder))
                {
                    return;
                }

                if (result == CollaborationUtils.ReturnCode.Success)
                {
                    using (RegistryKey profileKey = Autodesk.AutoCAD.Runtime.Registry.CurrentUser.OpenSubKey($@"{Autodesk.AutoCAD.DatabaseServices.HostApplicationServices.Current.UserRegistryProductRootKey}\Profiles"))
                    {
                        if (profileKey == null)
                        {
                            return;
                        }

                        foreach (var profileName in profileKey.GetSubKeyNames())
                        {
                            try
                            {
                                RegistryKey AllAnavDialogsKey = profileKey.OpenSubKey($@"{profileName}\Dialogs\AllAnavDialogs", true);
                                if (AllAnavDialogsKey == null)
                                {
                                    continue;
                                }

                                // Slots PlacesOrder0 to PlacesOrder99 are checked. If all 100 are
                                // taken, the profile is left unchanged.
                                IEnumerable<int> numbers = Enumerable.Range(0, 100);
                                var valueNames = AllAnavDialogsKey.GetValueNames();
                                IEnumerable<string> keys = numbers.Select(i => $@"PlacesOrder{i}").Where(i => valueNames.Contains(i));

                                // The comparison is exact and case-sensitive, so the same folder
                                // in different letter case is added again.
                                if (!keys.Any(i => (string)AllAnavDialogsKey.GetValue(i) == strDocsFolder))
                                {
                                    // Add the path to the end.
                                    int index = 0;
                                    for (; index < 100; index++)
                                    {
                                        var key = $@"PlacesOrder{index}";
                                        // The path is not in the path list, and there is empty value in the list. Use this list.
                                        if (keys.Contains(key) == false || string.IsNullOrEmpty(AllAnavDialogsKey.GetValue(key) as string))
                                            break;
                                    }

                                    if (index >= 100)
                                        continue;

                                    AllAnavDialogsKey.SetValue($@"PlacesOrder{index}", strDocsFolder);
                                    AllAnavDialogsKey.SetValue($@"PlacesOrder{index}Display", "Autodesk Docs");
                                    AllAnavDialogsKey.SetValue($@"PlacesOrder{index}Ext", "");
                                }
                            }
                            catch
                            {

                            }
                        }
                    }
                }
                else
                {
                    using (RegistryKey profileKey = Autodesk.AutoCAD.Runtime.Registry.CurrentUser.OpenSubKey($@"{Autodesk.AutoCAD.DatabaseServices.HostApplicationServices.Current.UserRegistryProductRootKey}\Profiles"))
                    {
                        if (profileKey == null)
                        {
                            return;
                        }

                        foreach (var profileName in profileKey.GetSubKeyNames())
                        {
                            try
                            {
                                RegistryKey AllAnavDialogsKey = profileKey.OpenSubKey($@"{profileName}\Dialogs\AllAnavDialogs", true);
                                if (AllAnavDialogsKey == null)
                                {
                                    continue;
                                }

                                IEnumerable<int> numbers = Enumerable.Range(0, 100);
                                var valueNames = AllAnavDialogsKey.GetValueNames();
                                IEnumerable<string> keys = numbers.Select(i => $@"PlacesOrder{i}").Where(i => valueNames.Contains(i));

                                // Only the first matching slot is removed. Any duplicates stay.
                                if (keys.Any(i => (string)AllAnavDialogsKey.GetValue(i) == strDocsFolder))
                                {
                                    int startIndex = int.Parse(keys.First(i => (string)AllAnavDialogsKey.GetValue(i) == strDocsFolder).Replace("PlacesOrder", ""));
                                    string key = $@"PlacesOrder{startIndex}";
                                    if (valueNames.Contains(key))
                                        AllAnavDialogsKey.DeleteValue(key);
                                    key = $"PlacesOrder{startIndex}Display";
                                    if (valueNames.Contains(key))
                                        AllAnavDialogsKey.DeleteValue(key);
                                    key = $"PlacesOrder{startIndex}Ext";
                                    if (valueNames.Contains(key))
                                        AllAnavDialogsKey.DeleteValue(key);

                                    // Remove the key and move the latter paths forward.
                                    for (int index = startIndex + 1; index < 100; index++)
                                    {
                                        key = $@"PlacesOrder{index}";
                                        if (valueNames.Contains(key) == false)// No more order item exists.
                                            break;

                                        // Move the order value forward.
                                        if (valueNames.Contains(key))
                                        {
                                            AllAnavDialogsKey.SetValue($@"PlacesOrder{index - 1}", AllAnavDialogsKey.GetValue(key));
                                            AllAnavDialogsKey.DeleteValue(key);
                                        }

                                        string key_failedLoad = $@"PlacesOrder{index}Display";
                                        if (valueNames.Contains(key_failedLoad))
                                        {
                                            AllAnavDialogsKey.SetValue($@"PlacesOrder{index - 1}Display", AllAnavDialogsKey.GetValue(key_failedLoad));
                                            AllAnavDialogsKey.DeleteValue(key_failedLoad);
                                        }

                                        string key_anchor = $@"PlacesOrder{index}Ext";
                                        if (valueNames.Contains(key_anchor))
                                        {
                                            AllAnavDialogsKey.SetValue($@"PlacesOrder{index - 1}Ext", AllAnavDialogsKey.GetValue(key_anchor));
                                            AllAnavDialogsKey.DeleteValue(key_anchor);
                                        }
                                    }
                                }
                            }
                            catch
                            {

                            }
                        }
                    }
                }
            }
            catch { }
        }
#region ------------------ report save on desktop cache ------------------

        private static ModifiedDwgData modifiedCloudDwgData = new ModifiedDwgData();
#endregion

        /// <summary>
        /// The numeric values must match the CloudCollabSyncLockOption variable, because the
        /// constructor casts it directly. DisableQueueSyncAndLock still locks, but passes false for
        /// sync.
        /// </summary>
        public enum SyncLockOption : int
        {
            Enable = 0,
            DisableQueueSyncAndLock = 1,
            DisableAll = 2,
        }
    }
}
