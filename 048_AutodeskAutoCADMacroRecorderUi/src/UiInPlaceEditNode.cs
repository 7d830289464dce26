using System.Windows.Controls;

namespace Autodesk.AutoCAD.MacroRecorderUi
{
    /// <summary>
    /// UI wrapper for Autodesk.AutoCAD.MacroRecorder.IInPlaceEditNode
    /// </summary>
    public class UiInPlaceEditNode : BaseUiNode
    {
        /// <summary>
        /// Wraps an in-place edit step, whose only menu action is adding a user input request.
        /// </summary>
        public UiInPlaceEditNode(Autodesk.AutoCAD.MacroRecorder.INode node)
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

            // Add the "Add user input request" menu item
            contextMenu.Items.Add(this.CopyMenuItem((MenuItem)Module.Resources["itemRequestInput"]));
        }

        /// <summary>
        /// The InPlaceEditNode Label (+localisation)
        /// </summary>
        public override string Label
        {
            get
            {
                // Constant localised label; any value passed to the setter is not displayed.
                return LocalResources.IPE_NODE_LABEL;
            }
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
            // Shares the dialog icon key with the property inspector dialog node.
            get
            {
                return "treeDialogNode";
            }
        }

        /// <summary>
        /// Disable Insert User Message for this Node.
        /// </summary>
        public override bool CanInsertUserMessage
        {
            // Always false, so a message can never follow an in-place edit step.
            get
            {
                return false;
            }
        }
    }
}
