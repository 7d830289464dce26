// Stand-in for the CAD system: a node of the external reference graph: its block (none for the host drawing).
namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class XrefGraphNode
    {
        internal XrefGraphNode(string name, ObjectId blockTableRecordId)
        {
            Name = name;
            BlockTableRecordId = blockTableRecordId;
        }

        public string Name { get; }

        public ObjectId BlockTableRecordId { get; }
    }
}
