// Stand-in for the CAD system: a plane through a point, with its normal.

namespace Autodesk.AutoCAD.Geometry
{
    /// <summary>
    /// Only an origin, a unit normal and signed distance here; the library's plane offers more.
    /// </summary>
    public sealed class Plane
    {
        public Plane()
            : this(Point3d.Origin, Vector3d.ZAxis)
        {
        }

        public Plane(Point3d origin, Vector3d normal)
        {
            Set(origin, normal);
        }

        public Point3d PointOnPlane { get; private set; }

        public Vector3d Normal { get; private set; }

        public void Set(Point3d point, Vector3d normal)
        {
            PointOnPlane = point;
            Normal = normal.GetNormal();
        }

        public double GetSignedDistanceTo(Point3d point) => PointOnPlane.GetVectorTo(point).DotProduct(Normal);
    }
}
