// Stand-in for the CAD system: the template of a table style (its own title, header and total rows).
namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class TableTemplate : TableContent
    {
        public double GetRowHeight(int row) => 0.3;
    }
}
