// Stand-in for the CAD system: how text-like geometry keeps its direction.

namespace Autodesk.AutoCAD.GraphicsInterface
{
    public enum OrientationBehavior
    {
        OrientationWorld = 0,
        OrientationScreen = 1,
    }
}
