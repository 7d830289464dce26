namespace Autodesk.AutoCAD.MacroRecorderUi
{
    /// <summary>
    /// UI wrapper for Autodesk.AutoCAD.MacroRecorder.IPropertyInspectorDialogNode
    /// </summary>
    public class UiPropertyInspectorDialogNode : UiPropertyInspectorNode
    {
        /// <summary>
        /// Inherits label and menu from the property inspector node and changes only the icon.
        /// </summary>
        public UiPropertyInspectorDialogNode(Autodesk.AutoCAD.MacroRecorder.INode node)
            : base(node)
        {
        }

        /// <summary>
        /// Key of icon to FetchIcon (not set) Image from resources.
        /// If set (not null), use FetchOverlayIcon instead of FetchIcon.
        /// </summary>
        public override string IconKey
        {
            get
            {
                // Same key as the in-place edit node.
                return "treeDialogNode";
            }
        }
    }
}
