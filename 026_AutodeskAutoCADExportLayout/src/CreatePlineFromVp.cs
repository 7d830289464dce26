using System;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.ExportLayout
{
    /// <summary>
    /// Builds a closed rectangular outline matching a viewport's frame.
    /// </summary>
    sealed internal class CreatePlineFromVp
    {
        /// <summary>
        /// Convert a viewport to a polyline.
        /// </summary>
        /// <param name="vp">The viewport to be converted.</param>
        /// <returns>The created polyline, or null if no viewport is given.</returns>
        public static Polyline CreatePolylineFromViewport(Viewport vp)
        {
            if (vp != null)
            {
                Polyline polyline = new Polyline();
                Point3d viewportCenter = vp.CenterPoint;
                double height = vp.Height;
                double width = vp.Width;

                // Corners come from the center and size; for example center (50,40), width 20 and
                // height 10 give (40,35) and (60,45).
                Point2d p1 = new Point2d(viewportCenter.X - width / 2, viewportCenter.Y - height / 2);
                Point2d p2 = new Point2d(viewportCenter.X + width / 2, viewportCenter.Y + height / 2);
                // Vertices go counter-clockwise from lower-left with zero bulge and zero widths,
                // so all edges are straight.
                polyline.AddVertexAt(0, p1, 0, 0, 0);
                polyline.AddVertexAt(1, new Point2d(p2.X, p1.Y), 0, 0, 0);
                polyline.AddVertexAt(2, p2, 0, 0, 0);
                polyline.AddVertexAt(3, new Point2d(p1.X, p2.Y), 0, 0, 0);
                polyline.Closed = true;
                polyline.Elevation = vp.Elevation;
                return polyline;
            }
            return null;
        }

        /// <summary>
        /// Set the properties on the new polyline based on the Viewports properties.
        /// </summary>
        /// <param name="polyline">The polyline.</param>
        /// <param name="vp">The viewport to be converted.</param>
        public static void SetPolylineProps(Polyline polyline, Viewport vp)
        {
            try
            {
                MatchProperties.Match(polyline, vp);
            }
            catch (Autodesk.AutoCAD.Runtime.Exception e)
            {
                // Only error status 22 from matching properties is tolerated; the polyline then
                // keeps its default properties.
                if (e.ErrorStatus != (Autodesk.AutoCAD.Runtime.ErrorStatus)22)
                {
                    throw e;
                }
                return;
            }
        }
    }
}
