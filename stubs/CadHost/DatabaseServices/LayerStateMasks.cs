// Stand-in for the CAD system: which layer properties a layer state saves and restores.
namespace Autodesk.AutoCAD.DatabaseServices
{
    [System.Flags]
    public enum LayerStateMasks
    {
        None = 0,
        On = 1,
        Frozen = 2,
        Locked = 4,
        NewViewport = 0x10,
        CurrentViewport = 0x800,
    }
}
