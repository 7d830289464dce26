// Replacement for the cloud-drive connector's SDK: the values it hands its callers (drives, items,
// lock states, properties, results). See DesktopConnectorService.cs for the drive over a local folder.
using System;
using System.Collections.Generic;

namespace Autodesk.DesktopConnector.API
{
    public enum Result { Ok = 0, OK = 0, Success = 0, NotFound = 1 }

    public enum LockResult { Ok, Failed }

    public enum LockState { NotLocked, LockedByMe, LockedBySomeoneElse, NotApplicable, NotReady, UNLOCKING }

    public enum FeatureAvailability { Available, NotAvailable }

    public enum PropertyDataType { String, Boolean, Integer, DateTime }

    /// <summary>An item of a drive: its relative path within the drive's folder, with '\' between names.</summary>
    public sealed class ItemId : IEquatable<ItemId>
    {
        public ItemId(Guid driveId, string relativePath)
        {
            DriveId = driveId;
            RelativePath = relativePath;
        }

        public Guid DriveId { get; }
        public string RelativePath { get; }

        public bool Equals(ItemId other) => other != null && other.DriveId == DriveId
            && string.Equals(other.RelativePath, RelativePath, StringComparison.OrdinalIgnoreCase);
        public override bool Equals(object obj) => Equals(obj as ItemId);
        public override int GetHashCode() => StringComparer.OrdinalIgnoreCase.GetHashCode(RelativePath);
        public override string ToString() => RelativePath;
    }

    public sealed class Drive
    {
        public Guid Id { get; internal set; }
        public string Name { get; internal set; }
        public string DriveType { get; internal set; }
        public string WorkspaceLocation { get; internal set; }
        public Item Root { get; internal set; }
    }

    public sealed class Item
    {
        public ItemId Id { get; internal set; }
        public string Name { get; internal set; }
        public string RelativePath { get; internal set; }
        public string WorkspacePath { get; internal set; }
        public bool IsFolder { get; internal set; }
        public bool IsOnServer { get; internal set; }
        public bool IsInWorkspace { get; internal set; }
        public DateTime LastModifiedDate { get; internal set; }
        public bool CanCreate => IsFolder;
        public bool CanDelete => Changeable;
        public bool CanRename => Changeable;
        public bool CanMove => Changeable;
        /// <summary>Neither read-only nor locked by another user.</summary>
        internal bool Changeable { get; set; }
    }

    public sealed class ForgeId
    {
        /// <summary>The item id names the item; the hub and project ids are not needed to find it.</summary>
        public ForgeId(string hubId, string projectId, string itemId)
        {
            ItemId = itemId;
        }

        public string ItemId { get; }
    }

    public sealed class LockStatus
    {
        public ItemId ItemId { get; internal set; }
        public LockState State { get; internal set; }
        public string LockOwner { get; internal set; }
        public DateTime LockTime { get; internal set; }
        public FeatureAvailability CanLock { get; internal set; }
    }

    public sealed class LockStatusResults
    {
        public IEnumerable<LockStatus> Status { get; internal set; }
    }

    public sealed class LockResponse
    {
        public LockResult Result { get; internal set; }
    }

    public sealed class PropertyDefinition
    {
        public string Id { get; internal set; }
        public string DisplayName { get; internal set; }
        public PropertyDataType DisplayDataType { get; internal set; }
        public PropertyDataType ValueDataType { get; internal set; }
        public string FormatString { get; internal set; }
    }

    public sealed class PropertyValue
    {
        public string PropertyDefinitionId { get; internal set; }
        public string RelativePath { get; internal set; }
        public object Value { get; internal set; }
        public object DisplayValue { get; internal set; }
    }

    public sealed class PropertyValueResults
    {
        public IEnumerable<PropertyValue> Values { get; internal set; }
    }

    /// <summary>An item looked up by a path or an id: Ok with the item, or NotFound.</summary>
    public abstract class ItemResult
    {
        public Result Result { get; internal set; }
        public Item Item { get; internal set; }
    }

    public sealed class WorkspacePathToItemResult : ItemResult { }

    public sealed class ForgeIdToItemResult : ItemResult { }

    public sealed class PermanentIdResult : ItemResult
    {
        public string PermanentId { get; internal set; }
    }

    public sealed class CommandContext
    {
        public CommandContext(ItemId folderId, IEnumerable<ItemId> itemIds)
        {
            FolderId = folderId;
            ItemIds = new List<ItemId>(itemIds);
        }

        public ItemId FolderId { get; }
        public IReadOnlyList<ItemId> ItemIds { get; }
    }

    public sealed class Command
    {
        public string Id { get; internal set; }
    }

    public sealed class OperationResult
    {
        public bool IsSuccess { get; internal set; }
    }

    public sealed class DesktopConnectorWebServiceInfo
    {
        public Uri Endpoint { get; internal set; }
        public string Token { get; internal set; }
    }
}
