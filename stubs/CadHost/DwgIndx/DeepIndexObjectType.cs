// Stand-in for the CAD system's drawing-indexing runtime: a kind of object that the deep index covers.
namespace Autodesk.AutoCAD.DwgIndx
{
    public class DeepIndexObjectType
    {
        public string SystemName { get; set; }

        public string FriendlyName { get; set; }

        public string CategoryName { get; set; }

        public bool IsContainer { get; set; }
    }
}
