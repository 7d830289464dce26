namespace Autodesk.AutoCAD.MacroRecorderUi
{
    /// <summary>
    /// UI wrapper for Autodesk.AutoCAD.MacroRecorder.IMacroCommandNode
    /// </summary>
    public class UiMacroCommandNode : UiCommandNode
    {
        /// <summary>
        /// Derives from UiCommandNode, so behaviour not overridden here, such as the context menu,
        /// comes from that class.
        /// </summary>
        public UiMacroCommandNode(Autodesk.AutoCAD.MacroRecorder.INode node)
            : base(node)
        {
        }

        /// <summary>
        /// Label of the node = MacroCommand Name.
        /// </summary>
        public override string Label
        {
            get
            {
                // The cast is to IMacroBaseNode, not IMacroCommandNode, so any macro base node
                // supplies the name here.
                MacroRecorder.IMacroBaseNode macroCommandNode = this.INode as MacroRecorder.IMacroBaseNode;
                if (macroCommandNode == null)
                {
                    return base.Label;
                }

                // Unlike the other nodes, Name is returned even when null or empty; only a failed
                // cast falls back to the base label.
                return macroCommandNode.Name;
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
                // Top node icon, marking the macro root in the tree.
                return "treeTopNode";
            }
        }
    }
}
