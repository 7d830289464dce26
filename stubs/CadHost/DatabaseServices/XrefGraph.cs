// Stand-in for the CAD system: the external references of a drawing: the drawing itself (node 0), then each xref block.
using System.Collections.Generic;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public class XrefGraph
    {
        internal List<XrefGraphNode> Nodes { get; } = new List<XrefGraphNode>();

        public int NumNodes => Nodes.Count;

        public XrefGraphNode GetXrefNode(int index) => Nodes[index];
    }
}
