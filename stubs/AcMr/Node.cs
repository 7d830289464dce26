// Stand-in for the CAD system's action recorder module: a node of a macro's tree; its id is its type's full name.
using System.Collections.Generic;
using System.Collections.ObjectModel;

namespace Autodesk.AutoCAD.MacroRecorder
{
    public abstract class Node : INode
    {
        protected Node()
        {
            Children = new NodeCollection(this);
        }

        public IList<INode> Children { get; }

        public string NodeId => GetType().FullName;

        public INode Parent { get; private set; }

        public bool Visible => true;

        /// <summary>The children of a node: a node put in takes it as its parent.</summary>
        private sealed class NodeCollection : Collection<INode>
        {
            private readonly Node owner;

            internal NodeCollection(Node owner)
            {
                this.owner = owner;
            }

            protected override void InsertItem(int index, INode item)
            {
                if (item is Node node)
                    node.Parent = owner;
                base.InsertItem(index, item);
            }
        }
    }
}
