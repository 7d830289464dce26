// Stand-in for the CAD system: a direction in world space.
using System;
using System.Globalization;

namespace Autodesk.AutoCAD.Geometry
{
    public struct Vector3d
    {
        public Vector3d(double x, double y, double z)
        {
            X = x;
            Y = y;
            Z = z;
        }

        public static Vector3d YAxis => new Vector3d(0, 1, 0);

        public static Vector3d ZAxis => new Vector3d(0, 0, 1);

        public double X { get; }

        public double Y { get; }

        public double Z { get; }

        public double Length => Math.Sqrt(X * X + Y * Y + Z * Z);

        public Vector3d GetNormal()
        {
            double l = Length;
            return l == 0 ? this : new Vector3d(X / l, Y / l, Z / l);
        }

        public double DotProduct(Vector3d v)
        {
            return X * v.X + Y * v.Y + Z * v.Z;
        }

        public Vector3d CrossProduct(Vector3d v)
        {
            return new Vector3d(Y * v.Z - Z * v.Y, Z * v.X - X * v.Z, X * v.Y - Y * v.X);
        }

        /// <summary>The angle between the two directions, 0 to pi.</summary>
        public double GetAngleTo(Vector3d vector)
        {
            double l = Length * vector.Length;
            return l == 0 ? 0 : Math.Acos(Math.Max(-1, Math.Min(1, DotProduct(vector) / l)));
        }

        /// <summary>A unit vector at right angles to this one: Z x this, or Y x this when this lies near the Z axis.</summary>
        public Vector3d GetPerpendicularVector()
        {
            Vector3d u = GetNormal();
            return (Math.Abs(u.X) < 1.0 / 64 && Math.Abs(u.Y) < 1.0 / 64 ? YAxis.CrossProduct(u) : ZAxis.CrossProduct(u)).GetNormal();
        }

        public override string ToString()
        {
            return string.Format(CultureInfo.InvariantCulture, "({0},{1},{2})", X, Y, Z);
        }
    
        public static Vector3d XAxis => new Vector3d(1, 0, 0);

        public static Vector3d operator *(Vector3d v, double s) => new Vector3d(v.X * s, v.Y * s, v.Z * s);

        public static Vector3d operator +(Vector3d a, Vector3d b) => new Vector3d(a.X + b.X, a.Y + b.Y, a.Z + b.Z);

        public static Vector3d operator -(Vector3d v) => new Vector3d(-v.X, -v.Y, -v.Z);

        public Vector3d TransformBy(Matrix3d transform) => transform.Transform(this);

        /// <summary>The angle of the vector's projection in the plane, from the plane's X axis, 0 to 2 pi.</summary>
        public double AngleOnPlane(Plane plane)
        {
            Vector3d x = plane.Normal.GetPerpendicularVector(), y = plane.Normal.CrossProduct(x);
            double a = Math.Atan2(DotProduct(y), DotProduct(x));
            return a < 0 ? a + 2 * Math.PI : a;
        }
}
}
