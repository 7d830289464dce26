// Stand-in for the CAD system: the drawing's view table (its named views).
namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class ViewTable : SymbolTable
    {
    }
}
