/*
 * Shows a point picked during object selection with the selection-result icon, no user message
 * insertion and a menu left as given.
 */
using Autodesk.AutoCAD.Windows;
using Autodesk.AutoCAD.MacroRecorder;
using System.Windows.Controls;

namespace Autodesk.AutoCAD.MacroRecorderUi
{
    public class UiSelectObjectsPointNode : UiGetPointNode
    {
        #region Constructor
        
        public UiSelectObjectsPointNode( INode node ) : base( node ) {}

        #endregion

        /// <summary>
        /// Neither base population nor clearing happens, so the passed menu keeps whatever items it
        /// already holds.
        /// </summary>
        public override void PopulateContextMenu( ref ContextMenu contextMenu )
        {
        }

        #region Properties

        public override string IconKey
        {
            get { return "treeSelResult"; }
        }

        public override bool CanInsertUserMessage
        {
            get { return false; }
        }

      
        #endregion
    }
}
