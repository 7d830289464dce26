// Stand-in for the CAD system: a circular arc: centre, radius, normal and its angles (radians, counter-clockwise from the X axis of its plane).
using System;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.GraphicsInterface;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public class Arc : Curve
    {
        public Arc()
        {
        }

        public Arc(Point3d center, double radius, double startAngle, double endAngle)
            : this(center, Vector3d.ZAxis, radius, startAngle, endAngle)
        {
        }

        public Arc(Point3d center, Vector3d normal, double radius, double startAngle, double endAngle)
        {
            Center = center;
            Normal = normal.GetNormal();
            Radius = radius;
            StartAngle = Norm(startAngle);
            EndAngle = Norm(endAngle);
        }

        private static double Norm(double a) => ((a % (2 * Math.PI)) + 2 * Math.PI) % (2 * Math.PI);

        public Point3d Center { get; set; }

        public double Radius { get; set; }

        public Vector3d Normal { get; set; } = Vector3d.ZAxis;

        public double StartAngle { get; set; }

        public double EndAngle { get; set; }

        private Point3d At(double angle)
        {
            Vector3d x = Normal.GetPerpendicularVector(), y = Normal.CrossProduct(x);
            return Center + x * (Radius * Math.Cos(angle)) + y * (Radius * Math.Sin(angle));
        }

        public override Point3d StartPoint => At(StartAngle);

        public override Point3d EndPoint => At(EndAngle);

        public override void TransformBy(Matrix3d transform)
        {
            Point3d start = StartPoint.TransformBy(transform), end = EndPoint.TransformBy(transform);
            Radius *= transform.GetScale();
            Center = Center.TransformBy(transform);
            Normal = Normal.TransformBy(transform).GetNormal();
            var plane = new Plane(Center, Normal);
            StartAngle = (start - Center).AngleOnPlane(plane);
            EndAngle = (end - Center).AngleOnPlane(plane);
        }

        public override Extents3d GeometricExtents
        {
            get
            {
                var e = new Extents3d(StartPoint, StartPoint);
                double sweep = Norm(EndAngle - StartAngle);
                // Extents come from the start point and 64 evenly spaced points along the sweep,
                // so an extreme of the arc that falls between two samples is cut slightly short,
                // unlike AutoCAD, which gives the arc's exact bounding box.
                for (int i = 1; i <= 64; i++)
                    e.AddPoint(At(StartAngle + sweep * i / 64));
                return e;
            }
        }

        public override bool WorldDraw(WorldDraw wd)
        {
            wd.Geometry.CircularArc(Center, Radius, Normal, StartPoint - Center, Norm(EndAngle - StartAngle), ArcType.ArcSimple);
            return true;
        }
    }
}
