using System.Windows.Controls;

namespace Autodesk.AutoCAD.MacroRecorderUi
{
    /// <summary>
    /// UI wrapper for Autodesk.AutoCAD.MacroRecorder.IOPMObjectFilterNode
    /// </summary>
    public class UiOPMObjectFilterNode : BaseUiNode
    {
        /// <summary>
        /// The node passed in is held by the base as INode; Label and other overrides cast it to
        /// the matching interface and fall back to base values when the cast fails.
        /// </summary>
        public UiOPMObjectFilterNode(Autodesk.AutoCAD.MacroRecorder.INode node)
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

            // Add the "Insert Message" menu item
            contextMenu.Items.Add(this.CopyMenuItem((MenuItem)Module.Resources["itemInsertMessage"]));
        }

        /// <summary>
        /// Label of the node = EntityName of the OPMObjectFilter Node
        /// </summary>
        public override string Label
        {
            get
            {
                // A node of another type, or one whose EntityName is null or empty, falls through
                // to the base label instead of showing a blank tree item.
                MacroRecorder.IOPMObjectFilterNode objectFilterNode = this.INode as MacroRecorder.IOPMObjectFilterNode;
                if (objectFilterNode != null && !string.IsNullOrEmpty(objectFilterNode.EntityName))
                {
                    return objectFilterNode.EntityName;
                }

                return base.Label;
            }
            // Assigning a label only reaches the base; while EntityName is set, the getter keeps
            // returning it, so the assigned value shows only when EntityName is empty.
            set
            {
                base.Label = value;
            }
        }

        /// <summary>
        /// Key of icon toFetchIcon (not set) Image from resources.
        /// If set (not null), use FetchOverlayIcon instead of FetchIcon.
        /// </summary>
        public override string IconKey
        {
            // Fixed key with no overlay, so every object filter node shows the same icon.
            get
            {
                return "treeFilterType";
            }
        }
    }
}
