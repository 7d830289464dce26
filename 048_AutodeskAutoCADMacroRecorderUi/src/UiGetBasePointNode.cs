/*
 * Shows a recorded base-point pick as a point node with its own fixed icon, which replaces the
 * icon choice of UiGetPointNode. Its menu adds Delete but drops the relative-previous entry.
 */
using Autodesk.AutoCAD.Windows;
using MenuItem = System.Windows.Controls.MenuItem;
using Autodesk.AutoCAD.MacroRecorder;
using System.Windows.Controls;

namespace Autodesk.AutoCAD.MacroRecorderUi
{
    public class UiGetBasePointNode : UiGetPointNode
    {
        #region Constructor

        public UiGetBasePointNode(INode node) : base(node) { }


        #endregion

        public override void PopulateContextMenu(ref ContextMenu contextMenu)
        {
            base.PopulateContextMenu(ref contextMenu);

            // The menus built by UiGetPointNode and its bases are cleared so only this list
            // remains.
            contextMenu.Items.Clear();

            contextMenu.Items.Add(CopyMenuItem((MenuItem)Module.Resources["itemDelete"]));
            contextMenu.Items.Add(CopyMenuItem((MenuItem)Module.Resources["itemInsertMessage"]));
            contextMenu.Items.Add(new Separator());
            contextMenu.Items.Add(CopyMenuItem((MenuItem)Module.Resources["itemRequestInput"]));
            contextMenu.Items.Add(CopyMenuItem((MenuItem)Module.Resources["itemEditValue"]));
        }

        #region Properties

        public override string IconKey
        {
            get { return "treeBasePoint"; }
        }

        #endregion
    }
}
