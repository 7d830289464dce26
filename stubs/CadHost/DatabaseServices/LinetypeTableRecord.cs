// Stand-in for the CAD system: a linetype (its name alone).
namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class LinetypeTableRecord : SymbolTableRecord
    {
    }
}
