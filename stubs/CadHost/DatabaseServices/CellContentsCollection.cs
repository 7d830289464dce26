// Stand-in for the CAD system: the contents of a table cell.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public class CellContentsCollection : System.Collections.Generic.List<CellContent>
    {
    }
}
