using System;
using Autodesk.AutoCAD.MacroRecorder;
using Autodesk.AutoCAD.Internal;

namespace Autodesk.AutoCAD.MacroRecorderUi
{
    /// <summary>
    /// this Node represents the user's continuation of the selectObjects.
    /// The node will be displayed as a select icon and the value after the 
    /// position will be the users selection entered after the continued prompt.
    /// </summary>
    public class UiSelectObjectsModeNode : UiGetInputNode
    {
        #region Constructor
        
        public UiSelectObjectsModeNode( INode node ) : base( node ) {}

        #endregion

        #region Properties

        /// <summary>
        /// Shows the continuation value the user entered, or the base label when there is none.
        /// </summary>
        public override string Label
        {
            get 
            {
                IGetInputNode inputNode = INode as IGetInputNode;
                if (inputNode != null)
                {
                    string value = inputNode.GetValueAsString(true);
                    if (!String.IsNullOrEmpty(value))
                    {
                        return value;
                    }
                }
                return base.Label; 
            }
            set{base.Label = value;}
        }

        /// <summary>
        /// Gets the prompt followed by the entered value
        /// </summary>
        public override string Description
        {
            get 
            {
                IGetInputNode inputNode = INode as IGetInputNode;

                if ( !DebugUtil.Verify( inputNode != null ) )
                {
                    return null;
                }

                return inputNode.PromptDisplay + inputNode.GetValueAsString( true );
            }
        }

        /// <summary>
        /// Always uses the selection icon whatever the input mode, overriding the input-node
        /// mapping.
        /// </summary>
        public override string IconKey
        {
            get { return "treeSelResult"; }
        }

        #endregion
    }
}
