// Stand-in for the CAD system: a layer. The drawing has its layer "0" only, neither frozen nor locked.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class LayerTableRecord : SymbolTableRecord
    {
        public bool IsFrozen { get; set; }

        public bool IsLocked { get; set; }
    }
}
