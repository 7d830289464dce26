/*
 * Shows a recorded point prompt, taking its label, description and edit behaviour from
 * UiGetInputNode and adding a relative-previous menu entry. Its icon key uses the base choice when
 * there is one and otherwise marks the point as relative or absolute.
 */
using Autodesk.AutoCAD.Windows;
using MenuItem = System.Windows.Controls.MenuItem;
using Autodesk.AutoCAD.MacroRecorder;
using System.Windows.Controls;

namespace Autodesk.AutoCAD.MacroRecorderUi
{
    public class UiGetPointNode : UiGetInputNode
    {
        public UiGetPointNode(INode node)
            : base(node)
        {
        }

        public override void PopulateContextMenu(ref ContextMenu contextMenu)
        {
            base.PopulateContextMenu(ref contextMenu);

            // Base items are cleared so this list replaces the input node's menu rather than
            // adding to it.
            contextMenu.Items.Clear();

            contextMenu.Items.Add(CopyMenuItem((MenuItem)Module.Resources["itemInsertMessage"]));
            contextMenu.Items.Add(CopyMenuItem((MenuItem)Module.Resources["itemRelativePrevious"]));
            contextMenu.Items.Add(new Separator());
            contextMenu.Items.Add(CopyMenuItem((MenuItem)Module.Resources["itemRequestInput"]));
            contextMenu.Items.Add(CopyMenuItem((MenuItem)Module.Resources["itemEditValue"]));
        }

        #region Properties

        public override string IconKey
        {
            get
            {
                IGetPointNode pointNode = INode as IGetPointNode;
                if (pointNode == null)
                {
                    return null;
                }

                // A non-null base key wins over the relative flag. For example, a point with a
                // none return status shows the prompt-and-keyword icon, while one whose mode is
                // unlisted and Relative is true shows treeRelative.
                string key = base.IconKey;
                if (key != null)
                {
                    return key;
                }

                if (pointNode.Relative)
                {
                    key = "treeRelative";
                }
                else
                {
                    key = "treeAbsolute";
                }

                return key;
            }
        }

        #endregion
    }
}
