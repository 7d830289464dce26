// Stand-in for the CAD system: the evaluation graph of a dynamic block: its nodes (parameters, actions,
// tables) by node id.
using System;
using System.Collections.Generic;
using System.Linq;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public class EvalGraph : DBObject
    {
        internal SortedDictionary<uint, ObjectId> Nodes { get; } = new SortedDictionary<uint, ObjectId>();

        public Array GetAllNodes() => Nodes.Keys.ToArray();

        public DBObject GetNode(uint nodeId, OpenMode mode, Transaction transaction)
        {
            if (!Nodes.TryGetValue(nodeId, out ObjectId id))
                throw new Autodesk.AutoCAD.Runtime.Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.KeyNotFound);
            return transaction.GetObject(id, mode);
        }

        internal uint NodeOf(ObjectId id) => Nodes.First(n => n.Value == id).Key;
    }
}
