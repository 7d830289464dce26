/*
 * A tree view that keeps its own list of selected nodes, _nodeList, and paints those nodes
 * highlighted, while the control's built-in selection is always cancelled in OnBeforeSelect.
 * Clicks update the list. A plain click selects one node, and Ctrl adds a sibling of the current
 * selection or, on a left click, removes a selected node. Shift selects the sibling range from the
 * last clicked node, together with every descendant. Up and Down move a single selection with
 * wrap-around, passing through the click handler, and ValidateSelections drops nodes that are no
 * longer in the tree before drawing, key handling, clicks and every SelectedNodes access.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.Runtime.InteropServices;

namespace Autodesk.AutoCAD.DataExtractionWizard
{
    public class MultiSelTreeView : System.Windows.Forms.TreeView
    {
        /// <summary>
        /// GetKeyState returns a negative value while the key is held down, which is how the
        /// handlers below test for Ctrl and Shift.
        /// </summary>
        [DllImport("user32.dll", EntryPoint = "GetKeyState")]
        static extern short GetKeyState(int nVirtKey);

        /// <summary>
        /// Anchor for Shift-click ranges; it is set after every click, including the synthetic
        /// clicks raised by the arrow keys.
        /// </summary>
        TreeNode lastClickedNode = null;
        const int VK_CONTROL = 0x11;
        const int VK_SHIFT   = 0x10;

        /// <summary>
        /// The selection itself, in the order the nodes were added; SelectedNodes hands out this
        /// same list object, not a copy.
        /// </summary>
        private System.Collections.Generic.List<TreeNode> _nodeList = new System.Collections.Generic.List<TreeNode>();
        /// <summary>
        /// Scratch list that SelectNode fills with one node and all its descendants; it is cleared
        /// before each node of a Shift range.
        /// </summary>
        private System.Collections.Generic.List<TreeNode> selectedNodes = new System.Collections.Generic.List<TreeNode>();

        /// <summary>
        /// Owner drawing sends every node through OnDrawNode, where selected nodes get their
        /// highlight colours.
        /// </summary>
        public MultiSelTreeView()
        {
            // Set the owner draw property.
            this.DrawMode = TreeViewDrawMode.OwnerDrawAll;
        }

        /// <summary>
        /// Gives selected nodes the system highlight colour pair and resets all other nodes to
        /// empty colours, then lets the default renderer draw using those colours.
        /// </summary>
        protected override void OnDrawNode(DrawTreeNodeEventArgs e)
        {
            ValidateSelections();

            // A colour is set only when it changes: Mono's tree repaints the node on each set, even of
            // the same colour, so this paint would ask for the next one without end.
            if (_nodeList.Contains(e.Node))
            {
                if (e.Node.BackColor != SystemColors.Highlight)
                    e.Node.BackColor = SystemColors.Highlight;
                if (e.Node.ForeColor != SystemColors.HighlightText)
                    e.Node.ForeColor = SystemColors.HighlightText;
            }
            else if (!e.Node.BackColor.IsEmpty || !e.Node.ForeColor.IsEmpty)
            {
                e.Node.BackColor = Color.Empty;
                e.Node.ForeColor = Color.Empty;
            }

            // The default drawing is kept; only the node colours decide how a selected node looks.
            e.DrawDefault = true;

            // Call the base OnDrawNode method.
            base.OnDrawNode(e);
        }

        protected override void OnKeyDown(System.Windows.Forms.KeyEventArgs e)
        {
            ValidateSelections();

            System.Windows.Forms.TreeNode nextNode = null;
            if (e.KeyCode == System.Windows.Forms.Keys.Up)
            {
                // Up with nothing selected picks the last root node; otherwise it moves to the
                // node above the last selected entry, and wraps to the deepest last descendant of
                // the last root when there is none.
                if (_nodeList.Count == 0)
                {
                    if (this.Nodes.Count > 0)
                    {
                        nextNode = this.Nodes[this.Nodes.Count-1];
                        _nodeList.Add(nextNode);
                    }
                }
                else
                {
                    // A multi-selection collapses to a single node: Up moves from the last entry
                    // and Down from the first.
                    System.Windows.Forms.TreeNode node = _nodeList[_nodeList.Count-1].PrevVisibleNode;
                    // if there's no previous visible node then we wrap around
                    if (null == node)
                    {
                        if (this.Nodes.Count > 0)
                        {
                            node = this.Nodes[this.Nodes.Count-1];
                            // go to last visible node of last root node
                            while (null != node.LastNode)
                            {
                                node = node.LastNode;
                            }
                        }
                    }
                    _nodeList.Clear();
                    _nodeList.Add(node);
                    nextNode = node;
                }

                Invalidate();
            }
            else if (e.KeyCode == System.Windows.Forms.Keys.Down)
            {
                if (_nodeList.Count == 0)
                {
                    if (this.Nodes.Count > 0)
                    {
                        nextNode = this.Nodes[0];
                        _nodeList.Add(nextNode);
                    }
                }
                else
                {
                    // Down wraps to the first root node, unlike Up, which wraps to the deepest
                    // node.
                    System.Windows.Forms.TreeNode node = _nodeList[0].NextVisibleNode;
                    // If there's no next visible node then we wrap around
                    if (null == node)
                    {
                        if (this.Nodes.Count > 0)
                        {
                            node = this.Nodes[0];
                        }
                    }

                    _nodeList.Clear();
                    _nodeList.Add(node);
                    nextNode = node;
                }

                Invalidate();
            }

            if (null != nextNode)
            {
                // The move is reported as a left click. OnNodeMouseClick still reads the real key
                // state, so a plain arrow replaces the selection while Shift with an arrow selects
                // a range from the last clicked node.
                this.OnNodeMouseClick(
                    new TreeNodeMouseClickEventArgs(nextNode, System.Windows.Forms.MouseButtons.Left,
                    1, nextNode.Bounds.X, Bounds.Y));
            }
            
            base.OnKeyDown(e);

            if (null != nextNode)
            {
                // Scrolls the new node into view after the base key handling has run.
                nextNode.EnsureVisible();
            }
        }

        // Select the sub-branch of the tree.
        void SelectNode(TreeNode node)
        {
            // Adds the node and then, depth first, every descendant to selectedNodes, whether or
            // not the node is expanded; for example a node with two leaf children adds three
            // entries.
            if (null == node)
            {
                return;
            }

            selectedNodes.Add(node);

            if ((null == node.Nodes) || (node.Nodes.Count == 0))
            {
                return;
            }

            foreach (TreeNode childNode in node.Nodes)
            {
                SelectNode(childNode);
            }
        }

        /// <summary>
        /// Works out the new _nodeList from the modifier keys, then repaints only the nodes whose
        /// selected state changed.
        /// </summary>
        protected override void OnNodeMouseClick(TreeNodeMouseClickEventArgs e)
        {
            ValidateSelections();

            // Note that the Control key works with any combination mouse event.
            short ctrlState = GetKeyState(VK_CONTROL);
            short shiftState = GetKeyState(VK_SHIFT);

            // Snapshot of the old selection, compared with the new one below to decide which node
            // bounds to invalidate.
            System.Collections.Generic.List<TreeNode> nodeListSave = new System.Collections.Generic.List<TreeNode>();
            nodeListSave.AddRange(_nodeList.ToArray());

            // Ctrl without Shift toggles; Ctrl and Shift held together fall through to the
            // plain-click branch.
            if ((ctrlState < 0) && (shiftState >= 0))
            {
                // Check to see if the node exist already in the selected nodes collection.
                if (_nodeList.Contains(e.Node))
                {
                    // A node is removed only on a left click; a right click on a selected node
                    // leaves it selected.
                    if (e.Button == System.Windows.Forms.MouseButtons.Left)
                    {
                        _nodeList.Remove(e.Node);
                    }
                }
                else
                {
                    // Allow multiple node selection only for the same
                    // parent. Multiple selection across the parent nodes
                    // will create an erratic behavior.
                    if (_nodeList.Count < 1 || e.Node.Parent == _nodeList[0].Parent)
                    {
                        // For example, with two children of A selected, a Ctrl-click on a child of
                        // B is ignored.
                        _nodeList.Add(e.Node);
                    }
                }
            }
            else if ((ctrlState >= 0) && (shiftState < 0))
            {
                // Shift always replaces the selection; with no anchor, or an anchor under a
                // different parent, the selection ends up empty.
                _nodeList.Clear();
                // If the last clicked node and current clicked node have the same parent
                // then continue, else ignore.
                if ((null != lastClickedNode) && (e.Node.Parent == lastClickedNode.Parent))
                {
                    // Range bounds come from sibling indices; for example an anchor at index 4 and
                    // a click at index 1 select nodes 1 to 4, each with its descendants.
                    TreeNode firstNode = (e.Node.Index > lastClickedNode.Index) ? lastClickedNode : e.Node;
                    TreeNode lastNode = (e.Node.Index < lastClickedNode.Index) ? lastClickedNode : e.Node;

                    for (TreeNode node=firstNode; (null != node) && node.Index < lastNode.Index+1; node=node.NextNode)
                    {
                        selectedNodes.Clear();

                        SelectNode(node);

                        foreach (TreeNode selNode in selectedNodes)
                        {
                            _nodeList.Add(selNode);
                        }
                    }
                }
            }
            else
            {
                // A plain click, or one with both Ctrl and Shift, selects just the clicked node.
                _nodeList.Clear();
                _nodeList.Add(e.Node);
            }

            base.OnNodeMouseClick(e);

            // Repaints the nodes that left the selection, then those that joined it; nodes whose
            // state did not change are not invalidated.
            foreach (TreeNode node in nodeListSave)
            {
                if (!_nodeList.Contains(node))
                {
                    Invalidate(node.Bounds);
                }
            }

            foreach (TreeNode node in _nodeList)
            {
                if (!nodeListSave.Contains(node))
                {
                    Invalidate(node.Bounds);
                }
            }

            lastClickedNode = e.Node;
        }

        protected override void OnBeforeSelect(TreeViewCancelEventArgs e)
        {
            // Cancelling here means the TreeView's own selection never changes, so only _nodeList
            // marks what is selected.
            e.Cancel = true;
        }

        /// <summary>
        /// Hides the base SelectedNode for this type: it returns a node only when exactly one is
        /// selected, and setting it replaces the whole selection, with null clearing it.
        /// </summary>
        public System.Windows.Forms.TreeNode SelectedNode
        {
            get
            {
                if (SelectedNodes.Count == 1)
                {
                    return SelectedNodes[0];
                }
                return null;
            }
            set
            {
                SelectedNodes.Clear();
                if (null != value)
                {
                    SelectedNodes.Add(value);
                }
            }
        }

        /// <summary>
        /// Removes entries whose chain of parents never reaches a root node of this tree, such as
        /// nodes removed from the tree or added from elsewhere.
        /// </summary>
        private void ValidateSelections()
        {
            // Copy the selected nodes that are both
            // in the SelectedNodes list and still existing
            // in _Nodes list.
            System.Collections.Generic.List<int> deleted = new System.Collections.Generic.List<int>();

            int index = 0;
            foreach (TreeNode node in _nodeList)
            {
                TreeNode parent = node;
                while (null != parent)
                {
                    if (Nodes.Contains(parent))
                        break;
                    else
                        parent = parent.Parent;
                }

                if (null == parent)
                    deleted.Add(index);

                ++index;
            }

            // Indices are removed from highest to lowest so that earlier removals do not shift
            // later ones; removing index 1 before index 3 would delete the wrong node.
            deleted.Reverse();
            foreach (int deletenode in deleted)
                _nodeList.RemoveAt(deletenode);
        }

        /// <summary>
        /// The getter returns the live list, so callers that edit it change the selection directly;
        /// the setter adopts the list it is given and prunes it.
        /// </summary>
        public System.Collections.Generic.List<System.Windows.Forms.TreeNode> SelectedNodes
        {
            get
            {
                ValidateSelections();
                return _nodeList;
            }
            set
            {
                _nodeList = value;
                ValidateSelections();
            }
        }
    }
}
