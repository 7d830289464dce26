// Stand-in for the CAD system: the drawing's linetype table (ByLayer, ByBlock and Continuous always in it).
namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class LinetypeTable : SymbolTable
    {
    }
}
