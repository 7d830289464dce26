// Stand-in for the CAD system: the layer table of a drawing.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class LayerTable : SymbolTable
    {
    }
}
