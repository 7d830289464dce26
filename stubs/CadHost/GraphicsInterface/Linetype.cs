// Stand-in for the CAD system: the built-in line patterns.

namespace Autodesk.AutoCAD.GraphicsInterface
{
    public enum Linetype
    {
        Solid = 0,
        Dashed = 1,
        Dotted = 2,
    }
}
