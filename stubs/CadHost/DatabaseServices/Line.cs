// Stand-in for the CAD system: a line. Drawing file record: LINE <handle> <layer> <start x,y,z> <end x,y,z>
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class Line : Entity
    {
        public Point3d StartPoint { get; set; }

        public Point3d EndPoint { get; set; }
    }
}
