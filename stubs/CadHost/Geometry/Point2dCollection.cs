// Stand-in for the CAD system: a list of points in a plane.
using System.Collections.ObjectModel;
namespace Autodesk.AutoCAD.Geometry
{
    public class Point2dCollection : Collection<Point2d>
    {
        public Point2dCollection()
        {
        }

        public Point2dCollection(int capacity)
        {
        }

        public Point2dCollection(Point2d[] points)
        {
            foreach (Point2d p in points)
                Add(p);
        }
    }
}
