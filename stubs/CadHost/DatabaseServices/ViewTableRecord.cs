// Stand-in for the CAD system: a named view of the drawing (its name only; there is no screen).
namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class ViewTableRecord : SymbolTableRecord
    {
    }
}
