namespace Autodesk.AutoCAD.MacroRecorderUi
{
    /// <summary>
    /// UI wrapper for Autodesk.AutoCAD.MacroRecorder.IGetColorNode
    /// </summary>
    public class UiGetColorNode : UiGetInputNode
    {
        public UiGetColorNode(Autodesk.AutoCAD.MacroRecorder.INode node)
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
                // An icon key from UiGetInputNode wins; the colour icon is used only when the base
                // returns null, and an empty string still counts as set.
                return base.IconKey ?? "treeColor";
            }
        }
    }
}
