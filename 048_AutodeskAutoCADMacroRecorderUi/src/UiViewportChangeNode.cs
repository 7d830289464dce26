using System.Windows.Controls;

namespace Autodesk.AutoCAD.MacroRecorderUi
{
    /// <summary>
    /// UI wrapper for Autodesk.AutoCAD.MacroRecorder.IViewportChangeNode
    /// </summary>
    public class UiViewportChangeNode : BaseUiNode
    {
        /// <summary>
        /// Wraps a viewport change step; the base context menu is used unchanged.
        /// </summary>
        public UiViewportChangeNode(Autodesk.AutoCAD.MacroRecorder.INode node)
            : base(node)
        {
        }

        /// <summary>
        /// The ViewportChangeNode Label (+localisation)
        /// </summary>
        public override string Label
        {
            get
            {
                // Constant localised label; a value given to the setter never appears.
                return LocalResources.VIEWPORTCHANGE_NODE_LABEL;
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
            get
            {
                // Shared with the viewport resize node, so the two are told apart only by label.
                return "treeViewChanges";
            }
        }

        /// <summary>
        /// Disable Insert User Message for this Node.
        /// </summary>
        public override bool CanInsertUserMessage
        {
            // Always false, so a viewport change step never takes a following message.
            get
            {
                return false;
            }
        }
    }
}
