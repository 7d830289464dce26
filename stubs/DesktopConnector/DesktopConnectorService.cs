// Replacement for the cloud-drive connector's SDK (its service), which no registry serves: one drive
// ("Autodesk Docs", of type BIMDocs) over a local folder that stands for it. The folder is named by the
// environment variable DESKTOP_CONNECTOR_DRIVE; its first level holds the accounts, the second their
// projects, and below them the projects' folders and files. The connector's own state is kept in the
// folder's ".connector" subfolder (left out of every listing), as plain text:
//   locks   one line per locked item: <relative path>\t<owner>\t<lock time, ISO 8601 UTC>
//   local   one line per item that is only local (not yet on the server)
//   sync    the connector's log of syncs and closes: <UTC time>\t<what>\t<relative path>
// An item locked by another user, or read-only, can't be deleted, renamed or moved (its permissions).
// The user is DESKTOP_CONNECTOR_USER, else the account's own name. Relative paths use '\' between names;
// the drive's folder is named as the host names its drawings, a Windows path (opened under MONO_IOMAP).
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;

namespace Autodesk.DesktopConnector.API
{
    /// <summary>
    /// Serves the connector's API from a local folder. Every call finds that folder again through
    /// Workspace, so any call can throw the not-installed or not-running exception. RelativePath
    /// and ItemAt map between full paths, '\'-separated relative paths and Item objects. An item's
    /// id is the drive id plus its relative path. The drive id is a byte fold of the lower-cased
    /// folder path, so one folder gives the same id on every run. Locks, local-only items and the
    /// log live in the .connector text files, and each change rewrites the locks or local file
    /// whole. Syncing takes an item out of "local", and each lock records the current User.
    /// </summary>
    public class DesktopConnectorService : IDisposable
    {
        internal const string DocsDriveType = "Autodesk.DataSourceType.BIMDocs";
        private static readonly string token = Guid.NewGuid().ToString("N");

        public string AlternateProcessName { get; set; }

        public void Dispose()
        {
        }

        /// <summary>The drive's folder; throws as the connector does when it is not installed or not running.</summary>
        private static string Workspace()
        {
            string folder = Environment.GetEnvironmentVariable("DESKTOP_CONNECTOR_DRIVE");
            if (string.IsNullOrEmpty(folder))
                throw new DesktopConnectorNotInstalledException();
            if (!Directory.Exists(folder))
                throw new DesktopConnectorNotRunningException();
            return Path.GetFullPath(folder).TrimEnd(Path.DirectorySeparatorChar);
        }

        private static Guid DriveId(string workspace)
        {
            byte[] b = new byte[16];
            byte[] name = System.Text.Encoding.UTF8.GetBytes(workspace.ToLowerInvariant());
            for (int i = 0; i < name.Length; i++)
                b[i % 16] = (byte)(b[i % 16] * 31 + name[i]);
            return new Guid(b);
        }

        private static string User => Environment.GetEnvironmentVariable("DESKTOP_CONNECTOR_USER") is string u && u.Length > 0 ? u : Environment.UserName;

        private static string StateFile(string name)
        {
            string dir = Path.Combine(Workspace(), ".connector");
            Directory.CreateDirectory(dir);
            return Path.Combine(dir, name);
        }

        private static List<string> ReadLines(string name) => File.Exists(StateFile(name)) ? File.ReadAllLines(StateFile(name)).Where(l => l.Length > 0).ToList() : new List<string>();

        private static void Log(string what, string relativePath) =>
            File.AppendAllText(StateFile("sync"), DateTime.UtcNow.ToString("o") + "\t" + what + "\t" + relativePath + Environment.NewLine);

        private static string FullPath(string relativePath) =>
            relativePath.Length == 0 ? Workspace() : Path.Combine(Workspace(), relativePath.Replace('\\', Path.DirectorySeparatorChar));

        /// <summary>The relative path of a full path inside the drive's folder, else null.</summary>
        private static string RelativePath(string fullPath)
        {
            string workspace = Workspace();
            string path = Path.GetFullPath(fullPath.Replace('\\', Path.DirectorySeparatorChar)).TrimEnd(Path.DirectorySeparatorChar);
            if (string.Equals(path, workspace, StringComparison.OrdinalIgnoreCase))
                return "";
            if (!path.StartsWith(workspace + Path.DirectorySeparatorChar, StringComparison.OrdinalIgnoreCase))
                return null;
            return path.Substring(workspace.Length + 1).Replace(Path.DirectorySeparatorChar, '\\');
        }

        /// <summary>The item at the relative path, or null when nothing is there (or it is the connector's own state).</summary>
        private static Item ItemAt(string relativePath)
        {
            if (relativePath == null || relativePath.Split('\\')[0] == ".connector")
                return null;
            string full = FullPath(relativePath);
            bool folder = Directory.Exists(full);
            if (!folder && !File.Exists(full))
                return null;
            var item = new Item
            {
                Id = new ItemId(DriveId(Workspace()), relativePath),
                Name = relativePath.Length == 0 ? "Autodesk Docs" : Path.GetFileName(full),
                RelativePath = relativePath,
                WorkspacePath = full,
                IsFolder = folder,
                IsOnServer = !ReadLines("local").Contains(relativePath, StringComparer.OrdinalIgnoreCase),
                IsInWorkspace = true,
                LastModifiedDate = folder ? Directory.GetLastWriteTimeUtc(full) : File.GetLastWriteTimeUtc(full),
            };
            item.Changeable = (File.GetAttributes(full) & FileAttributes.ReadOnly) == 0 && StatusOf(item).State != LockState.LockedBySomeoneElse;
            return item;
        }

        private static Item Existing(ItemId id) => ItemAt(id?.RelativePath) ?? throw new ApiException("No item " + id);

        public static IDictionary<string, bool> AreFilesInWorkspace(IEnumerable<string> filePaths)
        {
            var result = new Dictionary<string, bool>();
            foreach (string path in filePaths)
                result[path] = !string.IsNullOrEmpty(path) && ItemAt(RelativePath(path)) != null;
            return result;
        }

        public void Discover() => Workspace();

        public IEnumerable<Drive> GetDrives()
        {
            string workspace = Workspace();
            return new[] { new Drive { Id = DriveId(workspace), Name = "Autodesk Docs", DriveType = DocsDriveType, WorkspaceLocation = workspace.Replace('/', '\\'), Root = ItemAt("") } };
        }

        public DesktopConnectorWebServiceInfo GetWebServiceInfo() =>
            new DesktopConnectorWebServiceInfo { Endpoint = new Uri(Workspace() + Path.DirectorySeparatorChar), Token = token };

        public IEnumerable<PropertyDefinition> GetPropertyDefinitions(Guid driveId)
        {
            Workspace();
            return new[]
            {
                Definition("LocalState", "Local state", PropertyDataType.String),
                Definition("IsLocked", "Locked", PropertyDataType.Boolean),
                Definition("Size", "Size", PropertyDataType.Integer),
                Definition("ForgeHubId", "Account", PropertyDataType.String),
                Definition("ForgeProjectId", "Project", PropertyDataType.String),
                Definition("ForgeParentId", "Folder", PropertyDataType.String),
                Definition("ForgeItemId", "Item", PropertyDataType.String),
                Definition("ForgeVersionId", "Version", PropertyDataType.String),
            };
        }

        private static PropertyDefinition Definition(string id, string name, PropertyDataType type) =>
            new PropertyDefinition { Id = id, DisplayName = name, DisplayDataType = type, ValueDataType = type, FormatString = "" };

        public IEnumerable<Item> GetFolderContents(ItemId parentFolderId)
        {
            Item folder = Existing(parentFolderId);
            if (!folder.IsFolder)
                throw new ApiException("Not a folder: " + parentFolderId);
            var names = Directory.GetDirectories(folder.WorkspacePath).OrderBy(n => n, StringComparer.OrdinalIgnoreCase)
                .Concat(Directory.GetFiles(folder.WorkspacePath).OrderBy(n => n, StringComparer.OrdinalIgnoreCase));
            return names.Select(n => ItemAt(RelativePath(n))).Where(i => i != null).ToList();
        }

        public IEnumerable<Item> GetChildFolders(ItemId parentFolderId) => GetFolderContents(parentFolderId).Where(i => i.IsFolder).ToList();

        private static LockStatus StatusOf(Item item)
        {
            var status = new LockStatus { ItemId = item.Id, State = LockState.NotApplicable, LockOwner = "", LockTime = DateTime.MinValue, CanLock = FeatureAvailability.NotAvailable };
            if (item.IsFolder)
                return status;
            string[] line = ReadLines("locks").Select(l => l.Split('\t')).FirstOrDefault(l => string.Equals(l[0], item.RelativePath, StringComparison.OrdinalIgnoreCase));
            if (line == null)
            {
                status.State = LockState.NotLocked;
                status.CanLock = FeatureAvailability.Available;
                return status;
            }
            status.LockOwner = line.Length > 1 ? line[1] : "";
            status.LockTime = line.Length > 2 ? DateTime.Parse(line[2], CultureInfo.InvariantCulture, DateTimeStyles.AdjustToUniversal | DateTimeStyles.AssumeUniversal) : DateTime.MinValue;
            status.State = string.Equals(status.LockOwner, User, StringComparison.OrdinalIgnoreCase) ? LockState.LockedByMe : LockState.LockedBySomeoneElse;
            return status;
        }

        public LockStatusResults GetLockStatus(IEnumerable<ItemId> itemIds) =>
            new LockStatusResults { Status = itemIds.Select(id => StatusOf(Existing(id))).ToList() };

        public PropertyValueResults GetProperties(IEnumerable<ItemId> itemIds, IEnumerable<string> propertyDefinitionIds)
        {
            var values = new List<PropertyValue>();
            foreach (ItemId id in itemIds)
            {
                Item item = Existing(id);
                string[] names = item.RelativePath.Split('\\');
                foreach (string definition in propertyDefinitionIds)
                {
                    object value;
                    switch (definition)
                    {
                        case "LocalState": value = item.IsFolder ? "" : item.IsOnServer ? "Cached" : "New"; break;
                        case "IsLocked": value = !item.IsFolder && StatusOf(item).State != LockState.NotLocked; break;
                        case "Size": value = item.IsFolder ? 0L : new FileInfo(item.WorkspacePath).Length; break;
                        case "ForgeHubId": value = "a." + names[0]; break;
                        case "ForgeProjectId": value = names.Length > 1 ? "b." + names[1] : ""; break;
                        case "ForgeParentId": value = "urn:dc.folder:" + string.Join("\\", names.Take(names.Length - 1)); break;
                        case "ForgeItemId": value = (item.IsFolder ? "urn:dc.folder:" : "urn:dc.file:") + item.RelativePath; break;
                        case "ForgeVersionId": value = item.IsFolder ? "" : "urn:dc.file:" + item.RelativePath + "?version=" + item.LastModifiedDate.Ticks; break;
                        default: continue;
                    }
                    values.Add(new PropertyValue { PropertyDefinitionId = definition, RelativePath = item.RelativePath, Value = value, DisplayValue = value });
                }
            }
            return new PropertyValueResults { Values = values };
        }

        public IEnumerable<Item> GetItemsByRelativePaths(Guid driveId, IEnumerable<string> relativePaths) =>
            relativePaths.Select(p => ItemAt(p?.Trim('\\'))).Where(i => i != null).ToList();

        public IEnumerable<WorkspacePathToItemResult> GetItemsByWorkspacePaths(IEnumerable<string> paths) =>
            paths.Select(p => ItemAt(RelativePath(p))).Select(i => new WorkspacePathToItemResult { Result = i == null ? Result.NotFound : Result.Ok, Item = i }).ToList();

        /// <summary>
        /// Only ids in the form that GetProperties gives here are resolved, as the text after the
        /// first colon found from index 4. For example, "urn:dc.file:A\P\x.dwg" gives "A\P\x.dwg".
        /// </summary>
        public IEnumerable<ForgeIdToItemResult> GetItemsByForgeId(Guid driveId, IEnumerable<ForgeId> forgeIds) =>
            forgeIds.Select(f => ItemAt(f.ItemId.Substring(f.ItemId.IndexOf(':', 4) + 1))).Select(i => new ForgeIdToItemResult { Result = i == null ? Result.NotFound : Result.Ok, Item = i }).ToList();

        public IEnumerable<PermanentIdResult> GetPermanentIds(IEnumerable<ItemId> itemIds) =>
            itemIds.Select(id => ItemAt(id.RelativePath)).Select(i => new PermanentIdResult { Result = i == null ? Result.NotFound : Result.Ok, PermanentId = i?.RelativePath, Item = i }).ToList();

        public IEnumerable<PermanentIdResult> GetItemsByPermanentIds(IEnumerable<string> permanentIds) =>
            permanentIds.Select(p => ItemAt(p)).Select(i => new PermanentIdResult { Result = i == null ? Result.NotFound : Result.Ok, PermanentId = i?.RelativePath, Item = i }).ToList();

        /// <summary>The next open of each file takes the server's copy: logged as a sync.</summary>
        public void SyncOnNextOpen(IEnumerable<ItemId> itemIds)
        {
            foreach (ItemId id in itemIds)
                Log("sync on next open", Existing(id).RelativePath);
        }

        /// <summary>Syncs the item (it is then on the server) and sets its lock as asked.</summary>
        public void QueueSyncAndSetLockStatus(ItemId targetItem, bool shouldBeLocked)
        {
            Item item = Existing(targetItem);
            Upload(item);
            if (shouldBeLocked)
                SetLock(item, true);
            else if (StatusOf(item).State == LockState.LockedByMe)
                SetLock(item, false);
        }

        private static void Upload(Item item)
        {
            File.WriteAllLines(StateFile("local"), ReadLines("local").Where(l => !string.Equals(l, item.RelativePath, StringComparison.OrdinalIgnoreCase)));
            Log("sync", item.RelativePath);
        }

        private static void SetLock(Item item, bool locked)
        {
            var lines = ReadLines("locks").Where(l => !string.Equals(l.Split('\t')[0], item.RelativePath, StringComparison.OrdinalIgnoreCase)).ToList();
            if (locked)
                lines.Add(item.RelativePath + "\t" + User + "\t" + DateTime.UtcNow.ToString("o", CultureInfo.InvariantCulture));
            File.WriteAllLines(StateFile("locks"), lines);
        }

        public void FileClosedWithinRunningProcess(int processId, string fullPath)
        {
            string relative = RelativePath(fullPath);
            if (ItemAt(relative) != null)
                Log("closed by process " + processId, relative);
        }

        public LockResponse LockFile(ItemId itemId)
        {
            Item item = Existing(itemId);
            // A lock is granted only to a file that has no line in locks and is not listed in
            // local. Locking a file that the same user already holds also fails, and UnlockFile
            // frees only the caller's own lock.
            bool free = StatusOf(item).State == LockState.NotLocked && item.IsOnServer;
            if (free)
                SetLock(item, true);
            return new LockResponse { Result = free ? LockResult.Ok : LockResult.Failed };
        }

        public LockResponse UnlockFile(ItemId itemId)
        {
            Item item = Existing(itemId);
            bool mine = StatusOf(item).State == LockState.LockedByMe;
            if (mine)
                SetLock(item, false);
            return new LockResponse { Result = mine ? LockResult.Ok : LockResult.Failed };
        }

        public IEnumerable<Command> GetCommands(CommandContext context)
        {
            Existing(context.FolderId);
            return new[] { "Platform.Sync", "Platform.Download", "Platform.Delete" }.Select(c => new Command { Id = c }).ToList();
        }

        /// <summary>Sync uploads the items; Download has nothing to fetch (the folder holds every file); Delete deletes them.</summary>
        public OperationResult ExecuteCommand(Command command, CommandContext context)
        {
            foreach (Item item in context.ItemIds.Select(Existing).ToList())
            {
                if (command.Id == "Platform.Sync")
                    Upload(item);
                else if (command.Id == "Platform.Delete")
                    Delete(item);
            }
            return new OperationResult { IsSuccess = true };
        }

        private static void Delete(Item item)
        {
            if (item.IsFolder)
                Directory.Delete(item.WorkspacePath, true);
            else
                File.Delete(item.WorkspacePath);
            SetLock(item, false);
        }

        public Item GetOrCreateFolder(ItemId parentFolderId, string relativePath)
        {
            Item parent = Existing(parentFolderId);
            string path = parent.RelativePath.Length == 0 ? relativePath.Trim('\\') : parent.RelativePath + "\\" + relativePath.Trim('\\');
            Directory.CreateDirectory(FullPath(path));
            return ItemAt(path);
        }

        public OperationResult DeleteItems(IEnumerable<ItemId> itemIds)
        {
            foreach (Item item in itemIds.Select(Existing).ToList())
                Delete(item);
            return new OperationResult { IsSuccess = true };
        }

        /// <summary>Copies the files into the folder; they are only local until they are synced.</summary>
        public OperationResult AddFiles(ItemId parentFolderId, IEnumerable<string> fullPaths)
        {
            Item parent = Existing(parentFolderId);
            var local = ReadLines("local");
            foreach (string path in fullPaths)
            {
                string target = Path.Combine(parent.WorkspacePath, Path.GetFileName(path));
                File.Copy(path, target, true);
                local.Add(RelativePath(target));
            }
            File.WriteAllLines(StateFile("local"), local.Distinct(StringComparer.OrdinalIgnoreCase));
            return new OperationResult { IsSuccess = true };
        }

        public OperationResult SyncFiles(IEnumerable<ItemId> itemIds)
        {
            foreach (Item item in itemIds.Select(Existing).ToList())
                Upload(item);
            return new OperationResult { IsSuccess = true };
        }
    }
}
