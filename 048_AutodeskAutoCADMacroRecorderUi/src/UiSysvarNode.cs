namespace Autodesk.AutoCAD.MacroRecorderUi
{
    /// <summary>
    /// UI wrapper for Autodesk.AutoCAD.MacroRecorder.ISysvarNode
    /// </summary>
    public class UiSysvarNode : BaseUiNode
    {
        /// <summary>
        /// Wraps a system variable change; the label pairs the variable name with its new value.
        /// </summary>
        public UiSysvarNode(Autodesk.AutoCAD.MacroRecorder.INode node)
            : base(node)
        {
        }

        /// <summary>
        /// Label of the node = Name of the sysvar + new value.
        /// </summary>
        public override string Label
        {
            get
            {
                MacroRecorder.ISysvarNode sysvarNode = this.INode as MacroRecorder.ISysvarNode;
                // Both a non-empty Name and a non-null Value are needed, since Value.ToString()
                // would throw on null.
                if (sysvarNode != null && !string.IsNullOrEmpty(sysvarNode.Name) && sysvarNode.Value != null)
                {
                    // The format gets {0} as the name and {1} as the value's string form; for name
                    // "OSMODE" and value 0, both appear in the label.
                    return string.Format(LocalResources.SYSVAR_NODE_LABEL, sysvarNode.Name, sysvarNode.Value.ToString());
                }

                return base.Label;
            }
            set
            {
                // Shown only when Name or Value is missing.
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
                return "treeCommand";
            }
        }

        /// <summary>
        /// Disable Insert User Message for this Node.
        /// </summary>
        public override bool CanInsertUserMessage
        {
            get
            {
                // Always false, so a message never directly follows a sysvar step.
                return false;
            }
        }
    }
}
