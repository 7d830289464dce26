// Stand-in for the CAD system: the graph of a drawing's external references: node 0 is the drawing
// itself, then one node for each external reference block.
using System.Collections.Generic;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class XrefGraph
    {
        internal List<XrefGraphNode> Nodes { get; } = new List<XrefGraphNode>();

        public int NumNodes => Nodes.Count;

        public XrefGraphNode GetXrefNode(int index) => Nodes[index];
    }
}
