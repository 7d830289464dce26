/*
 * Specializes the Desktop Connector drive wrapper for the BIMDocs drive type and reads cloud
 * identifiers for a file from item properties. Each identifier has a protected overload that takes
 * an open wrapper and a FileItem and queries one named property. Project, parent and hub also have
 * a public overload that resolves a file path to a FileItem inside its own wrapper and then calls
 * the protected one. Waypoints receive the project id through AddWaypointFileAttribute, and
 * GetFileItemById does the reverse lookup from hub, project and item ids to a FileItem. Property
 * definitions for the drive type are cached after the first successful fetch.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.DesktopConnector.API;
using CollaborationUtils;
using DesktopConnectorInterop.Resources;
using Drive = Autodesk.DesktopConnector.API.Drive;

namespace DesktopConnectorInterop
{
    /// <summary>
    /// This class represent the BIMDocs drive exposed in the Desktop Connector API
    /// </summary>
    public class DocsDrive : DesktopConnectorDrive
    {
        /// <summary>
        /// The cache for PropertyDefinitions; it stays null until a fetch succeeds.
        /// </summary>
        List<PropertyDefinition> _propertyDefs = null;

        public DocsDrive() : base()
        {
            // The parameterless and delegate constructors set BIMDocs here; the Drive constructor
            // leaves the type to the base class.
            DriveType = DriveType.BIMDocs; // Forcing the type
        }

        public DocsDrive(Drive drive) : base(drive)
        {
        }

        public DocsDrive(DesktopConnectorDrive.DesktopConnectorWrapperDelegate wrapperDelegate)
            : base(wrapperDelegate)
        {
            DriveType = DriveType.BIMDocs; // Forcing the type
        }

        /// <summary>
        /// Get the property definitions of the drive
        /// </summary>
        protected List<PropertyDefinition> PropertyDefinitions
        {
            get
            {
                if (_propertyDefs == null)
                {
                    // This opens its own wrapper rather than taking one from the caller, and
                    // disposes it when the fetch ends.
                    using (var wrapper = new DesktopConnectorApiWrapper())
                    {
                        try
                        {
                            // Any exception is swallowed and the field stays null, so the next
                            // access tries again and this getter can return null.
                            _propertyDefs = wrapper.GetPropertyDefinitions(DriveType);
                        }
                        catch (Exception)
                        {
                        }
                    }
                }
                return _propertyDefs;
            }
        }

        /// <summary>
        /// Add the waypoint file attribute
        /// </summary>
        /// <param name="fileItem">the file item</param>
        /// <param name="filePath">the waypoint file path</param>
        protected override void AddWaypointFileAttribute(AdpWaypoint waypoint, DesktopConnectorApiWrapper wrapper, FileItem fileItem, string filePath)
        {
            // The id comes from the protected GetProjectId, so the attribute can hold "unknown" or
            // an empty string when no real id is available; it is stored as an
            // AttributeValue<string>.
            waypoint.addAttribute(WaypointAttributes.ProjectId, GetProjectId(wrapper, fileItem)); // [RVT_ProjectLinked]
        }

        /// <summary>
        /// Get the current project Id
        /// </summary>
        /// <returns></returns>
        protected virtual string GetProjectId(DesktopConnectorApiWrapper wrapper, FileItem fileItem)
        {
            // Returned when the item is not on the server or when anything below throws, including
            // an InvalidCastException if the property value is not a string.
            var id = "unknown";
            try
            {
                if (fileItem.IsOnServer)
                {
                    // Asks for the single property ForgeProjectId on this one item and takes the
                    // first entry, if any.
                    var prop = wrapper.GetProperties(new ItemId[] { fileItem.Item.Id }, new string[] { "ForgeProjectId" }, false).FirstOrDefault();
                    // An empty result gives an empty string, which differs from the local or
                    // failed case. A server item with no such property returns "", while a
                    // local-only item returns "unknown".
                    return prop != null ? (string)prop.Value : string.Empty;
                }
            }
            catch (Exception)
            {
            }
            return id;
        }

        /// <summary>
        /// Get project id of the named file
        /// </summary>
        /// <param name="filePath"></param>
        /// <returns></returns>
        public string GetProjectId(string filePath)
        {
            // The wrapper from getDesktopConnectorWrapper is disposed when this method returns.
            using (var wrapper = getDesktopConnectorWrapper())
            {
                var id = string.Empty;
                try
                {
                    // A path that resolves to no item leaves id empty.
                    var fileItem = GetFileItemByPath(wrapper, filePath, true);
                    if (fileItem != null)
                    {
                        id = GetProjectId(wrapper, fileItem);
                    }
                }
                catch (Exception e)
                {
                    // Errors are logged, not rethrown, and the method still returns the empty
                    // default.
                    LogError(e.Message);
                }
                return id;
            }
        }

        /// <summary>
        /// Get item id
        /// </summary>
        /// <param name="fileItem"></param>
        /// <returns></returns>
        protected override string GetItemId(DesktopConnectorApiWrapper wrapper, FileItem fileItem)
        {
            var id = "unknown";
            try
            {
                if (fileItem.IsOnServer)
                {
                    // Same single-property lookup as GetProjectId, here for ForgeItemId, with the
                    // same "unknown" and empty-string outcomes.
                    var prop = wrapper.GetProperties(new ItemId[] { fileItem.Item.Id }, new string[] { "ForgeItemId" }, false).FirstOrDefault();
                    return prop != null ? (string)prop.Value : string.Empty;
                }
            }
            catch (Exception)
            {
            }
            return id;
        }

        /// <summary>
        /// Get the parent id
        /// </summary>
        /// <param name="fileItem"></param>
        /// <returns></returns>
        protected virtual string GetParentId(DesktopConnectorApiWrapper wrapper, FileItem fileItem)
        {
            var id = "unknown";
            try
            {
                if (fileItem.IsOnServer)
                {
                    // Reads ForgeParentId; the outcomes match the other property readers.
                    var prop = wrapper.GetProperties(new ItemId[] { fileItem.Item.Id }, new string[] { "ForgeParentId" }, false).FirstOrDefault();
                    return prop != null ? (string)prop.Value : string.Empty;
                }
            }
            catch (Exception)
            {
            }
            return id;
        }

        /// <summary>
        /// Get parent item id of the named file
        /// </summary>
        /// <param name="filePath"></param>
        /// <returns></returns>
        public string GetParentId(string filePath)
        {
            // Mirrors GetProjectId(string): it returns empty on a missing file or a logged error.
            using (var wrapper = getDesktopConnectorWrapper())
            {
                var id = string.Empty;
                try
                {
                    var fileItem = GetFileItemByPath(wrapper, filePath, true);
                    if (fileItem != null)
                    {
                        id = GetParentId(wrapper, fileItem);
                    }
                }
                catch (Exception e)
                {
                    LogError(e.Message);
                }
                return id;
            }
        }

        /// <summary>
        /// Get item version id
        /// </summary>
        /// <param name="fileItem"></param>
        /// <returns></returns>
        protected override string GetItemVersionId(DesktopConnectorApiWrapper wrapper, FileItem fileItem)
        {
            var id = "unknown";
            try
            {
                if (fileItem.IsOnServer)
                {
                    // Reads ForgeVersionId for the version-level id.
                    var prop = wrapper.GetProperties(new ItemId[] { fileItem.Item.Id }, new string[] { "ForgeVersionId" }, false).FirstOrDefault();
                    return prop != null ? (string)prop.Value : string.Empty;
                }
            }
            catch (Exception)
            {
            }
            return id;
        }

        /// <summary>
        /// Get the current hub id
        /// </summary>
        /// <returns></returns>
        protected virtual string GetHubId(DesktopConnectorApiWrapper wrapper, FileItem fileItem)
        {
            var id = "unknown";
            try
            {
                if (fileItem.IsOnServer)
                {
                    // Reads ForgeHubId; the public GetHubId below wraps this the same way as the
                    // project and parent lookups.
                    var prop = wrapper.GetProperties(new ItemId[] { fileItem.Item.Id }, new string[] { "ForgeHubId" }, false).FirstOrDefault();
                    return prop != null ? (string)prop.Value : string.Empty;
                }
            }
            catch (Exception)
            {
            }
            return id;
        }

        /// <summary>
        /// Get hub id of the named file
        /// </summary>
        /// <param name="filePath"></param>
        /// <returns></returns>
        public string GetHubId(string filePath)
        {
            using (var wrapper = getDesktopConnectorWrapper())
            {
                var id = string.Empty;
                try
                {
                    var fileItem = GetFileItemByPath(wrapper, filePath, true);
                    if (fileItem != null)
                    {
                        id = GetHubId(wrapper, fileItem);
                    }
                }
                catch (Exception e)
                {
                    LogError(e.Message);
                }
                return id;
            }
        }

        /// <summary>
        /// Get the file item by forge id
        /// </summary>
        /// <param name="hubId"></param>
        /// <param name="projectId"></param>
        /// <param name="itemId"></param>
        /// <param name="allowOffline"></param>
        /// <returns></returns>
        public FileItem GetFileItemById(string hubId, string projectId, string itemId, bool allowOffline = true)
        {
            // Like PropertyDefinitions, this builds its own DesktopConnectorApiWrapper instead of
            // using getDesktopConnectorWrapper.
            using (var wrapper = new DesktopConnectorApiWrapper())
            {
                try
                {
                    var forgeId = new ForgeId(hubId, projectId, itemId);
                    // Queries this drive's Id with a single ForgeId and keeps only the first
                    // result; allowOffline is passed straight to the API.
                    var result = wrapper.GetItemsByForgeId(Drive.Id, new ForgeId[] { forgeId }, allowOffline).FirstOrDefault();
                    // A FileItem is returned only when the result exists, reports Success and
                    // carries an item. Any other outcome, or a logged exception, ends in null.
                    if (result != null && result.Result == Autodesk.DesktopConnector.API.Result.Success && result.Item != null)
                    {
                        return new FileItem(result.Item);
                    }
                }
                catch (Exception e)
                {
                    LogError(e.Message);
                }
                return null;
            }
        }
    }
}
