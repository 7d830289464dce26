// Stand-in for the CAD system: a line between two points.
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.GraphicsInterface;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class Line : Curve
    {
        public Line()
        {
        }

        public Line(Point3d pointer1, Point3d pointer2)
        {
            StartPoint = pointer1;
            EndPoint = pointer2;
        }

        public Vector3d Normal { get; set; } = Vector3d.ZAxis;

        public double Length => StartPoint.DistanceTo(EndPoint);

        public override void TransformBy(Matrix3d transform)
        {
            StartPoint = StartPoint.TransformBy(transform);
            EndPoint = EndPoint.TransformBy(transform);
            Normal = Normal.TransformBy(transform).GetNormal();
        }

        public override Extents3d GeometricExtents
        {
            get
            {
                var e = new Extents3d(StartPoint, StartPoint);
                e.AddPoint(EndPoint);
                return e;
            }
        }

        public override bool WorldDraw(WorldDraw wd)
        {
            wd.Geometry.Polyline(new Point3dCollection(new[] { StartPoint, EndPoint }), Normal, System.IntPtr.Zero);
            return true;
        }
    }
}
