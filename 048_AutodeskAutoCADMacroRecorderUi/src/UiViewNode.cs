/*
 * Shows a recorded view change with a fixed localized label and icon, a menu offering delete and
 * message insertion, and user messages allowed.
 */
using Autodesk.AutoCAD.Windows;
using MenuItem = System.Windows.Controls.MenuItem;
using Autodesk.AutoCAD.MacroRecorder;
using System.Windows.Controls;

namespace Autodesk.AutoCAD.MacroRecorderUi
{
    public class UiViewNode : BaseUiNode
    {
        #region Constructor
        
        public UiViewNode( INode node ) : base( node ) {}

        #endregion

        public override void PopulateContextMenu( ref ContextMenu contextMenu )
        {
            base.PopulateContextMenu( ref contextMenu );

            // Base items are cleared so the menu holds only delete and insert message.
            contextMenu.Items.Clear();

            contextMenu.Items.Add( CopyMenuItem( (MenuItem)Module.Resources[ "itemDelete" ] ) );
            contextMenu.Items.Add( new Separator() );
            contextMenu.Items.Add( CopyMenuItem( (MenuItem)Module.Resources[ "itemInsertMessage" ] ) );
        }

        #region Properties

        public override string Label
        {
            // The label is always the localized view text; the setter forwards to the base, but
            // that does not change what this getter returns.
            get { return LocalResources.VIEW_NODE_LABEL; }
            set{base.Label = value;}
        }

        public override string IconKey
        {
            get { return "treeViewChanges"; }
        }

        public override bool CanInsertUserMessage
        {
            get { return true; }
        }

        #endregion
    }
}
