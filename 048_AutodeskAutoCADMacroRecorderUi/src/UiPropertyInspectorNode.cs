/*
 * Shows a recorded property-inspector value, labelled with the property name and described by its
 * value plus a tooltip naming the property's category path. The tooltip is built once in the
 * constructor. The node has no context menu and allows no user message insertion.
 */
using System;
using Autodesk.AutoCAD.Windows;
using Autodesk.AutoCAD.MacroRecorder;
using System.Windows.Controls;

namespace Autodesk.AutoCAD.MacroRecorderUi
{
    public class UiPropertyInspectorNode : BaseUiNode
    {
        public UiPropertyInspectorNode(INode node) : base(node)
        {
            IPropertyInspectorNode propNode = node as IPropertyInspectorNode;
            
            // Both tooltips stay unset unless the node has non-empty categories and a non-empty
            // name.
            if (propNode != null && !String.IsNullOrEmpty(propNode.Categories) && !String.IsNullOrEmpty(propNode.Name))
            {
                ItalicExtendedToolTip = LocalResources.VALUE_FOR;

                string s = String.Format( "{0}",
                                          propNode.Categories + " : " + propNode.Name);

                // Tabs inside the category text become separators too: categories A\tB with name C
                // give A : B : C.
                ExtendedToolTip = s.Replace("\t", " : ");
             }
        }

        public override void PopulateContextMenu(ref ContextMenu contextMenu)
        {
            // The base menu is not populated, and any items already present are removed.
            contextMenu.Items.Clear();

            //This node does not get a context menu.
        }

        #region Properties

        public override string Label
        {
            get
            {
                IPropertyInspectorNode propNode = INode as IPropertyInspectorNode;
                if (propNode != null && !String.IsNullOrEmpty(propNode.Name))
                {
                    return propNode.Name;
                }
                return base.Label;
            }
            set{base.Label = value;}
        }

        public override string Description
        {
            get
            {
                IPropertyInspectorNode propNode = INode as IPropertyInspectorNode;
                if (propNode != null && !String.IsNullOrEmpty(propNode.ValueAsString))
                {
                    // The description is three lines: the value, the italic tooltip text, then the
                    // category path.
                    return string.Format("{0}\n{1}\n{2}", propNode.ValueAsString, ItalicExtendedToolTip, ExtendedToolTip);
                }
                return base.Description;
            }
        }

        public override string IconKey
        {
            get { return "treePropertyNode"; }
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
