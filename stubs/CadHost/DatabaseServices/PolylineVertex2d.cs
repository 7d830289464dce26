// Stand-in for the CAD system: a vertex of a 2D polyline of the older kind.
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public class PolylineVertex2d : Entity
    {
        public Point3d Position { get; set; }

        public double Bulge { get; set; }
    }
}
