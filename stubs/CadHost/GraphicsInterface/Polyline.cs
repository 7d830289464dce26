// Stand-in for the CAD system: a polyline of the graphics system: its points and normal.
using Autodesk.AutoCAD.Geometry;
namespace Autodesk.AutoCAD.GraphicsInterface
{
    public class Polyline
    {
        public Polyline(Point3dCollection points, Vector3d normal, System.IntPtr subEntityMarker)
        {
            Points = points;
            Normal = normal;
        }

        public Point3dCollection Points { get; }

        public Vector3d Normal { get; }
    }
}
