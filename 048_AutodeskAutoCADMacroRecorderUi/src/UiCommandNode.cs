/*
 * Presents a recorded command step in the macro tree. Its label is the command's display name when
 * one is set, and its icon key is fixed. Its context menu is rebuilt to offer delete plus
 * inserting a message or base point. Base point insertion is offered only when the command sits
 * directly under an IMacroBaseNode parent.
 */
using System;
using Autodesk.AutoCAD.Windows;
using MenuItem = System.Windows.Controls.MenuItem;
using Autodesk.AutoCAD.MacroRecorder;
using System.Windows.Controls;

namespace Autodesk.AutoCAD.MacroRecorderUi
{
    public class UiCommandNode : BaseUiNode
    {
        #region Constructor
        
        public UiCommandNode( INode node ) : base( node ) {}

        #endregion

        public override void PopulateContextMenu( ref ContextMenu contextMenu )
        {
            base.PopulateContextMenu( ref contextMenu );

            // The base menu is still populated first, but its items are then cleared so only the
            // entries below appear.
            contextMenu.Items.Clear();

            contextMenu.Items.Add( CopyMenuItem( (MenuItem)Module.Resources[ "itemDelete" ] ) );
            contextMenu.Items.Add( new Separator() );
            contextMenu.Items.Add( CopyMenuItem( (MenuItem)Module.Resources[ "itemInsertMessage" ] ) );
            contextMenu.Items.Add( CopyMenuItem( (MenuItem)Module.Resources[ "itemInsertBasePoint" ] ) );
        }

        #region Properties

        public override string Label
        {
            get 
            {
                ICommandNode cmdNode = INode as ICommandNode;
                // An empty display name, or a node that is not an ICommandNode, falls back to the
                // base label.
                if (cmdNode != null && !String.IsNullOrEmpty(cmdNode.CommandNameDisplay))
                {
                    return cmdNode.CommandNameDisplay;
                }
                return base.Label; 
            }
            set{base.Label = value;}
        }

        public override string IconKey
        {
            get { return "treeCommand"; }
        }

        public override bool CanInsertBasePoint
        {
            get
            {
                if (m_iNode == null)
                {
                    return false;
                }

                // Unlike UiMacroNode, a command with no parent cannot take a base point; it must
                // sit directly under an IMacroBaseNode.
                if (m_iNode.Parent == null)
                {
                    return false;
                }

                if (m_iNode.Parent is IMacroBaseNode)
                {
                    return true;
                }

                return false;
            }
        }

        #endregion
    }
}
