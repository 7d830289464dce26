// Stand-in for the CAD system: the drawing's block table (model space and the block definitions).
namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class BlockTable : SymbolTable
    {
    }
}
