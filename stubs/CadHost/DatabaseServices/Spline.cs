// Stand-in for the CAD system: a spline (its fit points).
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public class Spline : Curve
    {
        internal Point3dCollection FitPoints { get; set; } = new Point3dCollection();

        public void CopyFrom(Autodesk.AutoCAD.Runtime.RXObject source)
        {
            var s = (Spline)source;
            FitPoints = s.FitPoints;
            SetPropertiesFrom(s);
        }
    }
}
