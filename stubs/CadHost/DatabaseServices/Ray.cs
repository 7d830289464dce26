// Stand-in for the CAD system: a ray from a point through another.
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public class Ray : Curve
    {
        public Point3d BasePoint { get; set; }

        public Point3d SecondPoint { get; set; }

        public override void TransformBy(Matrix3d transform)
        {
            BasePoint = BasePoint.TransformBy(transform);
            SecondPoint = SecondPoint.TransformBy(transform);
        }
    }
}
