// Stand-in for the CAD system: a 3D solid. There is no modelling kernel: the solid keeps the shapes
// it was made from, as text, and its extents (an axis-aligned box in world space).
using System;
using System.Linq;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class Solid3d : Entity
    {
        internal string Shape { get; set; } = "";

        public override bool IsPlanar => false;

        internal Point3d Min { get; set; }

        internal Point3d Max { get; set; }

        public void CreateBox(double lengthAlongX, double lengthAlongY, double lengthAlongZ)
        {
            Make("box", lengthAlongX / 2, lengthAlongY / 2, lengthAlongZ / 2, lengthAlongX, lengthAlongY, lengthAlongZ);
        }

        public void CreateSphere(double radius)
        {
            Make("sphere", radius, radius, radius, radius);
        }

        /// <summary>A cone or cylinder along Z, centred on the origin.</summary>
        public void CreateFrustum(double height, double xRadius, double yRadius, double topXRadius)
        {
            double r = Math.Max(xRadius, topXRadius), ry = xRadius == 0 ? yRadius : Math.Max(yRadius, yRadius * topXRadius / xRadius);
            Make("frustum", r, ry, height / 2, height, xRadius, yRadius, topXRadius);
        }

        private void Make(string kind, double hx, double hy, double hz, params double[] sizes)
        {
            Shape = kind + "(" + string.Join(" ", sizes.Select(s => s.ToString(System.Globalization.CultureInfo.InvariantCulture))) + ")";
            Min = new Point3d(-hx, -hy, -hz);
            Max = new Point3d(hx, hy, hz);
        }

        /// <summary>Combines the other solid into this one; the other is left empty.</summary>
        public void BooleanOperation(BooleanOperationType operation, Solid3d solid)
        {
            Shape = "intersect(" + Shape + " " + solid.Shape + ")";
            Min = new Point3d(Math.Max(Min.X, solid.Min.X), Math.Max(Min.Y, solid.Min.Y), Math.Max(Min.Z, solid.Min.Z));
            Max = new Point3d(Math.Min(Max.X, solid.Max.X), Math.Min(Max.Y, solid.Max.Y), Math.Min(Max.Z, solid.Max.Z));
            solid.Shape = "";
            solid.Min = solid.Max = Point3d.Origin;
        }

        public override void TransformBy(Matrix3d transform)
        {
            var corners = new[] { Min.X, Max.X }.SelectMany(x => new[] { Min.Y, Max.Y }.SelectMany(y => new[] { Min.Z, Max.Z }.Select(z => transform.Transform(new Point3d(x, y, z))))).ToList();
            Min = new Point3d(corners.Min(p => p.X), corners.Min(p => p.Y), corners.Min(p => p.Z));
            Max = new Point3d(corners.Max(p => p.X), corners.Max(p => p.Y), corners.Max(p => p.Z));
        }
    }
}
