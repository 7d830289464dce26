using System.Windows.Controls;

namespace Autodesk.AutoCAD.MacroRecorderUi
{
    /// <summary>
    /// UI wrapper for Autodesk.AutoCAD.MacroRecorder.IViewportResizeNode
    /// </summary>
    public class UiViewportResizeNode : BaseUiNode
    {
        /// <summary>
        /// Wraps a viewport resize step; it keeps the base context menu untouched, since there is
        /// no override.
        /// </summary>
        public UiViewportResizeNode(Autodesk.AutoCAD.MacroRecorder.INode node)
            : base(node)
        {
        }

        /// <summary>
        /// The ViewportResizeNode Label (+localisation)
        /// </summary>
        public override string Label
        {
            get
            {
                // Constant localised label; the setter value is stored in the base but not shown.
                return LocalResources.VIEWPORTRESIZE_NODE_LABEL;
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
                // Same key as the viewport change node, so both view steps look alike in the tree.
                return "treeViewChanges";
            }
        }

        /// <summary>
        /// Disable Insert User Message for this Node.
        /// </summary>
        public override bool CanInsertUserMessage
        {
            // Always false, so no message may be inserted after a resize step.
            get
            {
                return false;
            }
        }
    }
}
