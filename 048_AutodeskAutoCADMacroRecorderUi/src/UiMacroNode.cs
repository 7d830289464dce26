/*
 * Shows a whole recorded macro as the top tree node, labelled with the macro name and marked with
 * asterisks while it is being recorded in the current document. Its context menu covers playing,
 * renaming, copying, deleting, message and base point insertion, making all points relative and
 * properties. Base points can be inserted at the root or under an IMacroBaseNode parent.
 */
using System;
using Autodesk.AutoCAD.Windows;
using MenuItem = System.Windows.Controls.MenuItem;
using Autodesk.AutoCAD.MacroRecorder;
using System.Windows.Controls;

namespace Autodesk.AutoCAD.MacroRecorderUi
{
    using Autodesk.AutoCAD.Internal;

    public class UiMacroNode : BaseUiNode
    {
        #region Constructor
        
        public UiMacroNode(INode node) : base(node) { m_selected = false; }

        #endregion

        public override void PopulateContextMenu(ref ContextMenu contextMenu)
        {
            base.PopulateContextMenu(ref contextMenu);

            // The base items are cleared so only this macro-level menu is shown.
            contextMenu.Items.Clear();

            contextMenu.Items.Add(CopyMenuItem((MenuItem)Module.Resources["itemPlay"]));
            contextMenu.Items.Add(new Separator());
            contextMenu.Items.Add(CopyMenuItem((MenuItem)Module.Resources["itemDelete"]));
            contextMenu.Items.Add(CopyMenuItem((MenuItem)Module.Resources["itemRename"]));
            contextMenu.Items.Add(CopyMenuItem((MenuItem)Module.Resources["itemCopy"]));
            contextMenu.Items.Add(new Separator());
            contextMenu.Items.Add(CopyMenuItem((MenuItem)Module.Resources["itemInsertMessage"]));
            contextMenu.Items.Add(CopyMenuItem((MenuItem)Module.Resources["itemInsertBasePoint"]));
            contextMenu.Items.Add(CopyMenuItem((MenuItem)Module.Resources["itemAllRelative"]));
            contextMenu.Items.Add(new Separator());
            contextMenu.Items.Add(CopyMenuItem((MenuItem)Module.Resources["itemProperties"]));
        }

        #region Properties

        /// <summary>
        /// Recording is detected by matching names. This is true when the document is in Recording
        /// mode and its active macro has the same name. Missing document data, a missing macro or a
        /// node that is not an IMacroNode gives false.
        /// </summary>
        public bool IsRecording
        {
            get
            {
                IMacroNode macro = INode as IMacroNode;

                if (!DebugUtil.Verify(macro != null))
                {
                    return false;
                }

                UIDocData docData = UiServices.Instance().GetDocData();

                return docData != null && docData.Macro != null &&
                    docData.Mode == RecordingMode.Recording && docData.Macro.Name == macro.Name;
            }
        }

        public override string Label
        {
            get
            {
                IMacroNode macroNode = INode as IMacroNode;
                if (macroNode != null && !String.IsNullOrEmpty(macroNode.Name))
                {
                    // For a macro named Draw1 being recorded the label reads *Draw1*; otherwise
                    // the bare name is shown.
                    if (this.IsRecording)
                    {
                        return "*" + macroNode.Name + "*";
                    }
                    else
                    {
                        return macroNode.Name;
                    }
                }
                return base.Label;
            }
            set
            {
                base.Label = value;
            }
        }

        public override string Description
        {
            get
            {
                IMacroNode macroNode = INode as IMacroNode;
                // An empty MacroDescription falls back to the base description rather than showing
                // blank text.
                if (macroNode != null && !String.IsNullOrEmpty(macroNode.MacroDescription))
                {
                    return macroNode.MacroDescription;
                }
                return base.Description;
            }
        }

        public override string IconKey
        {
            get { return "treeTopNode"; }
        }

        public override bool CanInsertBasePoint
        {
            get
            {
                if (m_iNode == null)
                {
                    return false;
                }

                // A macro with no parent is a root and may take a base point, unlike
                // UiCommandNode, where a missing parent means no.
                if (m_iNode.Parent == null)
                {
                    return true;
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
