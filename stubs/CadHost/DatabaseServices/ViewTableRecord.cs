// Stand-in for the CAD system: a view (the current one: never in perspective here).
namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class ViewTableRecord : SymbolTableRecord
    {
        public bool PerspectiveEnabled { get; set; }
    }
}
