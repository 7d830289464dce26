// Stand-in for the CAD system's action recorder module: a node of a macro's tree.
using System.Collections.Generic;

namespace Autodesk.AutoCAD.MacroRecorder
{
    public interface INode
    {
        IList<INode> Children { get; }

        string NodeId { get; }

        INode Parent { get; }

        bool Visible { get; }
    }
}
