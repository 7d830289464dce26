// Stand-in for the CAD system: the table of the model-space views (viewport records) of a drawing.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class ViewportTable : SymbolTable
    {
    }
}
