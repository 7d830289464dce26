// Stand-in for the CAD system: the drawing's layer table (layer "0" always in it).
namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class LayerTable : SymbolTable
    {
    }
}
