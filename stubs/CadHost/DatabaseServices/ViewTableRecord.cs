// Stand-in for the CAD system: a view, the current one (never in perspective here) or a named view of the drawing.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class ViewTableRecord : SymbolTableRecord
    {
        public bool PerspectiveEnabled { get; set; }
    }
}
