// Stand-in for the CAD system: how text-like geometry keeps its position.

namespace Autodesk.AutoCAD.GraphicsInterface
{
    public enum PositionBehavior
    {
        PositionWorld = 0,
        PositionScreen = 1,
    }
}
