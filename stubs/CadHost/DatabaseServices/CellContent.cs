// Stand-in for the CAD system: one content of a table cell: a value at a text height.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public class CellContent
    {
        public CellContentTypes ContentTypes { get; set; } = CellContentTypes.Value;

        public double TextHeight { get; set; } = 0.18;

        public object Value { get; set; }
    }
}
