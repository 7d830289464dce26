/*
 * Shows a recorded modal dialog step, titled by the dialog's title, with a fixed icon and no user
 * message insertion. Its menu and CanRequestUserInput both depend on whether the dialog can be
 * automated. A dialog that cannot be automated gets an empty menu and no request-input option.
 */
using System;
using Autodesk.AutoCAD.Windows;
using MenuItem = System.Windows.Controls.MenuItem;
using Autodesk.AutoCAD.MacroRecorder;
using System.Windows.Controls;

namespace Autodesk.AutoCAD.MacroRecorderUi
{
    public class UiModalDialogNode : BaseUiNode
    {
        #region Constructor
        
        public UiModalDialogNode( INode node ) : base( node ) {}

        #endregion

        public override void PopulateContextMenu( ref ContextMenu contextMenu )
        {
            base.PopulateContextMenu( ref contextMenu );

            contextMenu.Items.Clear();

            IModalDialogNode dialogNode = INode as IModalDialogNode;

            // This condition matches CanRequestUserInput below; keep the two in step so the menu
            // entry and the flag agree.
            if (dialogNode != null && dialogNode.CanAutomated)
            {
                contextMenu.Items.Add(CopyMenuItem((MenuItem)Module.Resources["itemRequestInput"]));
            }
        }

        #region Properties

        public override string Label
        {
            get
            {
                IModalDialogNode dialogNode = INode as IModalDialogNode;
                // A missing or empty title falls back to the base label.
                if (dialogNode != null && !String.IsNullOrEmpty(dialogNode.Title))
                {
                    return dialogNode.Title;
                }
                return base.Label;
            }
            set{base.Label = value;}
        }

        public override string IconKey
        {
            get { return "treeDialogNode"; }
        }

        public override bool CanRequestUserInput
        {
            get
            {
                IModalDialogNode dialogNode = INode as IModalDialogNode;
                return (dialogNode != null && dialogNode.CanAutomated);
            }
        }

        public override bool CanInsertUserMessage
        {
            get
            {
                return false;
            }
        }
        #endregion
    }
}
