using System.Windows.Controls;

namespace Autodesk.AutoCAD.MacroRecorderUi
{
    /// <summary>
    /// UI wrapper for Autodesk.AutoCAD.MacroRecorder.IUcsNode
    /// </summary>
    public class UiUcsNode : BaseUiNode
    {
        /// <summary>
        /// Wraps a UCS step and keeps the base context menu, as there is no override.
        /// </summary>
        public UiUcsNode(Autodesk.AutoCAD.MacroRecorder.INode node)
            : base(node)
        {
        }

        /// <summary>
        /// The UcsNode Label (+localisation)
        /// </summary>
        public override string Label
        {
            get
            {
                // Constant localised label, so every UCS step reads the same in the tree.
                return LocalResources.UCS_NODE_LABEL;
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
                // Fixed key; the icon does not vary with the recorded UCS.
                return "treeUCSChange";
            }
        }

        /// <summary>
        /// Disable Insert User Message for this Node.
        /// </summary>
        public override bool CanInsertUserMessage
        {
            // Always false, so no message can be inserted after a UCS step.
            get
            {
                return false;
            }
        }
    }
}
