// Stand-in for the CAD system: the table of the applications registered for xdata.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class RegAppTable : SymbolTable
    {
    }
}
