// Stand-in for the CAD system: a curve of the geometry library.

namespace Autodesk.AutoCAD.Geometry
{
    public abstract class Curve3d
    {
    }
}
