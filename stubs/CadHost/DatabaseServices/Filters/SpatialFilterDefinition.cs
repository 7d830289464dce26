// Stand-in for the CAD system: the clip boundary of a block reference: points in the plane of a normal at an elevation, with front and back clipping.
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.DatabaseServices.Filters
{
    public struct SpatialFilterDefinition
    {
        private readonly Point2d[] points;

        public SpatialFilterDefinition(Point2dCollection points, Vector3d normal, double elevation, double frontClip, double backClip, bool enabled)
        {
            this.points = new Point2d[points.Count];
            points.CopyTo(this.points, 0);
            Normal = normal;
            Elevation = elevation;
            FrontClip = frontClip;
            BackClip = backClip;
            Enabled = enabled;
        }

        public Point2dCollection GetPoints() => new Point2dCollection(points ?? new Point2d[0]);

        public Vector3d Normal { get; }

        public double Elevation { get; }

        public double FrontClip { get; }

        public double BackClip { get; }

        public bool Enabled { get; }
    }
}
