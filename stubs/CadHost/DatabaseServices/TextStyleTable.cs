// Stand-in for the CAD system: the text style table of a drawing.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class TextStyleTable : SymbolTable
    {
    }
}
