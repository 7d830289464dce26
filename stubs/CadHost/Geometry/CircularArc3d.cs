// Stand-in for the CAD system: a circular arc of the geometry library.
using System;
namespace Autodesk.AutoCAD.Geometry
{
    /// <summary>
    /// Keeps only the centre, radius, normal, reference vector and the two angles; the library's
    /// arc also has StartPoint, EndPoint and curve queries, which this stub lacks.
    /// </summary>
    public class CircularArc3d : Curve3d
    {
        /// <summary>The arc through three points.</summary>
        public CircularArc3d(Point3d startPoint, Point3d secondPoint, Point3d endPoint)
        {
            Vector3d a = startPoint.GetVectorTo(secondPoint), b = startPoint.GetVectorTo(endPoint);
            Vector3d n = a.CrossProduct(b);
            if (n.Length < 1e-12)
                throw new Autodesk.AutoCAD.Runtime.Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.InvalidInput);
            double d = 2 * n.DotProduct(n);
            Vector3d c = (b.CrossProduct(n) * a.DotProduct(a) + n.CrossProduct(a) * b.DotProduct(b)) * (1 / d);
            Center = startPoint + c;
            Radius = c.Length;
            Normal = n.GetNormal();
            ReferenceVector = Normal.GetPerpendicularVector();
            var plane = new Plane(Center, Normal);
            double s = (startPoint - Center).AngleOnPlane(plane), m = (secondPoint - Center).AngleOnPlane(plane), e = (endPoint - Center).AngleOnPlane(plane);
            double span = Norm(e - s);
            StartAngle = s;
            EndAngle = s + span;
            if (Norm(m - s) > span)
            {
                // The second point lies the other way round: the arc runs the other way (the normal turns over).
                Normal = -Normal;
                ReferenceVector = Normal.GetPerpendicularVector();
                plane = new Plane(Center, Normal);
                StartAngle = (startPoint - Center).AngleOnPlane(plane);
                EndAngle = StartAngle + Norm((endPoint - Center).AngleOnPlane(plane) - StartAngle);
            }
        }

        private static double Norm(double a) => ((a % (2 * Math.PI)) + 2 * Math.PI) % (2 * Math.PI);

        public Point3d Center { get; }

        public double Radius { get; }

        public Vector3d Normal { get; }

        public Vector3d ReferenceVector { get; }

        public double StartAngle { get; }

        public double EndAngle { get; }
    }
}
