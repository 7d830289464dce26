// Stand-in for the CAD system: a row of a table.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class Row
    {
        public double Height { get; set; } = 0.3;

        public string Style { get; set; } = "";
    }
}
