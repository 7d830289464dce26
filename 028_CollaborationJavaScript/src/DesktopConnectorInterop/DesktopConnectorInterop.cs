/*
 * Wraps one Desktop Connector service object so callers can reach drives, property definitions,
 * folder contents, lock state, item lookups, sync, locking, commands and file operations through
 * one class. Every service call except setting the alternate process name goes through WrapApiCall
 * or WrapApiCallWithReturn. These helpers first check internet connectivity (optional for some
 * reads) and then turn connector and API exceptions into DesktopConnectorException with a
 * ReturnCode. Drives and property definitions looked up by DriveType are cached for the wrapper's
 * lifetime. String ids carrying the dc-urn: prefix are decoded into relative paths and resolved to
 * items on a drive. The file also declares plain data classes, several mapped to JSON names
 * through Newtonsoft attributes.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using Newtonsoft.Json;
using Autodesk.DesktopConnector.API;
using AcBrx = Autodesk.AutoCAD.Runtime;




/*
 * Code used to support interoperability between Desktop Connector API 
 * and Autodesk AutoCAD Objectizer products.
 * 
 */



namespace DesktopConnectorInterop
{
    /// <summary>
    /// Owns one DesktopConnectorService from construction until Dispose. Its members are virtual,
    /// so a subclass can replace single calls, and the two protected caches are filled lazily, one
    /// drive type at a time.
    /// </summary>
    public class DesktopConnectorApiWrapper : IDisposable
    {
        /// <summary>
        /// Makes Dispose idempotent: a second call, or the finalizer after an explicit Dispose,
        /// does nothing.
        /// </summary>
        private bool disposed = false;
        private readonly DesktopConnectorService service;
        /// <summary>
        /// Marks ids that ConvertIdToPath can decode; any id without this exact, case-sensitive
        /// prefix maps to an empty path.
        /// </summary>
        private const string ID_PREFIX = "dc-urn:";

        /// <summary>
        /// Only drives that were actually found are stored, so a drive type with no match is looked
        /// up again on every GetDrive call.
        /// </summary>
        protected readonly Dictionary<DriveType, Drive> _drives = new Dictionary<DriveType, Drive>();

        /// <summary>
        /// Filled only when the drive for that type exists; the definitions are copied into a List
        /// so the service is asked once per drive type.
        /// </summary>
        protected readonly Dictionary<DriveType, List<PropertyDefinition>> _propertyDefs = new Dictionary<DriveType, List<PropertyDefinition>>();

        public DesktopConnectorApiWrapper()
        {
            // Created outside the wrapper helpers, so an exception from this constructor reaches
            // the caller unchanged rather than as a DesktopConnectorException.
            this.service = new DesktopConnectorService();
        }

     
        public void Dispose()
        {
            Dispose(true);
            // The service has already been released, so the finalizer has nothing left to do and
            // is skipped.
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// When called from the finalizer, disposing is false and the service is left alone,
        /// because another finalizable object may already have been finalized.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (!disposed)
            {
                if (disposing)
                {
                    service.Dispose();
                }
                disposed = true;
            }
        }

        ~DesktopConnectorApiWrapper()
        {
            Dispose(false);
        }

       
        /// <summary>
        /// Static, so it needs no wrapper instance or service object; the connectivity check still
        /// applies.
        /// </summary>
        public static IDictionary<string, bool> AreFilesInWorkspace(IEnumerable<string> filePaths)
        {
            return WrapApiCallWithReturn(() => DesktopConnectorService.AreFilesInWorkspace(filePaths), true);
        }

    
#pragma warning disable CS0108
        public virtual DesktopConnectorWebServiceInfo GetWebServiceInfo()
#pragma warning restore CS0108
        {
            return WrapApiCallWithReturn(() => service.GetWebServiceInfo(), true);
        }

       
        /// <summary>
        /// Assigned directly with no wrapper, so there is no connectivity check and no exception
        /// translation here.
        /// </summary>
        public virtual void setAlternateProcessName(string alternateProcessName)
        {
            service.AlternateProcessName = alternateProcessName;
        }

       
        /// <summary>
        /// Finds the drive whose DriveType string equals the enum's description, taking the first
        /// match, and returns null when none matches.
        /// </summary>
        public virtual Drive GetDrive(DriveType driveType)
        {
            if (!_drives.ContainsKey(driveType))
            {
                // A cache miss costs a connectivity check and a full drive list fetch from the
                // service.
                var drive = GetDrives().FirstOrDefault(s => s.DriveType == driveType.GetDescription());

                if (drive != null)
                {
                    _drives[driveType] = drive;
                }
            }

            return !_drives.ContainsKey(driveType) ? null : _drives[driveType];
        }

       
        /// <summary>
        /// May first fetch drives through GetDrive, then fetches and caches the definitions. It
        /// returns null when the drive is missing. The cached List instance itself is returned, so
        /// changes a caller makes to it show up in later calls.
        /// </summary>
        public virtual List<PropertyDefinition> GetPropertyDefinitions(DriveType driveType)
        {
            if (!_propertyDefs.ContainsKey(driveType))
            {
                var drive = GetDrive(driveType);

                if (drive != null)
                {
                    _propertyDefs[driveType] = GetPropertyDefinitions(drive.Id).ToList();
                }
            }

            return !_propertyDefs.ContainsKey(driveType) ? null : _propertyDefs[driveType];
        }

        
#pragma warning disable CS0108
        /// <summary>
        /// Runs discovery and then fetches drives. An empty drive list is treated as the user
        /// lacking entitlement, while a null list passes without error.
        /// </summary>
        public virtual void GetAvailability()
#pragma warning restore CS0108
        {
            WrapApiCall(() =>
            {
                service.Discover();

                var drives = service.GetDrives();

                if (drives != null && drives.Count() == 0)
                {
                    // WrapApiCall's DesktopConnectorException catch rethrows this as is, so the
                    // UserNotEntitled code reaches the caller.
                    throw new DesktopConnectorException(CollaborationUtils.ReturnCode.UserNotEntitled);
                }
            });
        }

       
#pragma warning disable CS0108
        public virtual IEnumerable<Drive> GetDrives()
#pragma warning restore CS0108
        {
            return WrapApiCallWithReturn(() => service.GetDrives(), true);
        }

       
#pragma warning disable CS0108
        public virtual IEnumerable<PropertyDefinition> GetPropertyDefinitions(Guid driveId)
#pragma warning restore CS0108
        {
            return WrapApiCallWithReturn(() => service.GetPropertyDefinitions(driveId), true);
        }

     
#pragma warning disable CS0108
        public virtual IEnumerable<Item> GetFolderContents(ItemId parentFolderId)
#pragma warning restore CS0108
        {
            return WrapApiCallWithReturn(() => service.GetFolderContents(parentFolderId), true);
        }

       
#pragma warning disable CS0108
        /// <summary>
        /// UrnIdToItem throws ResourceNotFound when the path resolves to nothing, so an unknown id
        /// surfaces as an exception. The empty list is returned only if the lookup yields a null
        /// item.
        /// </summary>
        public virtual IEnumerable<Item> GetFolderContents(Guid driveId, string parentFolderId)
#pragma warning restore CS0108
        {
            var folder = UrnIdToItem(driveId, parentFolderId);

            return folder == null ? new List<Item>() : GetFolderContents(folder.Id);
        }

       
#pragma warning disable CS0108
        public virtual IEnumerable<Item> GetChildFolders(ItemId parentFolderId)
#pragma warning restore CS0108
         {
            return WrapApiCallWithReturn(() => service.GetChildFolders(parentFolderId), true);
        }

      
#pragma warning disable CS0108
        public virtual IEnumerable<Item> GetChildFolders(Guid driveId, string parentFolderId)
#pragma warning restore CS0108
        {
            var folder = UrnIdToItem(driveId, parentFolderId);

            return folder == null ? new List<Item>() : GetChildFolders(folder.Id);
        }

       
#pragma warning disable CS0108
        /// <summary>
        /// Wraps the id in a one-element array and returns null unless the service returns exactly
        /// one status.
        /// </summary>
        public virtual LockStatus GetLockStatus(ItemId itemId)
#pragma warning restore CS0108
        {
            var status = GetLockStatus(new[] { itemId });

            return status == null || status.Count() != 1 ? null : status.First();
        }


        /// <summary>
        /// An empty input returns at once, without a connectivity check or a service call.
        /// </summary>
        public virtual IEnumerable<LockStatus> GetLockStatus(IEnumerable<ItemId> itemIds)
        {
            if (itemIds.Count() == 0)
            {
                return new List<LockStatus>();
            }

            var results = WrapApiCallWithReturn(() => service.GetLockStatus(itemIds), true);

            return results.Status;
        }


        /// <summary>
        /// Decodes each urn id to a path, resolves the paths to items, then asks lock status for
        /// whatever items the lookup returned.
        /// </summary>
        public virtual IEnumerable<LockStatus> GetLockStatus(Guid driveId, IEnumerable<string> urnIds)
        {
            if (urnIds.Count() == 0)
            {
                return new List<LockStatus>();
            }

            var items = UrnIdsToItems(driveId, urnIds);

            return GetLockStatus(items.Select(s => s.Id));
        }

       
#pragma warning disable CS0108
        /// <summary>
        /// If either the item list or the definition list is empty, no call is made. Passing
        /// allowOffline as true skips the connectivity check.
        /// </summary>
        public virtual IEnumerable<PropertyValue> GetProperties(IEnumerable<ItemId> itemIds, IEnumerable<string> propertyDefinitionIds, bool allowOffline = false)
#pragma warning restore CS0108
        {
            if (itemIds.Count() == 0 || propertyDefinitionIds.Count() == 0)
            {
                return new List<PropertyValue>();
            }

            var results = WrapApiCallWithReturn(() => service.GetProperties(itemIds, propertyDefinitionIds), !allowOffline);

            return results.Values;
        }

     
#pragma warning disable CS0108
        /// <summary>
        /// Resolves a single urn id and throws ResourceNotFound with the decoded path in the
        /// message when the drive returns no item.
        /// </summary>
        protected virtual Item UrnIdToItem(Guid driveId, string urnId)
#pragma warning restore CS0108
        {
            // Runs outside the wrapper, so malformed Base64 surfaces as the raw decoding
            // exception. An id without the prefix is looked up as an empty path.
            var relativePath = ConvertIdToPath(urnId);

            var results = WrapApiCallWithReturn(() => service.GetItemsByRelativePaths(driveId, new[] { relativePath}), true);

            if (results.Count() == 0)
            {
                var msg = string.Format("The current path \"{0}\" doesn't exist.", relativePath);

                throw new DesktopConnectorException(CollaborationUtils.ReturnCode.ResourceNotFound, msg);
            }

            return results.First();
        }

       
#pragma warning disable CS0108
        /// <summary>
        /// Batch form of UrnIdToItem that does not throw for missing paths; it returns whatever
        /// items the service finds.
        /// </summary>
        public virtual IEnumerable<Item> UrnIdsToItems(Guid driveId, IEnumerable<string> urnIds)
#pragma warning restore CS0108
        {
            if (urnIds.Count() == 0)
            {
                return new List<Item>();
            }

            // ConvertAll keeps the input order, so the paths sent match the order of the ids.
            var relativePaths = urnIds.ToList().ConvertAll(ConvertIdToPath);

            return WrapApiCallWithReturn(() => service.GetItemsByRelativePaths(driveId, relativePaths.ToList()), true);
        }


        /// <summary>
        /// Failed lookups become empty strings instead of being dropped, so each service result
        /// still yields one entry.
        /// </summary>
        public virtual IEnumerable<string> ItemIdsToPermanentIds(IEnumerable<ItemId> itemIds)
        {
            if (itemIds.Count() == 0)
            {
                return new List<string>();
            }

            return WrapApiCallWithReturn(() => service.GetPermanentIds(itemIds), true)
                .Select(s => s.Result == Result.Ok ? s.PermanentId : string.Empty);
        }


        /// <summary>
        /// Two round trips, each with its own connectivity check: item ids become permanent ids,
        /// which are looked up again to read relative paths. An id that failed the first step is
        /// passed on as an empty string, and a failure in either step gives an empty path.
        /// </summary>
        public virtual IEnumerable<string> ItemIdsToRelativePaths(IEnumerable<ItemId> itemIds)
        {
            if (itemIds.Count() == 0)
            {
                return new List<string>();
            }

            var permanentIds = ItemIdsToPermanentIds(itemIds);

            return WrapApiCallWithReturn(() => service.GetItemsByPermanentIds(permanentIds), true)
                .Select(s => s.Result == Result.Ok ? s.Item.RelativePath : string.Empty);
        }

       
#pragma warning disable CS0108
        /// <summary>
        /// allowOffline is inverted into checkOnline, so the default false keeps the connectivity
        /// check.
        /// </summary>
        public virtual IEnumerable<WorkspacePathToItemResult> GetItemsByWorkspacePaths(IEnumerable<string> fullPathToWorkspaceItems, bool allowOffline = false)
#pragma warning restore CS0108
        {
            return WrapApiCallWithReturn(() => service.GetItemsByWorkspacePaths(fullPathToWorkspaceItems), !allowOffline);
        }

       
#pragma warning disable CS0108
        public virtual IEnumerable<Item> GetItemsByRelativePaths(Guid driveId, IEnumerable<string> relativePathToWorkspaceItems, bool allowOffline = false)
#pragma warning restore CS0108
        {
            return WrapApiCallWithReturn(() => service.GetItemsByRelativePaths(driveId, relativePathToWorkspaceItems), !allowOffline);
        }

       
#pragma warning disable CS0108
        public virtual IEnumerable<ForgeIdToItemResult> GetItemsByForgeId(Guid driveId, IEnumerable<ForgeId> forgeIds, bool allowOffline = false)
#pragma warning restore CS0108
        {
            return WrapApiCallWithReturn(() => service.GetItemsByForgeId(driveId, forgeIds), !allowOffline);
        }

       
#pragma warning disable CS0108
        /// <summary>
        /// All or nothing: if any path fails to resolve, it returns false and queues nothing. For
        /// example, with three files where one does not resolve, it returns false and none are
        /// marked.
        /// </summary>
        public virtual bool SyncOnNextOpen(IEnumerable<string> filenames)
#pragma warning restore CS0108
        {
            var items = WrapApiCallWithReturn(() => service.GetItemsByWorkspacePaths(filenames), true);

            if (items.Any(a => a.Result != Result.Ok || a.Item == null))
            {
                return false;
            }

            WrapApiCall(() =>
                service.SyncOnNextOpen(items.Select(s => s.Item.Id)));

            return true;
        }

        
#pragma warning disable CS0108
        public virtual void QueueSyncAndSetLockStatus(ItemId targetItem, bool shouldBeLocked)
#pragma warning restore CS0108
        {
            WrapApiCall(() => service.QueueSyncAndSetLockStatus(targetItem, shouldBeLocked));
        }

      
#pragma warning disable CS0108
        public virtual void FileClosedWithinRunningProcess(string fullPathOfClosedFile)
#pragma warning restore CS0108
        {
            // The current process id lets the connector tell which process closed the file.
            var processId = System.Diagnostics.Process.GetCurrentProcess().Id;

            WrapApiCall(() => service.FileClosedWithinRunningProcess(processId, fullPathOfClosedFile));
        }

       
#pragma warning disable CS0108
        /// <summary>
        /// Any lock result other than Ok collapses to false. Use UnlockFile's full response when
        /// the reason matters.
        /// </summary>
        public virtual bool LockFile(ItemId itemId)
#pragma warning restore CS0108
        {
            var results = WrapApiCallWithReturn(() => service.LockFile(itemId), true);

            return results.Result == LockResult.Ok;
        }

        
#pragma warning disable CS0108
        public virtual LockResponse UnlockFile(ItemId itemId)
#pragma warning restore CS0108
        {
            var results = WrapApiCallWithReturn(() => service.UnlockFile(itemId), true);

            return results;
        }

        
#pragma warning disable CS0108
        /// <summary>
        /// Looks up the commands offered for the context and matches the enum description against
        /// their ids without regard to case. If no command matches, nothing runs and the method
        /// still returns true.
        /// </summary>
        public virtual bool ExecuteCommand(CommandContext commandContext, CommandId commandId)
#pragma warning restore CS0108
        {
            var success = true;

            var command = WrapApiCallWithReturn(() => service.GetCommands(commandContext), true).FirstOrDefault(m =>
                string.Equals(commandId.GetDescription(), m.Id, StringComparison.OrdinalIgnoreCase));

            if (command != null)
            {
                success = WrapApiCallWithReturn(() => service.ExecuteCommand(command, commandContext), true).IsSuccess;
            }

            return success;
        }

        
#pragma warning disable CS0108
        /// <summary>
        /// Returns null when the service gives no item; otherwise it returns the FileItem built
        /// from it.
        /// </summary>
        public virtual FileItem GetOrCreateFolder(ItemId parentFolderId, string relativePath)
#pragma warning restore CS0108
        {
            var item = WrapApiCallWithReturn(() => service.GetOrCreateFolder(parentFolderId, relativePath), true);

            var folder = new FileItem(item);

            return item == null ? null : folder;
        }

      
#pragma warning disable CS0108
        /// <summary>
        /// Deletes a single item through the batch call and reports only the overall IsSuccess.
        /// </summary>
        public virtual bool DeleteItem(ItemId itemId)
#pragma warning restore CS0108
        {
            return WrapApiCallWithReturn(() => service.DeleteItems(new[] { itemId }), true).IsSuccess;
        }

       
#pragma warning disable CS0108
        /// <summary>
        /// Despite the plural parameter name, this adds exactly one file path, wrapped in a
        /// one-element array.
        /// </summary>
        public virtual bool AddFile(ItemId parentFolderId, string fullPathsOfFilesToAdd)
#pragma warning restore CS0108
        {
            return WrapApiCallWithReturn(() => service.AddFiles(parentFolderId, new[] { fullPathsOfFilesToAdd }), true).IsSuccess;
        }

      
#pragma warning disable CS0108
        public virtual bool SyncFiles(IEnumerable<ItemId> itemIds)
#pragma warning restore CS0108
        {
            return WrapApiCallWithReturn(() => service.SyncFiles(itemIds), true).IsSuccess;
        }

   

        /// <summary>
        /// Expects ID_PREFIX followed by the Base64 of a UTF-8 relative path. For example, the
        /// prefix plus Zm9v decodes to foo. A null id throws on StartsWith, and invalid Base64
        /// throws FormatException.
        /// </summary>
        protected virtual string ConvertIdToPath(string id)
        {

            if (!id.StartsWith(ID_PREFIX, StringComparison.Ordinal))
            {
                return string.Empty;
            }

            var path = Convert.FromBase64String(id.Substring(ID_PREFIX.Length));

            return Encoding.UTF8.GetString(path);
        }


        /// <summary>
        /// Always checks connectivity before the call. The specific connector exceptions are caught
        /// before the general ApiException and Exception clauses, so each one gets its own
        /// ReturnCode.
        /// </summary>
        protected static void WrapApiCall(Action function)
        {
            try
            {
                if (!CollaborationUtils.PInvoke.IsConnectedToInternet())
                {
                    throw new DesktopConnectorException(CollaborationUtils.ReturnCode.NoInternetConnectionError);
                }

                function();
            }
            catch (DesktopConnectorNotInstalledException)
            {
                throw new DesktopConnectorException(CollaborationUtils.ReturnCode.DesktopConnectorNotInstalledError);
            }
            catch (DesktopConnectorNotRunningException)
            {
                throw new DesktopConnectorException(CollaborationUtils.ReturnCode.DesktopConnectorNotRunningError);
            }
            catch (DesktopConnectorForcedUpdateException)
            {
                throw new DesktopConnectorException(CollaborationUtils.ReturnCode.DesktopConnectorForcedUpdateError);
            }
            catch (DesktopConnectorRequiresUpdateException)
            {
                throw new DesktopConnectorException(CollaborationUtils.ReturnCode.DesktopConnectorRequiresUpdateError);
            }
            catch (DesktopConnectorApiRequiresUpdateException)
            {
                throw new DesktopConnectorException(CollaborationUtils.ReturnCode.DesktopConnectorApiRequiresUpdateError);
            }
            catch (DesktopConnectorException)
            {
                // Passes DesktopConnectorException through untouched, including the no-internet
                // error raised above and any already translated by nested wrapper calls.
                throw;
            }
            catch (ApiException e)
            {
                // Keeps the original API exception as the inner exception under the generic API
                // error code.
                throw new DesktopConnectorException(CollaborationUtils.ReturnCode.DesktopConnectorApiError, e);
            }
            catch (Exception e)
            {
                // Anything unexpected becomes InternalError, with the original exception attached.
                throw new DesktopConnectorException(CollaborationUtils.ReturnCode.InternalError, e);
            }
        }

 
        /// <summary>
        /// Same translation as WrapApiCall, but the connectivity check can be turned off through
        /// checkOnline for calls that may run offline.
        /// </summary>
        protected static T WrapApiCallWithReturn<T>(Func<T> function, bool checkOnline = true)
        {
            try
            {
                if (checkOnline && !CollaborationUtils.PInvoke.IsConnectedToInternet())
                {
                    throw new DesktopConnectorException(CollaborationUtils.ReturnCode.NoInternetConnectionError);
                }

                return function();
            }
            catch (DesktopConnectorNotInstalledException)
            {
                throw new DesktopConnectorException(CollaborationUtils.ReturnCode.DesktopConnectorNotInstalledError);
            }
            catch (DesktopConnectorNotRunningException)
            {
                throw new DesktopConnectorException(CollaborationUtils.ReturnCode.DesktopConnectorNotRunningError);
            }
            catch (DesktopConnectorForcedUpdateException)
            {
                throw new DesktopConnectorException(CollaborationUtils.ReturnCode.DesktopConnectorForcedUpdateError);
            }
            catch (DesktopConnectorRequiresUpdateException)
            {
                throw new DesktopConnectorException(CollaborationUtils.ReturnCode.DesktopConnectorRequiresUpdateError);
            }
            catch (DesktopConnectorApiRequiresUpdateException)
            {
                throw new DesktopConnectorException(CollaborationUtils.ReturnCode.DesktopConnectorApiRequiresUpdateError);
            }
            catch (DesktopConnectorException e)
            {
                throw e;
            }
            catch (ApiException e)
            {
                throw new DesktopConnectorException(CollaborationUtils.ReturnCode.DesktopConnectorApiError, e);
            }
            catch (Exception e)
            {
                // Only the message of an unexpected exception is carried over here, whereas
                // WrapApiCall attaches the exception itself.
                throw new DesktopConnectorException(CollaborationUtils.ReturnCode.InternalError, e.Message);
            }
        }


        
    }



    /// <summary>
    /// Mutable event data carrying an auth token, a user id, a staging-server flag and a success
    /// flag between the code that raises the event and its handler.
    /// </summary>
    public class AuthTokenRequiredEventArgs : EventArgs
    {
        public bool IsStagingServer { get; set; }
        public string Token { get; set; }
        public string UserId { get; set; }
        public bool Success { get; set; }
    }

    /// <summary>
    /// Property names are already in the lowercase JSON form, so Newtonsoft maps them without
    /// attributes; actions and inheritActions hold permission action names as strings.
    /// </summary>
    public class FolderPermissionResponse
    {
        public string subjectId { get; set; }
        public string autodeskId { get; set; }
        public string name { get; set; }
        public string email { get; set; }
        public string userType { get; set; }
        public string subjectStatus { get; set; }
        public string subjectType { get; set; }
        public string[] actions { get; set; }
        public string[] inheritActions { get; set; }
    }

    /// <summary>
    /// JsonProperty with no name keeps the property name ProjectAdmin as the JSON key.
    /// </summary>
    public class UserAccessLevels
    {
        [JsonProperty]
        public bool ProjectAdmin { get; set; }
    }

    /// <summary>
    /// id, companyId and roleIds bind by name, while Email and AccessLevels are mapped to
    /// camel-case JSON keys through attributes.
    /// </summary>
    public class UserResponse
    {
        public string id { get; set; }
        public string companyId { get; set; }
        public string[] roleIds { get; set; }

        [JsonProperty("email")]
        public string Email { get; set; }

        [JsonProperty("accessLevels")]
        public UserAccessLevels AccessLevels { get; set; }
    }

    /// <summary>
    /// TotalResults reads the total result count from the JSON totalResults field.
    /// </summary>
    public class Pagination
    {
        [JsonProperty("totalResults")]
        public int TotalResults { get; set; }
    }

    /// <summary>
    /// Maps a paged users reply, with the JSON results array bound to Users and the paging block
    /// bound to Pagination.
    /// </summary>
    public class UsersResponse
    {
        [JsonProperty("pagination")]
        public Pagination Pagination { get; set; }
        
        [JsonProperty("results")]
        public UserResponse[] Users { get; set; }
    }
}
