// Stand-in for the CAD system: an ellipse.
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public class Ellipse : Curve
    {
        public Point3d Center { get; set; }

        public Vector3d MajorAxis { get; set; } = new Vector3d(1, 0, 0);

        public Vector3d Normal { get; set; } = Vector3d.ZAxis;

        public double RadiusRatio { get; set; } = 1;

        /// <summary>
        /// Copies only the fields below, unlike the CAD system, which copies the whole object.
        /// </summary>
        public void CopyFrom(Autodesk.AutoCAD.Runtime.RXObject source)
        {
            var e = (Ellipse)source;
            Center = e.Center;
            MajorAxis = e.MajorAxis;
            Normal = e.Normal;
            RadiusRatio = e.RadiusRatio;
            SetPropertiesFrom(e);
        }

        public override void TransformBy(Matrix3d transform)
        {
            Center = Center.TransformBy(transform);
            MajorAxis = MajorAxis.TransformBy(transform);
            Normal = Normal.TransformBy(transform).GetNormal();
        }
    }
}
