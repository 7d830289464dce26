using System.Windows.Controls;

namespace Autodesk.AutoCAD.MacroRecorderUi
{
    /// <summary>
    /// UI wrapper for Autodesk.AutoCAD.MacroRecorder.IToolPaletteItemNode
    /// </summary>
    public class UiToolPaletteItemNode : BaseUiNode
    {
        /// <summary>
        /// Wraps a tool palette item step, labelled by the item's name when it has one.
        /// </summary>
        public UiToolPaletteItemNode(Autodesk.AutoCAD.MacroRecorder.INode node)
            : base(node)
        {
            // A non-null OverlayIconKey tells the base to use FetchOverlayIcon instead of
            // FetchIcon, drawing this overlay over the base icon.
            this.OverlayIconKey = "treeCommand";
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
        /// Label of the node = Name of the item
        /// </summary>
        public override string Label
        {
            get
            {
                // Another node type, or a null or empty Name, falls back to the localised tool
                // palette label rather than base.Label.
                MacroRecorder.IToolPaletteItemNode toolPaletteItemNode = this.INode as MacroRecorder.IToolPaletteItemNode;
                if (toolPaletteItemNode != null && !string.IsNullOrEmpty(toolPaletteItemNode.Name))
                {
                    return toolPaletteItemNode.Name;
                }

                return LocalResources.TOOL_PALETTE_NODE_LABEL;
            }
            set
            {
                // Hidden while Name is set, since the getter prefers the name and then the fixed
                // resource.
                base.Label = value;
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
                // Same key as the overlay set in the constructor.
                return "treeCommand";
            }
        }
    }
}
