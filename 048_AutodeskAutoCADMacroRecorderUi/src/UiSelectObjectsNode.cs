/*
 * Shows a recorded object selection, including pickfirst nodes that the map also routes here, with
 * a fixed label rather than the entered value. Its icon marks inferred selection first, then
 * playback pickfirst, and otherwise a plain selection result. Its menu offers selection-specific
 * choices such as first pick, inferred selection and new selection.
 */
using Autodesk.AutoCAD.Windows;
using MenuItem = System.Windows.Controls.MenuItem;
using Autodesk.AutoCAD.MacroRecorder;
using Autodesk.AutoCAD.Internal;
using System.Windows.Controls;

namespace Autodesk.AutoCAD.MacroRecorderUi
{
    public class UiSelectObjectsNode : UiGetInputNode
    {
        public UiSelectObjectsNode(INode node) : base(node) {}

        public override void PopulateContextMenu( ref ContextMenu contextMenu )
        {
            base.PopulateContextMenu( ref contextMenu );

            // Items from UiGetInputNode are cleared so only the selection menu below remains.
            contextMenu.Items.Clear();

            contextMenu.Items.Add( CopyMenuItem( (MenuItem)Module.Resources[ "itemInsertMessage" ] ) );
            contextMenu.Items.Add( new Separator() );
            contextMenu.Items.Add( CopyMenuItem( (MenuItem)Module.Resources[ "itemRelativePoint" ] ) );
            contextMenu.Items.Add( new Separator() );
            contextMenu.Items.Add( CopyMenuItem( (MenuItem)Module.Resources[ "itemRequestInput" ] ) );
            contextMenu.Items.Add( CopyMenuItem( (MenuItem)Module.Resources[ "itemFirstPick" ] ) );
            contextMenu.Items.Add( CopyMenuItem( (MenuItem)Module.Resources[ "itemInferredSelection" ] ) );
            contextMenu.Items.Add( new Separator() );
            contextMenu.Items.Add( CopyMenuItem( (MenuItem)Module.Resources[ "itemNewSelection" ] ) );
        }

        #region Properties

        public override string Label
        {
            get
            {
                // Pickfirst nodes share this class, so they are told apart here by interface and
                // get the literal Pickfirst text as their label.
                if (INode is IPickfirstNode)
                {
                    return "Pickfirst";
                }

                return LocalResources.SELECT_OBJECTS_NODE_LABEL;
            }
            set{base.Label = value;}
        }

        public override string IconKey
        {
            get
            {
                ISelectObjectsNode node = INode as ISelectObjectsNode;

                if( DebugUtil.Verify( node != null ) )
                {
                    // Inferred selection is checked before playback pickfirst, so a node with both
                    // flags shows the inferred icon.
                    if( node.UseInferredSelection )
                    {
                        return "treeInferred";
                    }
                    else if( node.UsePlaybackPickfirst )
                    {
                        return "treePickFirst";
                    }
                }
                return "treeSelResult";
            }
        }
       
        #endregion
    }
}
