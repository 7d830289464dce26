using System.Windows.Forms;

namespace Autodesk.Windows.Forms
{
    public static class ControlExtensions
    {
        public static ScaleFactor2D FindContainerAbsoluteScaleFactor(this Control control)
        {
            // Falls back to the system factor, so the Value here is never null.
            return control.FindContainerAbsoluteScaleFactor(ScaleFactor2D.System).Value;
        }

        /// <summary>
        /// Walks up parents, menu source controls and drop-down owners, and returns the factor of
        /// the first container that has data, or the fallback if none does.
        /// </summary>
        public static ScaleFactor2D? FindContainerAbsoluteScaleFactor(this Control control, ScaleFactor2D? fallback)
        {
            // There may be a faster alternative to this function.
            // ONLY looping the Collection.Data and looking if (control and container DL.Attached) IsChildOf.
            for (Control parent = control; parent != null; parent = FindParent(parent))
                if (parent is ContainerControl ctnr)
                {
                    ContainerExtensionData data = ContainerExtensions.Collection.GetData(ctnr);
                    if (data != null)
                        return data.AbsoluteFactor;
                }

            return fallback;
        }

        // Probably can be unified with GetRelativeScaleFactor
        private static Control FindParent(Control control)
        {
            switch (control)
            {
                case ContextMenuStrip contextMenu: return contextMenu.SourceControl;
                // Drop-downs without a parent are followed through the owner of their owning item.
                case ToolStripDropDown dropDown: return dropDown.Parent ?? dropDown.OwnerItem?.Owner;
                default: return control.Parent;
            }
        }
    }
}
