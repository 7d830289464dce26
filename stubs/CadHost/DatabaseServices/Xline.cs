// Stand-in for the CAD system: a construction line through two points.
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public class Xline : Curve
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
