// Stand-in for the CAD system: the dimension style table of a drawing.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class DimStyleTable : SymbolTable
    {
    }
}
