// Stand-in for the CAD system: a point in world space.
using System.Globalization;

namespace Autodesk.AutoCAD.Geometry
{
    /// <summary>
    /// Covers only part of the library's point; members there such as GetAsVector, Add and
    /// MultiplyBy are not in this stub.
    /// </summary>
    public struct Point3d
    {
        public Point3d(double x, double y, double z)
        {
            X = x;
            Y = y;
            Z = z;
        }

        public static Point3d Origin => new Point3d(0, 0, 0);

        public double X { get; }

        public double Y { get; }

        public double Z { get; }

        public Vector3d GetVectorTo(Point3d point)
        {
            return new Vector3d(point.X - X, point.Y - Y, point.Z - Z);
        }

        /// <summary>Reads "x,y[,z]" (invariant numbers); false when the text is no point.</summary>
        internal static bool TryParse(string text, out Point3d point)
        {
            // The library has no such parser: it reads typed coordinates, and with two parts z
            // stays 0 from the zeroed array, so "(1,2)" gives (1,2,0).
            point = Origin;
            string[] parts = (text ?? "").Trim().Trim('(', ')').Split(',');
            var v = new double[3];
            if (parts.Length < 2 || parts.Length > 3)
                return false;
            for (int i = 0; i < parts.Length; i++)
                if (!double.TryParse(parts[i].Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, out v[i]))
                    return false;
            point = new Point3d(v[0], v[1], v[2]);
            return true;
        }

        public override string ToString()
        {
            return string.Format(CultureInfo.InvariantCulture, "({0},{1},{2})", X, Y, Z);
        }
    
        /// <summary>The point of the plane at those coordinates of the plane's own system.</summary>
        public Point3d(Plane plane, Point2d point)
            : this(0, 0, 0)
        {
            this = Matrix3d.PlaneToWorld(plane).Transform(new Point3d(point.X, point.Y, 0));
        }

        public Point3d(double[] xyz)
            : this(xyz[0], xyz[1], xyz.Length > 2 ? xyz[2] : 0)
        {
        }

        public static Point3d operator +(Point3d p, Vector3d v) => new Point3d(p.X + v.X, p.Y + v.Y, p.Z + v.Z);

        public static Point3d operator -(Point3d p, Vector3d v) => new Point3d(p.X - v.X, p.Y - v.Y, p.Z - v.Z);

        public static Vector3d operator -(Point3d a, Point3d b) => new Vector3d(a.X - b.X, a.Y - b.Y, a.Z - b.Z);

        public static bool operator ==(Point3d a, Point3d b) => a.X == b.X && a.Y == b.Y && a.Z == b.Z;

        public static bool operator !=(Point3d a, Point3d b) => !(a == b);

        public override bool Equals(object obj) => obj is Point3d p && p == this;

        public override int GetHashCode() => X.GetHashCode() ^ Y.GetHashCode() ^ Z.GetHashCode();

        public bool IsEqualTo(Point3d point) => DistanceTo(point) <= 1e-10;

        public double DistanceTo(Point3d point) => GetVectorTo(point).Length;

        public Point3d TransformBy(Matrix3d transform) => transform.Transform(this);

        public Point3d RotateBy(double angle, Vector3d vector, Point3d centerPoint) => Matrix3d.Rotation(angle, vector, centerPoint).Transform(this);

        /// <summary>The point in the plane's own coordinates (see Matrix3d.WorldToPlane).</summary>
        public Point2d Convert2d(Plane plane)
        {
            Point3d p = Matrix3d.WorldToPlane(plane).Transform(this);
            return new Point2d(p.X, p.Y);
        }
    }
}
