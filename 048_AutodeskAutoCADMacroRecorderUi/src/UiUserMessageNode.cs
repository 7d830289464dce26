using System.Windows.Controls;

namespace Autodesk.AutoCAD.MacroRecorderUi
{
    /// <summary>
    /// UI wrapper for Autodesk.AutoCAD.MacroRecorder.IUserMessageNode
    /// </summary>
    public class UiUserMessageNode : BaseUiNode
    {
        /// <summary>
        /// Wraps a user message step; the message text goes in the description, not the label.
        /// </summary>
        public UiUserMessageNode(Autodesk.AutoCAD.MacroRecorder.INode node)
            : base(node)
        {
        }

        /// <summary>
        /// Override of BaseUiNode.PopulateContextMenu()
        /// </summary>
        /// <param name="contextMenu">The context menu</param>
        public override void PopulateContextMenu(ref ContextMenu contextMenu)
        {
            // 1st, add the base context menu items.
            base.PopulateContextMenu(ref contextMenu);

            // No custom context menu items for this Node.
            contextMenu.Items.Clear();

            // Add the "Delete" menu item
            contextMenu.Items.Add(this.CopyMenuItem((MenuItem)Module.Resources["itemDelete"]));

            // Add the separator
            contextMenu.Items.Add(new Separator());

            // Add the "Edit message" menu item
            contextMenu.Items.Add(this.CopyMenuItem((MenuItem)Module.Resources["itemEditMessage"]));
        }

        /// <summary>
        /// The UserMessageNode Label (+localisation)
        /// </summary>
        public override string Label
        {
            get
            {
                // Constant localised label, so every message node reads the same in the tree and
                // only Description tells them apart.
                return LocalResources.USER_MESSAGE_NODE_LABEL;
            }
            set
            {
                // Stored in the base but hidden, since the getter never reads it.
                base.Label = value;
            }
        }

        /// <summary>
        /// Description of the node = the message in the node.
        /// </summary>
        public override string Description
        {
            get
            {
                // Another node type, or a null or empty message, falls back to the base
                // description so the tree never shows an empty message.
                MacroRecorder.IUserMessageNode userMessageNode = this.INode as MacroRecorder.IUserMessageNode;
                if (userMessageNode != null && !string.IsNullOrEmpty(userMessageNode.Message))
                {
                    return userMessageNode.Message;
                }

                return base.Description;
            }
        }

        /// <summary>
        /// Key of icon to FetchIcon (not set) Image from resources.
        /// If set (not null), use FetchOverlayIcon instead of FetchIcon.
        /// </summary>
        public override string IconKey
        {
            get
            {
                return "treeUserMessage";
            }
        }

        /// <summary>
        /// Disable Insert User Message for this Node (already a user message).
        /// </summary>
        public override bool CanInsertUserMessage
        {
            // Always false, so no second message can be inserted directly after a message node.
            get
            {
                return false;
            }
        }
    }
}
