// Stand-in for the CAD system: a circle: its centre, radius and normal.
using System;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.GraphicsInterface;

namespace Autodesk.AutoCAD.DatabaseServices
{
    /// <summary>
    /// Extents form a flat XY square at the centre's Z whatever the normal; AutoCAD bounds the
    /// circle in its tilted plane.
    /// </summary>
    public class Circle : Curve
    {
        public Circle()
        {
        }

        public Circle(Point3d center, Vector3d normal, double radius)
        {
            Center = center;
            Normal = normal.GetNormal();
            Radius = radius;
        }

        public Point3d Center { get; set; }

        public double Radius { get; set; }

        public Vector3d Normal { get; set; } = Vector3d.ZAxis;

        public override bool Closed => true;

        public override void TransformBy(Matrix3d transform)
        {
            Radius *= transform.GetScale();
            Center = Center.TransformBy(transform);
            Normal = Normal.TransformBy(transform).GetNormal();
        }

        public override Extents3d GeometricExtents => new Extents3d(new Point3d(Center.X - Radius, Center.Y - Radius, Center.Z), new Point3d(Center.X + Radius, Center.Y + Radius, Center.Z));

        public override bool WorldDraw(WorldDraw wd)
        {
            wd.Geometry.Circle(Center, Radius, Normal);
            return true;
        }
    }
}
