// Stand-in for the CAD system: the kinds of tolerance for drawing curves as segments.

namespace Autodesk.AutoCAD.GraphicsInterface
{
    public enum DeviationType
    {
        MaxDevForCircle,
        MaxDevForCurve,
        MaxDevForBoundary,
        MaxDevForIsoline,
        MaxDevForFacet,
    }
}
