// Stand-in for the CAD system: a polyline as a geometry curve: its points.
using System;
using System.Linq;
namespace Autodesk.AutoCAD.Geometry
{
    public class PolylineCurve3d : Curve3d
    {
        private readonly Point3d[] points;

        public PolylineCurve3d(Point3dCollection points)
        {
            this.points = points.ToArray();
        }

        /// <summary>True, with the plane, when all the points lie in one plane (any plane through a line; none for fewer than two points).</summary>
        public bool IsPlanar(out Plane plane)
        {
            plane = null;
            if (points.Length < 2)
                return false;
            Vector3d first = points[0].GetVectorTo(points[1]), normal = new Vector3d(0, 0, 0);
            foreach (Point3d p in points.Skip(2))
            {
                normal = first.CrossProduct(points[0].GetVectorTo(p));
                if (normal.Length > 1e-10)
                    break;
            }
            if (normal.Length <= 1e-10)
                normal = first.GetPerpendicularVector();
            var candidate = new Plane(points[0], normal);
            if (points.Any(p => Math.Abs(candidate.GetSignedDistanceTo(p)) > 1e-8))
                return false;
            plane = candidate;
            return true;
        }
    }
}
