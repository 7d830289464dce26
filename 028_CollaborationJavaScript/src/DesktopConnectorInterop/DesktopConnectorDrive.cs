/*
 * Wraps a desktop connector drive so callers can work with its local workspace files by path: find
 * a drive, check whether a path is in it, lock and unlock files, sync, download, create folders,
 * delete, list and add files, and read item ids and state. Nearly every operation gets a fresh API
 * wrapper from the factory delegate, disposes it with a using block, resolves the local path to a
 * connector item, and then calls the connector on that item's id. Most failures are logged through
 * the static logger and turned into a neutral result such as null, false, an empty string or a
 * failure code. Permission, writer and project-type queries also read the folder's hub, project
 * and item ids from connector properties. They then raise AuthTokenRequired to get a bearer token
 * and call the cloud REST endpoints through a retrying HttpClient.
 */
using Autodesk.DesktopConnector.API;
using CollaborationUtils;
using Newtonsoft.Json;
using Polly;
using Polly.Retry;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net.Http;
using System.Net.Http.Headers;
using System.Threading.Tasks;

namespace DesktopConnectorInterop
{
    public class DesktopConnectorDrive
    {
        /// <summary>
        /// Compile-time switch kept as a constant; the methods here read permissions through the
        /// REST calls further down.
        /// </summary>
        private const bool DC_NATIVE_PERMISSION_API = false;
        /// <summary>
        /// Base address used when the token handler reports a staging server; otherwise the
        /// production address on the next line is used.
        /// </summary>
        private static string stgBase = "https://developer-stg.api.autodesk.com";
        private static string prdBase = "https://developer.api.autodesk.com";
        /// <summary>
        /// Composite-format templates for relative request URIs, filled by String.Format and
        /// resolved against the client's BaseAddress. The project placeholder receives an id with
        /// any "b." prefix stripped, except in the project template, which takes the hub and
        /// project ids as read.
        /// </summary>
        private static string folderPermissionUri = "/bim360/docs/v1/projects/{0}/folders/{1}/permissions";
        private static string userUri = "/construction/admin/v1/projects/{0}/users/{1}";
        private static string userUriQuery = "/construction/admin/v1/projects/{0}/users?{1}";
        private static string projectUri = "/project/v1/hubs/{0}/projects/{1}";

        /// <summary>
        /// Factory for connector wrappers. Each operation calls it once and disposes the wrapper it
        /// gets, so the delegate must return a new, disposable instance on every call.
        /// </summary>
        protected readonly DesktopConnectorWrapperDelegate getDesktopConnectorWrapper;
        public delegate DesktopConnectorApiWrapper DesktopConnectorWrapperDelegate();
        /// <summary>
        /// Backing field for the lazily resolved Drive property. It stays null until the property
        /// getter finds a drive or a constructor or subclass sets it.
        /// </summary>
        protected Drive _drive;

        /// <summary>
        /// Raised whenever a REST call needs credentials. The raising method reads Success, Token,
        /// UserId and IsStagingServer from the args right after the event returns, so handlers must
        /// fill them in synchronously.
        /// </summary>
        public event EventHandler<AuthTokenRequiredEventArgs> AuthTokenRequired;

        /// <summary>
        /// Outcome of LockFile: Success means this call set or queued the lock; LockByMe and
        /// LockByOthers report an existing lock; Fail means the connector would not allow a lock;
        /// Error means an exception or an unexpected lock state.
        /// </summary>
        public enum LockFileResult
        { 
            None,
            Success,
            LockByMe,
            LockByOthers,
            Fail,
            Error
        };

        /// <summary>
        /// Thrown inside LockFile when the path does not resolve to a connector item. It is caught
        /// there and turned into LockFileResult.Error.
        /// </summary>
        [Serializable]
        public class InvalidPathException : Exception
        {
            public InvalidPathException()
            { }
        }

        /// <summary>
        /// Thrown inside LockFile when the lock status lookup yields null, which an override of
        /// GetFileLockStatus may do. It is caught there and gives LockFileResult.Error.
        /// </summary>
        [Serializable]
        public class InvalidLockStatusException : Exception
        {
            public InvalidLockStatusException()
            { }
        }

        /// <summary>
        /// Uses the default wrapper factory and leaves DriveType at its default, so the Drive
        /// property resolves a drive for that default type on first access.
        /// </summary>
        public DesktopConnectorDrive()
        {
            this.getDesktopConnectorWrapper = () =>
            {
                return new DesktopConnectorApiWrapper();
            };
        }

        /// <summary>
        /// Lets the caller decide how wrappers are created. DriveType stays at its default and
        /// Drive is resolved lazily through the supplied delegate.
        /// </summary>
        public DesktopConnectorDrive(DesktopConnectorWrapperDelegate wrapperDelegate)
        {
            this.getDesktopConnectorWrapper = wrapperDelegate;
        }

        /// <summary>
        /// Binds the instance to an already known drive. It maps the drive's type description back
        /// to the enum, so the lazy getter in Drive is never needed unless a subclass clears the
        /// field.
        /// </summary>
        public DesktopConnectorDrive(Drive drive)
        {
            this.getDesktopConnectorWrapper = () =>
            {
                return new DesktopConnectorApiWrapper();
            };
            this.DriveType = drive.DriveType.Desc2DriveType();
            this.Drive = drive;
        }

        /// <summary>
        /// Copies the delegate to a local before invoking it, so a handler unsubscribing on another
        /// thread cannot null it between the check and the call.
        /// </summary>
        protected virtual void OnTokenRequired(AuthTokenRequiredEventArgs e)
        {
            EventHandler<AuthTokenRequiredEventArgs> handler = AuthTokenRequired;
            handler?.Invoke(this, e);
        }

        protected static void LogError(string message)
        {
            Log(LogType.Error, message);
        }

        /// <summary>
        /// Every log call in this class passes through here, so turning off the static LogEnabled
        /// flag silences all of them at once.
        /// </summary>
        protected static void Log(LogType type, string message)
        {
            if (LogEnabled)
            {
                Logger.Instance.Log(type, message);
            }
        }

        /// <summary>
        /// Static, so the setting is shared by every drive instance; only this class and subclasses
        /// can read it.
        /// </summary>
        public static bool LogEnabled { protected get; set; }

        public DriveType DriveType { get; protected set; }

        /// <summary>
        /// The first access resolves the drive through a short-lived wrapper and caches it. A null
        /// result is not cached, so the next access asks the connector again.
        /// </summary>
        public Drive Drive
        {
            get
            {
                if (this._drive == null)
                {
                    using (DesktopConnectorApiWrapper wrapper = this.getDesktopConnectorWrapper())
                    {
                        this._drive = wrapper.GetDrive(this.DriveType);
                    }
                }
                return this._drive;
            }
            protected set => this._drive = value; 
        }

        /// <summary>
        /// Returns an empty string rather than null when no drive can be resolved. Callers can
        /// treat "" as "no drive".
        /// </summary>
        public virtual string Name
        {
            get
            {
                if (this.Drive == null)
                {
                    return string.Empty;
                }
                return this.Drive.Name;
            }
        }

        /// <summary>
        /// Local folder that holds this drive's files, or an empty string when no drive resolves.
        /// Contains relies on the empty case to report false.
        /// </summary>
        public virtual string WorkspaceRoot
        {
            get
            {
                if (this.Drive == null)
                {
                    return string.Empty;
                }
                return this.Drive.WorkspaceLocation;
            }
        }

        /// <summary>
        /// Chooses the concrete wrapper class from the drive's type description: drives whose
        /// description equals BIMDocs's description get a DocsDrive, and all others get this base
        /// class. A null drive gives null.
        /// </summary>
        protected static DesktopConnectorDrive CreateDriveInstance(Drive drive)
        {
            if (drive == null)
            {
                return null;
            }

            if (drive.DriveType.Equals(DriveType.BIMDocs.GetDescription()))
            {
                return new DocsDrive(drive);
            }
            else
            {
                return new DesktopConnectorDrive(drive);
            }
        }

        /// <summary>
        /// Matches the name case-insensitively and takes the first drive that matches. Any
        /// connector error is logged and gives null, the same result as no match.
        /// </summary>
        public static DesktopConnectorDrive GetDriveByName(string driveName)
        {
            using (DesktopConnectorApiWrapper wrapper = new DesktopConnectorApiWrapper())
            {
                DesktopConnectorDrive drive = null;
                try
                {
                    drive = CreateDriveInstance(
                        wrapper.GetDrives().FirstOrDefault(m => string.Equals(driveName, m.Name, StringComparison.OrdinalIgnoreCase)));
                }
                catch (Exception e)
                {
                    LogError(e.Message);
                }
                return drive;
            }
        }

        /// <summary>
        /// Picks the first drive whose workspace folder is a case-insensitive prefix of the path.
        /// For example, a path under "C:\Work\Docs" matches a drive whose workspace is "C:\Work". A
        /// null path throws inside the try and is logged, giving null.
        /// </summary>
        public static DesktopConnectorDrive GetDriveByLocalPath(string filePath)
        {
            using (DesktopConnectorApiWrapper wrapper = new DesktopConnectorApiWrapper())
            {
                DesktopConnectorDrive drive = null;
                try
                {
                    drive = CreateDriveInstance(wrapper.GetDrives().FirstOrDefault(m => filePath.ToLower(CultureInfo.InvariantCulture)
                        .StartsWith(m.WorkspaceLocation.ToLower(CultureInfo.InvariantCulture), StringComparison.InvariantCulture)));
                }
                catch (Exception e)
                {
                    LogError(e.Message);
                }
                return drive;
            }
        }

        /// <summary>
        /// Asks the connector about a single path and reads the answer back under that same key. A
        /// missing key or any connector error is logged and reported as false.
        /// </summary>
        public static bool IsFileInDrives(string filePath)
        {
            bool isInDrive = false;
            try
            {
                isInDrive = DesktopConnectorApiWrapper.AreFilesInWorkspace(new string[] { filePath })[filePath];
            }
            catch (Exception e)
            {
                LogError(e.Message);
            }
            return isInDrive;
        }

        /// <summary>
        /// Success unless the connector throws its own exception type, whose code is returned.
        /// Other exception types are not caught here and reach the caller.
        /// </summary>
        public virtual ReturnCode GetAvailability()
        {
            using (DesktopConnectorApiWrapper wrapper = this.getDesktopConnectorWrapper())
            {
                ReturnCode returnCode = ReturnCode.Success;
                try
                {
                    wrapper.GetAvailability();
                }
                catch (DesktopConnectorException e)
                {
                    returnCode = e.Code;
                    LogError(e.Message);
                }
                return returnCode;
            }
        }

        /// <summary>
        /// Looks up the drive from a type description rather than this instance's DriveType, so it
        /// can report the workspace of any drive. It returns "" when the drive is absent or the
        /// lookup fails.
        /// </summary>
        public virtual string GetWorkspaceLocation(string driveDescription)
        {
            using (DesktopConnectorApiWrapper wrapper = this.getDesktopConnectorWrapper())
            {
                try
                {
                    DriveType driveType = driveDescription.Desc2DriveType();
                    Drive drive = wrapper.GetDrive(driveType);
                    if (drive != null)
                    {
                        return drive.WorkspaceLocation;
                    }
                }
                catch (Exception e)
                {
                    LogError(e.Message);
                }
                return string.Empty;
            }
        }

        /// <summary>
        /// Shares one wrapper across the list and catches errors per path. A failure on one file is
        /// logged and the loop goes on with the rest.
        /// </summary>
        public virtual void FilesClosedWithinRunningProcess(List<string> filePaths)
        {
            using (DesktopConnectorApiWrapper wrapper = this.getDesktopConnectorWrapper())
            {
                foreach (var path in filePaths)
                {
                    try
                    {
                        wrapper.FileClosedWithinRunningProcess(path);
                    }
                    catch (Exception e)
                    {
                        LogError(e.Message);
                    }
                }
            }
        }

        /// <summary>
        /// Pure string test with no connector call: a case-insensitive prefix match of the path
        /// against WorkspaceRoot. It is false when the root is empty, and a null path throws and is
        /// logged, giving false.
        /// </summary>
        public virtual bool Contains(string filePath)
        {
            bool isContained = false;
            try
            {
                isContained = !string.IsNullOrEmpty(this.WorkspaceRoot) && filePath.ToLower(CultureInfo.InvariantCulture).StartsWith(
                    this.WorkspaceRoot.ToLower(CultureInfo.InvariantCulture), StringComparison.InvariantCulture);
            }
            catch (Exception e)
            {
                LogError(e.Message);
            }
            return isContained;
        }

        /// <summary>
        /// Hook that lets subclasses add file details to lock and unlock telemetry. The base class
        /// adds nothing.
        /// </summary>
        protected virtual void AddWaypointFileAttribute(AdpWaypoint waypoint, DesktopConnectorApiWrapper wrapper, FileItem fileItem, string filePath)
        {
        }

        /// <summary>
        /// Resolves the item, then branches. A file not yet on the server can only have a lock
        /// queued for after sync, and only when sync-lock is on. For a server file, the current
        /// lock status decides between locking now, reporting the existing owner, or failing.
        /// lockOwner and lockTime are filled from the last status read; if none is read they stay
        /// "" and the time of the call in UTC.
        /// </summary>
        public virtual (LockFileResult result, string lockOwner, DateTime lockedTime) LockFile(string filePath, bool syncLockEnabled)
        {
            LockFileResult result = LockFileResult.None;
            string lockOwner = "";
            DateTime lockTime = DateTime.UtcNow;

            using (DesktopConnectorApiWrapper wrapper = this.getDesktopConnectorWrapper())
            {
                // The waypoint gathers attributes along the way and is always closed in the
                // finally block, even when an exception ends the attempt.
                AdpWaypoint waypoint = new AdpWaypoint(WaypointNames.LockFile);
                try
                {
                    var fileItem = this.GetFileItemByPath(wrapper, filePath);
                    if (fileItem == null)
                    {
                        throw new InvalidPathException();
                    }
                    this.AddWaypointFileAttribute(waypoint, wrapper, fileItem, filePath);
                    // Local-only file: with sync-lock disabled nothing happens and the result
                    // stays None.
                    if (!fileItem.IsOnServer)
                    {
                        if (syncLockEnabled)
                        {
                            wrapper.QueueSyncAndSetLockStatus(fileItem.Id, true);
                            waypoint.addAttribute(WaypointAttributes.LockSuccess, true);
                            result = LockFileResult.Success;
                        }
                    }
                    else
                    {
                        // Reads the status, records it on the waypoint and copies the owner and
                        // time into the outer locals. The same steps are needed again after the
                        // resync below, so they live in one closure.
                        Func<FileLockStatus> getFileLockStatus = () =>
                        {
                            var fileLockStatus = GetFileLockStatus(wrapper, fileItem.Id);
                            waypoint.addAttribute(WaypointAttributes.GetLockStatus, fileLockStatus != null ? true : false);
                            if (fileLockStatus == null)
                            {
                                throw new InvalidLockStatusException();
                            }
                            lockOwner = fileLockStatus.LockOwner;
                            lockTime = fileLockStatus.LockTime;

                            waypoint.addAttribute(WaypointAttributes.LockStatus, fileLockStatus.State.ToString());
                            bool canLock = fileLockStatus.CanLock == FeatureAvailability.Available;
                            waypoint.addAttribute(WaypointAttributes.CanLock, canLock);
                            if (!canLock)
                            {
                                waypoint.addAttribute(WaypointAttributes.CantLockReason, fileLockStatus.State.ToString());
                            }

                            return fileLockStatus;
                        };

                        // Locking is attempted only when the connector says a lock is possible and
                        // the file is currently unlocked. Any other Available state falls through
                        // with the result still None.
                        FileLockStatus fileLockStatus = getFileLockStatus();
                        if (fileLockStatus.CanLock == FeatureAvailability.Available)
                        {
                            if (fileLockStatus.State == LockState.NotLocked)
                            {
                                bool locked = wrapper.LockFile(fileItem.Id);
                                if (locked)
                                {
                                    // When connector document support is on, the direct lock is
                                    // taken as final; when it is off, a sync that also sets the
                                    // lock status is queued as well, but only with sync-lock
                                    // enabled.
                                    if (CollaborationInterop.DcCloudCollaboration.isDCDocSupportEnabled == false)
                                    {
                                        if (syncLockEnabled)
                                            wrapper.QueueSyncAndSetLockStatus(fileItem.Id, true);
                                    }
                                    waypoint.addAttribute(WaypointAttributes.LockSuccess, true);
                                    result = LockFileResult.Success;
                                }
                                else
                                {
                                    //Sync and requery file status
                                    wrapper.SyncFiles(new ItemId[] { fileItem.Id });
                                    // The lock call failed, so the status is read again after a
                                    // sync. If it now says locking is unavailable, the switch
                                    // below reports who holds the lock; if it still says
                                    // Available, the result stays None.
                                    fileLockStatus = getFileLockStatus();
                                }
                            }
                        }
                        // Runs both when the first status read said a lock is not possible and
                        // when the requery after a failed lock says so.
                        if (fileLockStatus.CanLock != FeatureAvailability.Available)
                        {
                            switch (fileLockStatus.State)
                            {
                                // An existing lock held by the current user counts as LockByMe
                                // only when sync-lock is enabled; without it the result stays
                                // None. The lock status sync is queued only when connector
                                // document support is off.
                                case LockState.LockedByMe:
                                    if (syncLockEnabled)
                                    {
                                        if (CollaborationInterop.DcCloudCollaboration.isDCDocSupportEnabled == false)
                                        {
                                            wrapper.QueueSyncAndSetLockStatus(fileItem.Id, true);
                                            waypoint.addAttribute(WaypointAttributes.LockSuccess, true);
                                        }
                                        result = LockFileResult.LockByMe;
                                    }
                                    break;
                                // The file is held by someone else, so the waypoint marks it as
                                // read-only for this session.
                                case LockState.LockedBySomeoneElse:
                                    waypoint.addAttribute(WaypointAttributes.ReadOnly, true);
                                    result = LockFileResult.LockByOthers;
                                    break;
                                case LockState.NotApplicable:
                                case LockState.NotLocked:
                                case LockState.NotReady:
                                    result = LockFileResult.Fail;
                                    break;
                                default:
                                    result = LockFileResult.Error;
                                    break;
                            }
                        }
                    }
                }
                catch (Exception e)
                {
                    result = LockFileResult.Error;
                    LogError(e.Message);
                }
                finally
                {
                    waypoint.reached();
                }
            }
            return (result, lockOwner, lockTime);
        }

        /// <summary>
        /// Tells the connector the file was closed before unlocking and ignores any failure of that
        /// call, so the unlock is still attempted. The method returns true only when this call
        /// queued or performed an unlock.
        /// </summary>
        public virtual bool UnLockFile(string filePath, bool syncLockEnabled, bool syncModifiedDrawing)
        {
            bool ret = false;
            AdpWaypoint waypoint = new AdpWaypoint(WaypointNames.UnlockFile);

            using (DesktopConnectorApiWrapper wrapper = this.getDesktopConnectorWrapper())
            {
                try
                {
                    wrapper.FileClosedWithinRunningProcess(filePath);
                }
                catch (Exception)
                { }

                try
                {
                    var fileItem = this.GetFileItemByPath(wrapper, filePath);
                    if (fileItem != null)
                    {
                        this.AddWaypointFileAttribute(waypoint, wrapper, fileItem, filePath);
                        // Local-only file: the lock flag queued at lock time is cleared through a
                        // queued sync, and only when sync-lock is enabled.
                        if (!fileItem.IsOnServer)
                        {
                            if (syncLockEnabled)
                            {
                                wrapper.QueueSyncAndSetLockStatus(fileItem.Id, false);
                                waypoint.addAttribute(WaypointAttributes.UnlockSuccess, true);
                                ret = true;
                            }
                        }
                        else
                        {
                            FileLockStatus fileLockStatus = GetFileLockStatus(wrapper, fileItem.Id);
                            // Only locks held by the current user are released; an unlocked file
                            // or a file locked by another user leaves ret false.
                            if (fileLockStatus != null && fileLockStatus.State == LockState.LockedByMe)
                            {
                                // When both flags are set, the unlock rides on the queued sync so
                                // the modified drawing is uploaded first. Otherwise the lock is
                                // released directly. The non-short-circuit & gives the same result
                                // here because both operands are plain bools.
                                if (syncLockEnabled & syncModifiedDrawing)
                                    wrapper.QueueSyncAndSetLockStatus(fileItem.Id, false);
                                else
                                    wrapper.UnlockFile(fileItem.Id);
                                waypoint.addAttribute(WaypointAttributes.UnlockSuccess, true);
                                ret = true;
                            }
                        }
                    }
                }
                catch (Exception e)
                {
                    LogError(e.Message);
                }
                finally
                {
                    waypoint.reached();
                }
            }
            return ret;
        }

        /// <summary>
        /// Public form that opens its own wrapper. It returns null when the path does not resolve
        /// or the lookup throws.
        /// </summary>
        public virtual FileLockStatus GetFileLockStatus(string filePath)
        {
            using (DesktopConnectorApiWrapper wrapper = this.getDesktopConnectorWrapper())
            {
                FileLockStatus fileLockStatus = null;
                try
                {
                    var fileItem = this.GetFileItemByPath(wrapper, filePath);
                    if (fileItem != null)
                    {
                        fileLockStatus = this.GetFileLockStatus(wrapper, fileItem.Id);
                    }
                }
                catch (Exception e)
                {
                    LogError(e.Message);
                }
                return fileLockStatus;
            }
        }

        /// <summary>
        /// Wraps the raw connector status. Overrides may return null, which LockFile treats as an
        /// invalid status.
        /// </summary>
        protected virtual FileLockStatus GetFileLockStatus(DesktopConnectorApiWrapper wrapper, ItemId itemId)
        {
            LockStatus lockStatus = wrapper.GetLockStatus(itemId);
            return new FileLockStatus(lockStatus);
        }

        /// <summary>
        /// Public form that opens its own wrapper. It does not allow offline lookup, and it logs
        /// errors and returns null.
        /// </summary>
        public virtual FileItem GetFileItemByPath(string localFullPath)
        {
            using (DesktopConnectorApiWrapper wrapper = this.getDesktopConnectorWrapper())
            {
                FileItem fileItem = null;
                try
                {
                    fileItem = this.GetFileItemByPath(wrapper, localFullPath);
                }
                catch (Exception e)
                {
                    LogError(e.Message);
                }
                return fileItem;
            }
        }

        /// <summary>
        /// Sends a single path and keeps the first entry whose result is OK. Non-OK entries are
        /// skipped, and null means nothing resolved. allowOffline is passed through; the id,
        /// relative path and version lookups further down set it to true.
        /// </summary>
        protected virtual FileItem GetFileItemByPath(DesktopConnectorApiWrapper wrapper, string localFullPath, bool allowOffline = false)
        {
            var pathToItems = wrapper.GetItemsByWorkspacePaths(new string[] { localFullPath }, allowOffline);
            FileItem fileItem = null;
            foreach (var path2Item in pathToItems)
            {
                if (path2Item.Result == Result.OK)
                {
                    fileItem = new FileItem(path2Item.Item);
                    break;
                }
            }
            return fileItem;
        }

        /// <summary>
        /// Unlike the workspace-path lookup, the per-item result is not checked: the first returned
        /// item is taken as it is, or null if none came back.
        /// </summary>
        protected virtual FileItem GetFileItemByRelativePath(DesktopConnectorApiWrapper wrapper, Guid driveId, string localRelativePath, bool allowOffline = false)
        {
            FileItem fileItem = null;
            var pathToItems = wrapper.GetItemsByRelativePaths(driveId, new string[] { localRelativePath }, allowOffline);
            foreach (var item in pathToItems)
            {
                fileItem = new FileItem(item);
                break;
            }
            return fileItem;
        }

        /// <summary>
        /// Only ApiException is caught and logged; other exception types reach the caller.
        /// </summary>
        public virtual bool SyncOnNextOpen(string filename)
        {
            using (DesktopConnectorApiWrapper wrapper = this.getDesktopConnectorWrapper())
            {
                bool ret = false;
                try
                {
                    ret = wrapper.SyncOnNextOpen(new string[] { filename });
                }
                catch (ApiException e)
                {
                    LogError(e.Message);
                }
                return ret;
            }
        }

        /// <summary>
        /// Maps a command returning false to the sync-specific failure code. A connector
        /// exception's own code takes priority and is returned instead.
        /// </summary>
        public virtual ReturnCode SynchronizeItem(string itemPath)
        {
            ReturnCode returnCode = ReturnCode.None;
            try
            {
                bool succeeded = this.ExecuteCommand(itemPath, CommandId.Synchronize);
                returnCode = succeeded ? ReturnCode.Success : ReturnCode.FailToSyncFolderOrFile;
            }
            catch (DesktopConnectorException e)
            {
                returnCode = e.Code;
                LogError(e.Message);
            }
            return returnCode;
        }

        public virtual ReturnCode DownloadItem(string itemPath)
        {
            ReturnCode returnCode = ReturnCode.None;
            try
            {
                bool succeeded = this.ExecuteCommand(itemPath, CommandId.Download);
                returnCode = succeeded ? ReturnCode.Success : ReturnCode.FailToDownloadFolderOrFile;
            }
            catch (DesktopConnectorException e)
            {
                returnCode = e.Code;
                LogError(e.Message);
            }
            return returnCode;
        }

        /// <summary>
        /// The command needs both the item and its parent folder as a context, so both paths must
        /// resolve. If either does not, false is returned. Exceptions are left to the caller, which
        /// catches only connector exceptions.
        /// </summary>
        protected bool ExecuteCommand(string itemPath, CommandId cmdId)
        {
            using (DesktopConnectorApiWrapper wrapper = this.getDesktopConnectorWrapper())
            {
                var fileItem = this.GetFileItemByPath(wrapper, itemPath);
                if (fileItem != null)
                {
                    var folderPath = Path.GetDirectoryName(itemPath);
                    FileItem folderItem = this.GetFileItemByPath(wrapper, folderPath);
                    if (folderItem != null)
                    {
                        CommandContext context = new CommandContext(folderItem.Id, new ItemId[] { fileItem.Id });
                        return wrapper.ExecuteCommand(context, cmdId);
                    }
                }
            }

            return false;
        }

        /// <summary>
        /// Sends one download command for all items under a single parent. With a null folder or an
        /// empty list nothing is sent and ReturnCode.None comes back.
        /// </summary>
        public virtual ReturnCode DownloadItems(FileItem folderItem, List<FileItem> items)
        {
            using (DesktopConnectorApiWrapper wrapper = this.getDesktopConnectorWrapper())
            {
                ReturnCode returnCode = ReturnCode.None;
                try
                {
                    if (folderItem != null && items.Count > 0)
                    {
                        CommandContext context = new CommandContext(folderItem.Id, items.Select(m => m.Id));
                        bool succeeded = wrapper.ExecuteCommand(context, CommandId.Download);
                        returnCode = succeeded ? ReturnCode.Success : ReturnCode.FailToDownloadFolderOrFile;
                    }
                }
                catch (DesktopConnectorException e)
                {
                    returnCode = e.Code;
                    LogError(e.Message);
                }
                return returnCode;
            }
        }

        /// <summary>
        /// Walks up the path until a folder the connector already knows is found, then creates each
        /// missing level on the way back down. For example, with only C:\ws\a known, a request for
        /// C:\ws\a\b\c creates b under a and then c under b. A level that cannot be created makes
        /// every deeper level null.
        /// </summary>
        protected virtual FileItem GetOrCreateFolder(DesktopConnectorApiWrapper wrapper, string folderPath)
        {
            FileItem folder = this.GetFileItemByPath(wrapper, folderPath);
            if (folder == null)
            {
                FileItem parentItem = this.GetOrCreateFolder(wrapper, Path.GetDirectoryName(folderPath));
                if (parentItem != null)
                {
                    folder = wrapper.GetOrCreateFolder(parentItem.Id, Path.GetFileName(folderPath));
                }
            }
            return folder;
        }

        /// <summary>
        /// Refuses paths outside this drive's workspace before touching the connector, so nothing
        /// is created outside it.
        /// </summary>
        public virtual bool CreateFolder(string folderPath)
        {
            using (DesktopConnectorApiWrapper wrapper = this.getDesktopConnectorWrapper())
            {
                bool ret = false;
                try
                {
                    if (this.Contains(folderPath))
                    {
                        ret = this.GetOrCreateFolder(wrapper, folderPath) != null;
                    }
                }
                catch (DesktopConnectorException e)
                {
                    LogError(e.Message);
                }
                return ret;
            }
        }

        /// <summary>
        /// ReturnCode.None means the path did not resolve. A false from the delete call maps to
        /// FailToDeleteFile.
        /// </summary>
        public virtual ReturnCode DeleteFile(string filePath)
        {
            using (DesktopConnectorApiWrapper wrapper = this.getDesktopConnectorWrapper())
            {
                ReturnCode returnCode = ReturnCode.None;
                try
                {
                    var fileItem = this.GetFileItemByPath(wrapper, filePath);
                    if (fileItem != null)
                    {
                        bool succeeded = wrapper.DeleteItem(fileItem.Id);
                        returnCode = succeeded ? ReturnCode.Success : ReturnCode.FailToDeleteFile;
                    }
                }
                catch (DesktopConnectorException e)
                {
                    returnCode = e.Code;
                    LogError(e.Message);
                }
                return returnCode;
            }
        }

        /// <summary>
        /// Resolves the folder with this wrapper but lists it through the FileItem overload, which
        /// opens a second wrapper of its own.
        /// </summary>
        public virtual List<FileItem> GetFolderContent(string folder)
        {
            using (DesktopConnectorApiWrapper wrapper = this.getDesktopConnectorWrapper())
            {
                List<FileItem> contentItems = null; //Must be null if failed
                try
                {
                    FileItem folderItem = this.GetFileItemByPath(wrapper, folder);
                    if (folderItem != null)
                    {
                        contentItems = GetFolderContent(folderItem);
                    }
                }
                catch (DesktopConnectorException e)
                {
                    LogError(e.Message);
                }
                return contentItems;
            }
        }

        public virtual List<FileItem> GetFolderContent(FileItem item)
        {
            using (DesktopConnectorApiWrapper wrapper = this.getDesktopConnectorWrapper())
            {
                List<FileItem> contentItems = null; //Must be null if failed
                try
                {
                    // Each raw child item is wrapped in a FileItem. The caller gets a new list on
                    // each call.
                    contentItems = wrapper.GetFolderContents(item.Id).Select(s => new FileItem(s)).ToList();
                }
                catch (DesktopConnectorException e)
                {
                    LogError(e.Message);
                }
                return contentItems;
            }
        }

        /// <summary>
        /// Maps the connector's text for the LocalState property onto the enum. Text that is not in
        /// the table, a path that does not resolve, or a missing property all give eNotApplicable.
        /// </summary>
        public virtual LocalState GetLocalState(string itemPath)
        {
            Dictionary<string, LocalState> statusPairs = new Dictionary<string, LocalState>{
                { "Stale", LocalState.eStale },
                { "Not cached", LocalState.eNotCached },
                { "New", LocalState.eNew },
                { "Modified", LocalState.eModified },
                { "Cached", LocalState.eCached },
                { "Error", LocalState.eError },
                { "Conflict", LocalState.eConflict },
            };

            LocalState localState = LocalState.eNotApplicable;
            using (DesktopConnectorApiWrapper wrapper = this.getDesktopConnectorWrapper())
            {
                try
                {
                    var item = this.GetFileItemByPath(wrapper, itemPath);
                    if (item != null)
                    {
                        // The property rows are matched back to the item by relative path,
                        // ignoring case, rather than by taking the first row.
                        var pair = wrapper.GetProperties(new ItemId[] { item.Id }, new string[] {"LocalState"})
                                .FirstOrDefault(s => s.RelativePath.Equals(item.RelativePath, StringComparison.OrdinalIgnoreCase));
                        if (pair != null)
                        {
                            string state = pair.Value.ToString();
                            if (statusPairs.ContainsKey(state))
                            {
                                localState = statusPairs[state];
                            }
                        }
                    }
                }
                catch (DesktopConnectorException e)
                {
                    LogError(e.Message);
                }
            }
            return localState;
        }

        /// <summary>
        /// Adds each file under the resolved parent folder. A path with no file on disk is skipped
        /// and goes into neither returned list. A connector exception stops the loop, and the lists
        /// are returned with whatever they held at that point.
        /// </summary>
        public virtual (List<string>, List<string>) AddFile(string parentFolder, List<string> fullPathsOfFilesToAdd)
        {
            using (DesktopConnectorApiWrapper wrapper = this.getDesktopConnectorWrapper())
            {
                List<string> addedFiles = new List<string>();
                List<string> unAddedFiles = new List<string>();
                try
                {
                    var item = this.GetFileItemByPath(wrapper, parentFolder);
                    if (item != null && item.Item != null && item.Item.Id != null)
                    {
                        foreach (var fullFilePath in fullPathsOfFilesToAdd)
                        {
                            if (File.Exists(fullFilePath))
                            {
                                if (wrapper.AddFile(item.Item.Id, fullFilePath))
                                {
                                    addedFiles.Add(fullFilePath);
                                }
                                else
                                {
                                    unAddedFiles.Add(fullFilePath);
                                }
                            }
                        }
                    }
                }
                catch (DesktopConnectorException e)
                {
                    LogError(e.Message);
                }
                return (addedFiles, unAddedFiles);
            }
        }

        /// <summary>
        /// Resolves with offline lookup allowed. It returns "" when the path is unknown or the
        /// lookup throws.
        /// </summary>
        public virtual string GetRelativePath(string filePath)
        {
            using (DesktopConnectorApiWrapper wrapper = this.getDesktopConnectorWrapper())
            {
                string relativePath = string.Empty;
                try
                {
                    var fileItem = this.GetFileItemByPath(wrapper, filePath, true);
                    if (fileItem != null)
                        relativePath = fileItem.RelativePath;
                }
                catch (Exception e)
                {
                    LogError(e.Message);
                }
                return relativePath;
            }
        }


        /// <summary>
        /// Builds a new policy on every access. It retries up to three times on
        /// HttpRequestException, on a Polly timeout rejection, or on a response whose status is one
        /// of these retriable codes: request timeout, too many requests, bad gateway, service
        /// unavailable, gateway timeout. After the last retry the final response or exception is
        /// returned to the caller.
        /// </summary>
        private AsyncRetryPolicy<HttpResponseMessage> HttpRequestPolicy
        {
            get
            {
                int[] retriable = { 408, 429, 502, 503, 504 };
                int retryBaseDelay = 500; //in milliseconds
                int retryMultiplier = 1000; //in milliseconds
                return Policy
                    .Handle<HttpRequestException>()
                    .Or<Polly.Timeout.TimeoutRejectedException>()
                    .OrResult<HttpResponseMessage>(response => retriable.Contains((int)response.StatusCode))
                    .WaitAndRetryAsync(3, (int retryCount, DelegateResult<HttpResponseMessage> response, Context context) =>
                    {
                        // The server's Retry-After delta, when present, is added to the random
                        // delay, so the wait is never shorter than the server asked for.
                        TimeSpan? retryAfter = response.Result?.Headers.RetryAfter?.Delta;
                        // The random part grows with each attempt and its upper bound is
                        // exclusive. Retry 1 waits 500 to 1999 ms, retry 2 waits 500 to 3999 ms,
                        // and retry 3 waits 500 to 7999 ms.
                        double jitter = rand.Next(retryBaseDelay, (int)Math.Pow(2, retryCount) * retryMultiplier);
                        double totalDelay = jitter;
                        if (retryAfter.HasValue)
                        {
                            totalDelay = retryAfter.Value.TotalMilliseconds + jitter;
                        }
                        return TimeSpan.FromMilliseconds(totalDelay);
                    }, (DelegateResult<HttpResponseMessage> response, TimeSpan sleepTime, int retryCount, Context content) => { return Task.CompletedTask; });
            }
        }

        /// <summary>
        /// Strips a leading "b." so "b.1234" becomes "1234". Ids without the prefix pass through
        /// unchanged, and a null id throws.
        /// </summary>
        private string NormalizeProjectId(string projId)
        {
            if (projId.StartsWith("b.", StringComparison.InvariantCulture))
            {
                return projId.Substring(2);
            }
            else
            {
                return projId;
            }
        }

        /// <summary>
        /// Retries through the policy, then throws on any non-success status once retries are
        /// exhausted. The JSON array is deserialized into a list and returned as an array.
        /// </summary>
        private async Task<FolderPermissionResponse[]> GetFolderPermissions(HttpClient client, string projId, string itemUrn)
        {
            var response = await HttpRequestPolicy.ExecuteAsync(async () => await client.GetAsync(String.Format(folderPermissionUri, NormalizeProjectId(projId), itemUrn)).ConfigureAwait(false)).ConfigureAwait(false);

            response.EnsureSuccessStatusCode();

            return JsonConvert.DeserializeObject<List<FolderPermissionResponse>>(
                await response.Content.ReadAsStringAsync().ConfigureAwait(false)).ToArray();
        }

        private async Task<UserResponse> GetUser(HttpClient client, string projId, string subjectId)
        {
            var response = await HttpRequestPolicy.ExecuteAsync(async () => await client.GetAsync(String.Format(userUri, NormalizeProjectId(projId), subjectId)).ConfigureAwait(false)).ConfigureAwait(false);

            response.EnsureSuccessStatusCode();

            return JsonConvert.DeserializeObject<UserResponse>(
                await response.Content.ReadAsStringAsync().ConfigureAwait(false));
        }

        /// <summary>
        /// filterString is added to the query unescaped, so callers must pass it already formed,
        /// for example "limit=1&amp;filter[companyId]=X".
        /// </summary>
        private async Task<UsersResponse> GetUsers(HttpClient client, string projId, string filterString)
        {
            var uri = String.Format(userUriQuery, NormalizeProjectId(projId), filterString);

            var response = await HttpRequestPolicy.ExecuteAsync(async () => await client.GetAsync(uri).ConfigureAwait(false)).ConfigureAwait(false);

            response.EnsureSuccessStatusCode();
            return JsonConvert.DeserializeObject<UsersResponse>(
                    await response.Content.ReadAsStringAsync().ConfigureAwait(false));
        }

        /// <summary>
        /// Reads data.attributes.extension.data.projectType through dynamic binding. If any step of
        /// that path is missing in the payload, the access throws at run time instead of returning
        /// null.
        /// </summary>
        private async Task<string> GetProjectType(HttpClient client, string hubId, string projectId)
        {
            var response = await HttpRequestPolicy.ExecuteAsync(async () => await client.GetAsync(String.Format(projectUri, hubId,projectId)).ConfigureAwait(false)).ConfigureAwait(false);

            response.EnsureSuccessStatusCode();

            dynamic projectPayload = JsonConvert.DeserializeObject(
                    await response.Content.ReadAsStringAsync().ConfigureAwait(false));

            return projectPayload.data.attributes.extension.data.projectType;
        }

        /// <summary>
        /// Works only for folders that are already on the server. It reads the hub id, project id
        /// and item id as three separate property queries and returns them as Item1, Item2 and
        /// Item3. A missing property becomes "", while a path that is not a server folder, or a
        /// failure, gives null.
        /// </summary>
        private Tuple<string,string,string> GetFolderHubProjectAndUrn(string filePath)
        {
            string hubId = string.Empty;
            string projId = string.Empty;
            string itemId = string.Empty;
            using (DesktopConnectorApiWrapper wrapper = this.getDesktopConnectorWrapper())
            {
                try
                {
                    var fileItem = this.GetFileItemByPath(wrapper, filePath, true);
                    if (fileItem != null && fileItem.IsOnServer && fileItem.IsFolder)
                    {
                        var itemIdProperty = wrapper.GetProperties(new ItemId[] { fileItem.Item.Id }, new string[] { "ForgeHubId" }).FirstOrDefault();
                        hubId = itemIdProperty != null ? (string)itemIdProperty.Value : string.Empty;

                        var projIdProperty = wrapper.GetProperties(new ItemId[] { fileItem.Item.Id }, new string[] { "ForgeProjectId" }).FirstOrDefault();
                        projId = projIdProperty != null ? (string)projIdProperty.Value : string.Empty;

                        var urnProperty = wrapper.GetProperties(new ItemId[] { fileItem.Item.Id }, new string[] { "ForgeItemId" }).FirstOrDefault();
                        itemId = urnProperty != null ? (string)urnProperty.Value : string.Empty;

                        return new Tuple<string,string,string>(hubId,projId, itemId);
                    }
                }
                catch (Exception ex)
                {
                    LogError(ex.Message);
                }
            }

            return null;
        }

        /// <summary>
        /// Merges the actions granted to this user directly, to the active Everyone group, and,
        /// when user details were fetched, to the user's company and each of the user's roles,
        /// counting both direct and inherited actions. The merged set is then turned into flags.
        /// PUBLISH alone also grants View, Edit and LockFile.
        /// </summary>
        private AccessPermissions EvalutePermissions(FolderPermissionResponse[] folderPermissions, FolderPermissionResponse userFolderPermission, FolderPermissionResponse everyonePermission, UserResponse user)
        {
            AccessPermissions permissions = AccessPermissions.None;

            HashSet<string> actions = new HashSet<string>();

            if (userFolderPermission != null)
            {
                actions.UnionWith(userFolderPermission.actions.Concat(userFolderPermission.inheritActions));
            }
            if (everyonePermission != null)
            {
                actions.UnionWith(everyonePermission.actions.Concat(everyonePermission.inheritActions));
            }

            //check user's role or company permissions
            if (user != null)
            {
                // Only the first entry for the user's company is used, and the same holds for each
                // role id below.
                var companyPermission = folderPermissions.FirstOrDefault(p => p.subjectType == "COMPANY" && p.subjectId == user.companyId);
                if (companyPermission != null)
                {
                    actions.UnionWith(companyPermission.actions.Concat(companyPermission.inheritActions));
                }
                foreach (var rid in user.roleIds)
                {
                    var rolePermission = folderPermissions.FirstOrDefault(p => p.subjectType == "ROLE" && p.subjectId == rid);
                    if (rolePermission != null)
                    {
                        actions.UnionWith(rolePermission.actions.Concat(rolePermission.inheritActions));
                    }
                }
            }

            if (actions.Contains("VIEW"))
            {
                permissions |= AccessPermissions.View;
            }
            if (actions.Contains("EDIT"))
            {
                permissions |= AccessPermissions.Edit;
            }
            if (actions.Contains("PUBLISH"))
            {
                permissions |= AccessPermissions.View | AccessPermissions.Edit | AccessPermissions.LockFile;
            }
            if (actions.Contains("CONTROL"))
            {
                permissions |= AccessPermissions.Control;
            }
            if (actions.Contains("DOWNLOAD"))
            {
                permissions |= AccessPermissions.Download;
            }
            if (actions.Contains("COLLABORATE"))
            {
                permissions |= AccessPermissions.Collaborate;
            }
            // Admin access comes only from the user's own entry; company, role or group entries
            // never grant it.
            if (userFolderPermission?.userType == "PROJECT_ADMIN")
            {
                permissions |= AccessPermissions.AdminAccess;
            }

            return permissions;
        }

        /// <summary>
        /// Any failure on the way gives AccessPermissions.None: a folder that is not on the server,
        /// a token handler that does not succeed, an HTTP error, or a parse error. Nothing is
        /// logged.
        /// </summary>
        private async Task<AccessPermissions> GetPermissionsDirect(string filePath)
        {
            try
            {
                string projId = string.Empty;
                string itemId = string.Empty;
                if (this.GetFolderHubProjectAndUrn(filePath) is var data && data != null)
                {
                    projId=data.Item2;
                    itemId=data.Item3;
                }
                else
                {
                    return AccessPermissions.None;
                }
                UserResponse user = null;
                try {
                    AuthTokenRequiredEventArgs ed = new AuthTokenRequiredEventArgs();
                    OnTokenRequired(ed);
                    if (ed.Success)
                    {
                        using (var client = new HttpClient())
                        {
                            var base_address = ed.IsStagingServer ? stgBase : prdBase;
                            client.BaseAddress = new Uri(base_address);
                            client.DefaultRequestHeaders.Authorization = new AuthenticationHeaderValue("Bearer", ed.Token);

                            var folderPermissions = await GetFolderPermissions(client, projId, itemId).ConfigureAwait(false);
                            if (folderPermissions == null)
                            {
                                return AccessPermissions.None;
                            }

                            // Finds the user's own entry by the user id that the token handler
                            // supplied, and accepts it only while its status is ACTIVE.
                            var userFolderPermission = folderPermissions.FirstOrDefault(p => p.autodeskId == ed.UserId && p.subjectStatus == "ACTIVE");
                            var everyonePermission = folderPermissions.FirstOrDefault(p => p.subjectType == "GROUP" && p.name == "Everyone" && p.subjectStatus == "ACTIVE");

                            // The user record costs an extra request, so it is fetched only when
                            // some active company or role entry exists that could match it.
                            user = null;
                            //query user only if needed
                            if (folderPermissions.Any(p=>((p.subjectType == "COMPANY" || p.subjectType == "ROLE") && p.subjectStatus == "ACTIVE")))
                            {
                                user = await GetUser(client, projId, ed.UserId).ConfigureAwait(false);
                            }
                            return EvalutePermissions(folderPermissions, userFolderPermission, everyonePermission, user);
                        }
                    }

                }
                catch (HttpRequestException)
                {
                }
                catch (System.Exception)
                {
                }
            }
            catch (System.Exception)
            {
            }

            return AccessPermissions.None;
        }

        private readonly Random rand = new Random();

        /// <summary>
        /// Returns true if the folder has at least one PUBLISH holder who is not a project admin,
        /// false if it has none, and null when that cannot be told. Null covers a folder that is
        /// not on the server, a token failure, a request failure, or a PUBLISH entry whose subject
        /// type is not one of the four known types. Direct users and the Everyone group answer at
        /// once, while companies and roles need user-count queries.
        /// </summary>
        public bool? HasNonAdminWriters(string folderPath)
        {
            try
            {
                string projId;
                string itemId;
                if (this.GetFolderHubProjectAndUrn(folderPath) is var data && data != null)
                {
                    projId = data.Item2;
                    itemId = data.Item3;
                }
                else
                {
                    return null;
                }

                try
                {
                    AuthTokenRequiredEventArgs ed = new AuthTokenRequiredEventArgs();
                    OnTokenRequired(ed);
                    if (ed.Success)
                    {
                        using (var client = new HttpClient())
                        {
                            var base_address = ed.IsStagingServer ? stgBase : prdBase;
                            client.BaseAddress = new Uri(base_address);
                            client.DefaultRequestHeaders.Authorization = new AuthenticationHeaderValue("Bearer", ed.Token);

                            // Blocks on the async call. A failed request surfaces as an exception
                            // that is swallowed below, and the method returns null.
                            var folderPermissions = GetFolderPermissions(client, projId, itemId).Result;
                            if (folderPermissions == null)
                            {
                                return null;
                            }

                            var companies = new List<string>();
                            var roles = new List<string>();
                            foreach (var p in folderPermissions)
                            {
                                // Only PUBLISH counts as write access here, whether granted
                                // directly or inherited. Entries without it are ignored whatever
                                // their subject type.
                                if (p.actions.Contains("PUBLISH") || p.inheritActions.Contains("PUBLISH"))
                                {
                                    if (p.subjectType == "USER")
                                    {
                                        if (p.userType != "PROJECT_ADMIN")
                                            return true; //user has write access
                                    }
                                    else if (p.subjectType == "GROUP" && p.name == "Everyone")
                                    {
                                        return true;
                                    }
                                    else if (p.subjectType == "COMPANY")
                                    {
                                        companies.Add(p.subjectId);
                                    }
                                    else if (p.subjectType == "ROLE")
                                    {
                                        roles.Add(p.subjectId);
                                    }
                                    else
                                        return null; //unknown subject type, can't evaluate
                                }
                            }

                            // Compares the total matching users with the matching project admins.
                            // Different totals mean some matching user is not an admin. limit=1
                            // keeps each response small, since only the pagination total is read.
                            Func<string,bool> checkFilter = (filterString) =>
                            {
                                var allUsers = GetUsers(client, projId, filterString).Result;
                                var adminUsers = GetUsers(client, projId, filterString + "&filter[accessLevels]=projectAdmin").Result;
                                return (allUsers?.Pagination?.TotalResults != adminUsers?.Pagination?.TotalResults);
                            };

                            //Evaluate roles
                            if (roles.Count > 0)
                            {
                                // Joins every collected role id with commas into one filter, so
                                // roles ["r1","r2"] give "limit=1&filter[roleIds]=r1,r2" and a
                                // single pair of queries.
                                string roleString="";
                                foreach (var r in roles)
                                {
                                    if (roleString.Length > 0)
                                        roleString += ",";
                                    roleString += r;
                                }
                                var filterString = "limit=1&filter[roleIds]=" + roleString;
                                if (checkFilter(filterString))
                                {
                                    return true; //has writers
                                }
                            }

                            //Evaluate companies
                            foreach (var c in companies)
                            {
                                var filterString = "limit=1&filter[companyId]=" + c;
                                if (checkFilter(filterString))
                                {
                                    return true; //has writers
                                }
                            }

                            return false; //no writers
                        }

                    }
                }
                catch (HttpRequestException)
                {
                }
                catch (System.Exception)
                {
                }
            }
            catch (System.Exception)
            {
            }

            return null;
        }

        /// <summary>
        /// Reads the project's type from the project endpoint and maps "ACC" and "BIM360" to the
        /// enum. Any other value, a folder that is not on the server, a token failure, or an
        /// exception gives None. Exceptions thrown through .Result arrive wrapped and are logged by
        /// the outer catch.
        /// </summary>
        public ProjectType ProjectType(string folderPath)
        {
            try
            {
                string hubId = string.Empty;
                string projId = string.Empty;
                if (this.GetFolderHubProjectAndUrn(folderPath) is var data && data != null)
                {
                    hubId = data.Item1;
                    projId = data.Item2;
                }
                else
                {
                    return DesktopConnectorInterop.ProjectType.None;
                }

                try
                {
                    AuthTokenRequiredEventArgs args = new AuthTokenRequiredEventArgs();
                    OnTokenRequired(args);
                    if (args.Success)
                    {
                        using (var client = new HttpClient())
                        {
                            var base_address = args.IsStagingServer ? stgBase : prdBase;
                            client.BaseAddress = new Uri(base_address);
                            client.DefaultRequestHeaders.Authorization = new AuthenticationHeaderValue("Bearer", args.Token);

                            var ret = GetProjectType(client, hubId, projId).Result;

                            switch(ret)
                            {
                                case "ACC":
                                    return DesktopConnectorInterop.ProjectType.ACC;
                                case "BIM360":
                                    return DesktopConnectorInterop.ProjectType.BIM360;
                                default:
                                    return DesktopConnectorInterop.ProjectType.None;
                            }
                        }
                    }
                }
                catch (HttpRequestException he)
                {
                    LogError(he.Message);
                }
            }
            catch (System.Exception ex)
            {
                LogError(ex.Message);
            }
            return DesktopConnectorInterop.ProjectType.None;
        }

        /// <summary>
        /// Blocks the caller until the async permission lookup finishes. The lookup catches its own
        /// exceptions, so this returns None rather than throwing.
        /// </summary>
        public virtual AccessPermissions GetPermissions(string filePath)
        {
            return this.GetPermissionsDirect(filePath).Result;
        }

        /// <summary>
        /// Takes the first segment of the drive-relative path. For example, "Hub\Project\file.dwg"
        /// gives "Hub". Split always returns at least one element, so an unknown path, whose
        /// relative path is "", yields "".
        /// </summary>
        public string GetHubName(string filePath)
        {
            var relativePath = this.GetRelativePath(filePath);
            var hubName = relativePath.Split(Path.DirectorySeparatorChar);
            if (hubName.Length >= 1)
            {
                return hubName[0];
            }
            return "";
        }

        /// <summary>
        /// Takes the second segment of the relative path, so "Hub\Project\file.dwg" gives
        /// "Project". A path with only one segment gives "".
        /// </summary>
        public string GetProjectName(string filePath)
        {
            var relativePath = this.GetRelativePath(filePath);
            var projName = relativePath.Split(Path.DirectorySeparatorChar);
            if (projName.Length >= 2)
            {
                return projName[1];
            }
            return "";
        }

        /// <summary>
        /// Inverse of GetRelativePath for a named drive type: finds the item by drive id and
        /// relative path, with offline lookup allowed, and returns its local workspace path, or ""
        /// if it is not found.
        /// </summary>
        public string GetWorkspaceItemPath(string driveDescription, string relativeFilePath)
        {
            using (DesktopConnectorApiWrapper wrapper = this.getDesktopConnectorWrapper())
            {
                string filePath = string.Empty;
                try
                {
                    DriveType driveType = driveDescription.Desc2DriveType();
                    Drive drive = wrapper.GetDrive(driveType);
                    if (drive != null)
                    {
                        var fileItem = this.GetFileItemByRelativePath(wrapper, drive.Id, relativeFilePath, true);
                        if (fileItem != null)
                            filePath = fileItem.WorkspacePath;
                    }
                }
                catch (Exception e)
                {
                    LogError(e.Message);
                }
                return filePath;
            }
        }

        /// <summary>
        /// Uses the static path lookup, so it works for any drive the path falls under, not only
        /// this instance's drive. It returns the drive's raw type description.
        /// </summary>
        public string GetDriveDescription(string filePath)
        {
            var drive = GetDriveByLocalPath(filePath);
            if (drive != null && drive.Drive != null)
            {
                return drive.Drive.DriveType;
            }
            return "";
        }

        /// <summary>
        /// "" means the path did not resolve. The protected overload adds "unknown" for items not
        /// on the server, and "" when the source id property is missing.
        /// </summary>
        public string GetItemId(string filePath)
        {
            using (DesktopConnectorApiWrapper wrapper = this.getDesktopConnectorWrapper())
            {
                string itemId = string.Empty;
                try
                {
                    var fileItem = this.GetFileItemByPath(wrapper, filePath, true);
                    if (fileItem != null)
                        itemId = GetItemId(wrapper, fileItem);
                }
                catch (Exception e)
                {
                    LogError(e.Message);
                }
                return itemId;
            }
        }

        /// <summary>
        /// Standard Base64 of the UTF-8 bytes with trailing '=' padding removed. For example, "ab"
        /// encodes to "YWI=" and is returned as "YWI".
        /// </summary>
        protected string Base64Encode(string plainText)
        {
            var plainTextBytes = System.Text.Encoding.UTF8.GetBytes(plainText);
            return System.Convert.ToBase64String(plainTextBytes).TrimEnd('=');
        }

        /// <summary>
        /// For items on the server, returns the SourceObjectId property in padding-free Base64, or
        /// "" if the property is missing. It returns "unknown" for local-only items, and also when
        /// the property query throws.
        /// </summary>
        protected virtual string GetItemId(DesktopConnectorApiWrapper wrapper, FileItem item)
        {
            string itemId = "unknown";
            try
            {
                if (item.IsOnServer)
                {
                        var sourceObjId = wrapper.GetProperties(new ItemId[] { item.Item.Id }, new string[] { "SourceObjectId" })
                            .FirstOrDefault();
                        if (sourceObjId != null)
                        {
                            return Base64Encode((string)sourceObjId.Value);
                        }
                        return string.Empty;
                }
            }
            catch (Exception) { }
            return itemId;
        }

        /// <summary>
        /// Same shape as the item id overload, but the version id property is returned unencoded
        /// and the query passes false as its extra argument.
        /// </summary>
        protected virtual string GetItemVersionId(DesktopConnectorApiWrapper wrapper, FileItem fileItem)
        {
            string itemVersionId = "unknown";
            try
            {
                if (fileItem.IsOnServer)
                {
                    var sourceObjectVersionId = wrapper.GetProperties(new ItemId[] { fileItem.Item.Id }, new string[] { "SourceObjectVersionId" }, false)
                        .FirstOrDefault();
                    if (sourceObjectVersionId != null)
                    {
                        return (string)sourceObjectVersionId.Value;
                    }
                    return string.Empty;
                }
            }
            catch (Exception) { }
            return itemVersionId;
        }

        /// <summary>
        /// Folders have no version, so they give "", as does a path that does not resolve. Files
        /// not yet on the server give "unknown".
        /// </summary>
        public string GetItemVersionId(string filePath)
        {
            using (DesktopConnectorApiWrapper wrapper = this.getDesktopConnectorWrapper())
            {
                string itemVersionId = string.Empty;
                try
                {
                    var fileItem = this.GetFileItemByPath(wrapper, filePath, true);
                    if (fileItem != null && !fileItem.IsFolder)
                        itemVersionId = GetItemVersionId(wrapper, fileItem);
                }
                catch (Exception e)
                {
                    LogError(e.Message);
                }
                return itemVersionId;
            }
        }
    }
}
