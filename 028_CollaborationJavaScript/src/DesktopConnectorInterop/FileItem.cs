using System;

namespace DesktopConnectorInterop
{
    /// <summary>
    /// This class represent a file (Autodesk.DesktopConnector.API.Item) description
    /// </summary>
    public class FileItem
    {
        /// <summary>
        /// Every member below dereferences Item, so an instance made with this constructor throws
        /// on any property access.
        /// </summary>
        public FileItem()
        {
        }

        public FileItem(Autodesk.DesktopConnector.API.Item item)
        {
            Item =  item;
        }

        /// <summary>
        /// Get access to the item [METype]
        /// </summary>
        public Autodesk.DesktopConnector.API.Item Item { get; private set; }

        /// <summary>
        /// Get the name [METype]
        /// </summary>
        public virtual string Name
        {
            get { return Item.Name; }
        }

        /// <summary>
        /// Get the item Id [METype]
        /// </summary>
        public virtual Autodesk.DesktopConnector.API.ItemId Id
        {
            get { return Item.Id; }
        }

        /// <summary>
        /// Determine if its online or on disk
        /// </summary>
        public virtual bool IsOnServer
        {
            get { return Item.IsOnServer; }
        }

        /// <summary>
        /// Determine if its a file or a folder
        /// </summary>
        public virtual bool IsFolder
        {
            get { return Item.IsFolder; }
        }

        /// <summary>
        /// Get the relative path to workspace [METype]
        /// </summary>
        public virtual string RelativePath
        {
            get { return Item.RelativePath; }
        }

        /// <summary>
        /// Get the workspace path [METype]
        /// </summary>
        public virtual string WorkspacePath
        {
            get { return Item.WorkspacePath; }
        }

        /// <summary>
        /// Indicates if a create action is permitted [METype*]
        /// </summary>
        public virtual Boolean canCreate
        {
            get { return Item.CanCreate; }
        }

        /// <summary>
        /// Indicates if a delete action is permitted [METype]
        /// </summary>
        public virtual Boolean CanDelete
        {
            get { return Item.CanDelete; }
        }

        /// <summary>
        /// Indicates if a rename action is permitted [METype]
        /// </summary>
        public virtual Boolean CanRename
        {
            get { return Item.CanRename; }
        }

        /// <summary>
        /// Indicates if a move/rename action is permitted [METype]
        /// </summary>
        public virtual Boolean CanMove
        {
            get { return Item.CanMove; }
        }

    }
}
