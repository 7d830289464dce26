// Stand-in for the CAD system's drawing-indexing runtime: a property that the indexer found on a
// drawing or on one of its objects (Id: the object's handle).
namespace Autodesk.AutoCAD.DwgIndx
{
    public class IndexObjectProperty : Property
    {
        public string Id { get; set; }

        public IndexObjectPropertyType Type { get; set; }
    }
}
