using System.Windows.Controls;

namespace Autodesk.AutoCAD.MacroRecorderUi
{
    /// <summary>
    /// UI wrapper for Autodesk.AutoCAD.MacroRecorder.ILayoutEventNode
    /// </summary>
    public class UiLayoutEventNode : BaseUiNode
    {
        /// <summary>
        /// Wraps a layout switch; the label combines layout name and event type.
        /// </summary>
        public UiLayoutEventNode(Autodesk.AutoCAD.MacroRecorder.INode node)
            : base(node)
        {
        }

        /// <summary>
        /// Label of the node = Layout switched to, and event type.
        /// </summary>
        public override string Label
        {
            get
            {
                // Requires a non-empty Name; EventType alone never produces a label, so a nameless
                // node uses the base label.
                MacroRecorder.ILayoutEventNode layoutEventNode = this.INode as MacroRecorder.ILayoutEventNode;
                if (layoutEventNode != null && !string.IsNullOrEmpty(layoutEventNode.Name))
                {
                    // The resource format takes {0} as layout name and {1} as event type; for name
                    // "Layout1" and type Activated, the label shows both in that order.
                    return string.Format(LocalResources.LAYOUT_EVENT_NODE_LABEL, layoutEventNode.Name, layoutEventNode.EventType.ToString());
                }

                return base.Label;
            }
            set
            {
                // Shown only when Name is null or empty.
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
                return "treeScaleFac";
            }
        }

        /// <summary>
        /// Disable Insert User Message for this Node.
        /// </summary>
        public override bool CanInsertUserMessage
        {
            get
            {
                // Always false, so no message may follow a layout event.
                return false;
            }
        }
    }
}
