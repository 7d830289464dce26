// Stand-in for the CAD system: the graph of a drawing's external references: node 0 is the drawing
// itself, then one node for each external reference block.
using System.Collections.Generic;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class XrefGraph
    {
        private readonly List<XrefGraphNode> nodes;

        internal XrefGraph(List<XrefGraphNode> nodes)
        {
            this.nodes = nodes;
        }

        public int NumNodes => nodes.Count;

        public XrefGraphNode GetXrefNode(int index) => nodes[index];
    }
}
