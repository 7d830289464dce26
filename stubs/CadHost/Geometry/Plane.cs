// Stand-in for the CAD system: a plane through a point, with its normal.
namespace Autodesk.AutoCAD.Geometry
{
    public sealed class Plane
    {
        public Plane(Point3d origin, Vector3d normal)
        {
            PointOnPlane = origin;
            Normal = normal;
        }

        public Point3d PointOnPlane { get; }

        public Vector3d Normal { get; }
    }
}
