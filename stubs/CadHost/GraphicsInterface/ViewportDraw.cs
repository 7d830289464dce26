// Stand-in for the CAD system: the drawing context of a drawable in one viewport.
using System;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.GraphicsInterface
{
    public abstract class ViewportDraw : CommonDraw
    {
        public abstract ViewportGeometry Geometry { get; }
        public abstract bool IsValidId(IntPtr id);
        public abstract int SequenceNumber { get; }
        public abstract Viewport Viewport { get; }
        public abstract ObjectId ViewportObjectId { get; }
    }
}
