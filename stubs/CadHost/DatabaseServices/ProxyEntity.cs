// Stand-in for the CAD system: an object of a class that no loaded application defines: its class name and the graphics it was saved with (a polyline through its points).
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.GraphicsInterface;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public class ProxyEntity : Entity
    {
        internal string OriginalClassName { get; set; }

        internal Point3dCollection Graphics { get; private set; } = new Point3dCollection();

        public GraphicsMetafileType GraphicsMetafileType => Graphics.Count == 0 ? GraphicsMetafileType.NoMetafile : GraphicsMetafileType.FullGraphics;

        public override Extents3d GeometricExtents
        {
            get
            {
                var e = new Extents3d();
                foreach (Point3d p in Graphics)
                    e.AddPoint(p);
                return e;
            }
        }

        public override bool WorldDraw(WorldDraw wd)
        {
            if (Graphics.Count > 1)
                wd.Geometry.Polyline(Graphics, Vector3d.ZAxis, System.IntPtr.Zero);
            return true;
        }

        internal override void CopyCollections()
        {
            var copy = new Point3dCollection();
            foreach (Point3d p in Graphics)
                copy.Add(p);
            Graphics = copy;
        }
    }
}
