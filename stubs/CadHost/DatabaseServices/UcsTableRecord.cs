// Stand-in for the CAD system: a named user coordinate system.
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class UcsTableRecord : SymbolTableRecord
    {
        public Point3d Origin { get; set; }
    }
}
