// Stand-in for the CAD system: a mesh of rows and columns of vertices.
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public class PolygonMesh : Entity
    {
        private Point3d[] vertices;

        public PolygonMesh(PolyMeshType pType, int mSize, int nSize, Point3dCollection vertices, bool isMClosed, bool isNClosed)
        {
            this.vertices = new Point3d[vertices.Count];
            vertices.CopyTo(this.vertices, 0);
        }

        public override void TransformBy(Matrix3d transform)
        {
            vertices = System.Array.ConvertAll(vertices, p => p.TransformBy(transform));
        }
    }
}
