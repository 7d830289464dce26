using System.Windows.Controls;

namespace Autodesk.AutoCAD.MacroRecorderUi
{
    /// <summary>
    /// UI wrapper for Autodesk.AutoCAD.MacroRecorder.IPropertyPaletteNode
    /// </summary>
    public class UiPropertyPaletteNode : BaseUiNode
    {
        /// <summary>
        /// Wraps a property palette step; the tree shows it under one localised label whatever the
        /// node holds.
        /// </summary>
        public UiPropertyPaletteNode(Autodesk.AutoCAD.MacroRecorder.INode node)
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
        /// The PropertyPalette Node Label (+localisation)
        /// </summary>
        public override string Label
        {
            get
            {
                // Always the localised resource string, so the label never reflects any data on
                // the node.
                return LocalResources.PROPERTY_PALETTE_NODE_LABEL;
            }
            // The getter ignores base.Label, so a label assigned here is stored but never shown.
            set
            {
                base.Label = value;
            }
        }

        /// <summary>
        /// Key of icon to FetchIcon (not set) Image from resources.
        /// If set (not null), use FetchOverlayIcon instead of FetchIcon.
        /// </summary>
        public override string IconKey
        {
            // Fixed resource key; it must exist in the module resources for the icon to resolve.
            get
            {
                return "treeProppal";
            }
        }
    }
}
