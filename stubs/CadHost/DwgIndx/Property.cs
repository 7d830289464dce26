// Stand-in for the CAD system's drawing-indexing runtime: a property of the index payload.
namespace Autodesk.AutoCAD.DwgIndx
{
    public class Property
    {
        public string Moniker { get; set; }

        public string DisplayName { get; set; }

        public string Category { get; set; }

        public string Units { get; set; }

        public int Weight { get; set; }

        public object Value { get; set; }

        public bool Hidden { get; set; }

        public IndexPropertyProperties PropProperties { get; set; } = new IndexPropertyProperties();
    }
}
