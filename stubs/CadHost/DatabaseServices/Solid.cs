// Stand-in for the CAD system: a filled 2D solid of three or four corners.
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public class Solid : Entity
    {
        private Point3d[] corners;

        public Solid(Point3d pointer1, Point3d pointer2, Point3d pointer3)
        {
            corners = new[] { pointer1, pointer2, pointer3, pointer3 };
        }

        public Solid(Point3d pointer1, Point3d pointer2, Point3d pointer3, Point3d pointer4)
        {
            corners = new[] { pointer1, pointer2, pointer3, pointer4 };
        }

        public override void TransformBy(Matrix3d transform)
        {
            corners = System.Array.ConvertAll(corners, p => p.TransformBy(transform));
        }
    }
}
