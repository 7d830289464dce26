// Stand-in for the CAD system: how text-like geometry keeps its size.

namespace Autodesk.AutoCAD.GraphicsInterface
{
    public enum ScaleBehavior
    {
        ScaleWorld = 0,
        ScaleScreen = 1,
    }
}
