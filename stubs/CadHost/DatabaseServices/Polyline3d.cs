// Stand-in for the CAD system: a 3D polyline through its vertices.
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public class Polyline3d : Curve
    {
        private Point3d[] vertices;

        /// <summary>
        /// Ignores polyType; AutoCAD keeps it as the polyline's type.
        /// </summary>
        public Polyline3d(Poly3dType polyType, Point3dCollection vertices, bool closed)
        {
            this.vertices = new Point3d[vertices.Count];
            vertices.CopyTo(this.vertices, 0);
            Closed = closed;
        }

        public override void TransformBy(Matrix3d transform)
        {
            vertices = System.Array.ConvertAll(vertices, p => p.TransformBy(transform));
        }
    }
}
