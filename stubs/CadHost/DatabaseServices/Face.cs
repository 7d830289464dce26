// Stand-in for the CAD system: a 3D face of three or four corners.
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public class Face : Entity
    {
        private Point3d[] corners;

        /// <summary>
        /// The edge visibility flags are ignored here, while the CAD system keeps them for each
        /// edge.
        /// </summary>
        public Face(Point3d pointer1, Point3d pointer2, Point3d pointer3, bool e0vis, bool e1vis, bool e2vis, bool e3vis)
        {
            corners = new[] { pointer1, pointer2, pointer3, pointer3 };
        }

        public Face(Point3d pointer1, Point3d pointer2, Point3d pointer3, Point3d pointer4, bool e0vis, bool e1vis, bool e2vis, bool e3vis)
        {
            corners = new[] { pointer1, pointer2, pointer3, pointer4 };
        }

        public override void TransformBy(Matrix3d transform)
        {
            corners = System.Array.ConvertAll(corners, p => p.TransformBy(transform));
        }
    }
}
