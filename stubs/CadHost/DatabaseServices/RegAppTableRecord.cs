// Stand-in for the CAD system: an application registered for xdata.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class RegAppTableRecord : SymbolTableRecord
    {
    }
}
