// Stand-in for the CAD system: a layer. The stand-in's drawings name layers on their entities only;
// a layer whose name starts with "LOCKED" is locked.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class LayerTableRecord : SymbolTableRecord
    {
        public bool IsLocked => (Name ?? "").StartsWith("LOCKED", System.StringComparison.OrdinalIgnoreCase);
    }
}
