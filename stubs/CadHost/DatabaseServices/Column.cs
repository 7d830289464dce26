// Stand-in for the CAD system: a column of a table.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class Column
    {
        public double Width { get; set; } = 2.5;
    }
}
