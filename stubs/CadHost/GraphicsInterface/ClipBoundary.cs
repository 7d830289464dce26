// Stand-in for the CAD system: a clip boundary pushed for the geometry that follows.
using Autodesk.AutoCAD.Geometry;
namespace Autodesk.AutoCAD.GraphicsInterface
{
    public class ClipBoundary
    {
        public Point2dCollection Points { get; set; } = new Point2dCollection();
    }
}
