// Stand-in for the CAD system: a transformation of a plane (not used for geometry here).

namespace Autodesk.AutoCAD.Geometry
{
    public struct Matrix2d
    {
    }
}
