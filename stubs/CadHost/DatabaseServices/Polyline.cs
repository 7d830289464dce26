// Stand-in for the CAD system: a lightweight polyline: 2D vertices with bulges and widths, at an elevation in the plane of its normal.
using System;
using System.Collections.Generic;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.GraphicsInterface;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public class Polyline : Curve
    {
        private List<(Point2d Point, double Bulge, double StartWidth, double EndWidth)> vertices = new List<(Point2d, double, double, double)>();

        public Polyline()
        {
        }

        public Polyline(int vertices)
        {
        }

        public int NumberOfVertices => vertices.Count;

        public double Elevation { get; set; }

        public Vector3d Normal { get; set; } = Vector3d.ZAxis;

        public double Thickness { get; set; }

        public bool Plinegen { get; set; }

        public double ConstantWidth
        {
            // Returns the first vertex's start width whatever the others are; AutoCAD's property
            // throws when the widths are not all the same.
            get => vertices.Count == 0 ? 0 : vertices[0].StartWidth;
            set
            {
                for (int i = 0; i < vertices.Count; i++)
                    vertices[i] = (vertices[i].Point, vertices[i].Bulge, value, value);
            }
        }

        public void AddVertexAt(int index, Point2d pt, double bulge, double startWidth, double endWidth)
        {
            vertices.Insert(index, (pt, bulge, Math.Max(0, startWidth), Math.Max(0, endWidth)));
        }

        public Point2d GetPoint2dAt(int index) => vertices[index].Point;

        public Point3d GetPoint3dAt(int index) => Matrix3d.PlaneToWorld(Normal).Transform(new Point3d(vertices[index].Point.X, vertices[index].Point.Y, Elevation));

        public double GetBulgeAt(int index) => vertices[index].Bulge;

        public void SetBulgeAt(int index, double bulge) => vertices[index] = (vertices[index].Point, bulge, vertices[index].StartWidth, vertices[index].EndWidth);

        public double GetStartWidthAt(int index) => vertices[index].StartWidth;

        public double GetEndWidthAt(int index) => vertices[index].EndWidth;

        public override Point3d StartPoint => GetPoint3dAt(0);

        public override Point3d EndPoint => GetPoint3dAt(Closed ? 0 : vertices.Count - 1);

        /// <summary>Moves the vertices; a transform that turns the plane turns the normal with it.</summary>
        public override void TransformBy(Matrix3d transform)
        {
            var points = new List<Point3d>();
            for (int i = 0; i < vertices.Count; i++)
                points.Add(GetPoint3dAt(i).TransformBy(transform));
            double scale = transform.GetScale();
            Normal = Normal.TransformBy(transform).GetNormal();
            Matrix3d toPlane = Matrix3d.WorldToPlane(Normal);
            for (int i = 0; i < vertices.Count; i++)
            {
                Point3d p = toPlane.Transform(points[i]);
                vertices[i] = (new Point2d(p.X, p.Y), vertices[i].Bulge, vertices[i].StartWidth * scale, vertices[i].EndWidth * scale);
                Elevation = p.Z;
            }
        }

        /// <summary>
        /// Bounds only the vertices, leaving out how far an arc segment bulges and any width;
        /// AutoCAD's extents take in the whole curve.
        /// </summary>
        public override Extents3d GeometricExtents
        {
            get
            {
                if (vertices.Count == 0)
                    throw new Autodesk.AutoCAD.Runtime.Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.InvalidExtents);
                var e = new Extents3d(GetPoint3dAt(0), GetPoint3dAt(0));
                for (int i = 1; i < vertices.Count; i++)
                    e.AddPoint(GetPoint3dAt(i));
                return e;
            }
        }

        /// <summary>The straight segments as lines, the curved ones as arcs.</summary>
        public override void Explode(DBObjectCollection entitySet)
        {
            int n = Closed ? vertices.Count : vertices.Count - 1;
            for (int i = 0; i < n; i++)
            {
                Point3d a = GetPoint3dAt(i), b = GetPoint3dAt((i + 1) % vertices.Count);
                double bulge = vertices[i].Bulge;
                Entity e;
                if (bulge == 0)
                    e = new Line(a, b);
                else
                {
                    double angle = 4 * Math.Atan(bulge), chord = a.DistanceTo(b), radius = chord / (2 * Math.Sin(Math.Abs(angle) / 2));
                    Point3d mid = new Point3d((a.X + b.X) / 2, (a.Y + b.Y) / 2, (a.Z + b.Z) / 2);
                    Vector3d toCenter = Normal.CrossProduct(b - a).GetNormal() * (Math.Sign(bulge) * Math.Sqrt(Math.Max(0, radius * radius - chord * chord / 4)) * (Math.Abs(angle) > Math.PI ? -1 : 1));
                    Point3d c = mid + toCenter;
                    var plane = new Plane(c, Normal);
                    double sa = (a - c).AngleOnPlane(plane), ea = (b - c).AngleOnPlane(plane);
                    e = bulge > 0 ? new Arc(c, Normal, radius, sa, ea) : new Arc(c, Normal, radius, ea, sa);
                }
                e.SetPropertiesFrom(this);
                entitySet.Add(e);
            }
        }

        /// <summary>
        /// Draws straight segments between the vertices and ignores bulges and widths, where
        /// AutoCAD draws arcs and wide segments.
        /// </summary>
        public override bool WorldDraw(WorldDraw wd)
        {
            var points = new Point3dCollection();
            for (int i = 0; i < vertices.Count; i++)
                points.Add(GetPoint3dAt(i));
            if (Closed && vertices.Count > 0)
                points.Add(GetPoint3dAt(0));
            wd.Geometry.Polyline(points, Normal, System.IntPtr.Zero);
            return true;
        }

        internal override void CopyCollections()
        {
            vertices = new List<(Point2d, double, double, double)>(vertices);
        }
    }
}
