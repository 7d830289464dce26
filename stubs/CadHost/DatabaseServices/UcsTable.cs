// Stand-in for the CAD system: the user coordinate system table of a drawing.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class UcsTable : SymbolTable
    {
    }
}
