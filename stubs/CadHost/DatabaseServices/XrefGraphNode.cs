// Stand-in for the CAD system: a drawing in the graph of external references.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class XrefGraphNode
    {
        public ObjectId BlockTableRecordId { get; internal set; }

        public XrefStatus XrefStatus { get; internal set; }

        public string Name { get; internal set; }
    }
}
