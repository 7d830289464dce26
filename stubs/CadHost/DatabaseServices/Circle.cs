// Stand-in for the CAD system: a circle. Drawing file record: CIRCLE <handle> <layer> <center x,y,z> <radius>
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class Circle : Entity
    {
        public Point3d Center { get; set; }

        public double Radius { get; set; }
    }
}
