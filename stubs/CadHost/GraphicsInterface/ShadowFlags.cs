// Stand-in for the CAD system: whether geometry casts and receives shadows.

namespace Autodesk.AutoCAD.GraphicsInterface
{
    [System.Flags]
    public enum ShadowFlags
    {
        ShadowsCastAndReceive = 0,
        ShadowsDoesNotCast = 1,
        ShadowsDoesNotReceive = 2,
        ShadowsIgnore = 3,
    }
}
