// Stand-in for the CAD system: the flags of the layer of drawn geometry.

namespace Autodesk.AutoCAD.GraphicsInterface
{
    [System.Flags]
    public enum LayerFlags
    {
        None = 0,
        Off = 1,
        Frozen = 2,
        Locked = 4,
    }
}
