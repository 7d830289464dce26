// Stand-in for the CAD system: a transformation of world space (rotation and displacement).
using System;

namespace Autodesk.AutoCAD.Geometry
{
    public struct Matrix3d
    {
        // Row-major 3x3 linear part and translation.
        private readonly double[] m;
        private readonly Vector3d t;

        private Matrix3d(double[] linear, Vector3d translation)
        {
            m = linear;
            t = translation;
        }

        private double[] Linear => m ?? new double[] { 1, 0, 0, 0, 1, 0, 0, 0, 1 };

        public static Matrix3d Displacement(Vector3d vector)
        {
            return new Matrix3d(null, vector);
        }

        /// <summary>Rotation by angle (radians, right-handed) about the axis through center.</summary>
        public static Matrix3d Rotation(double angle, Vector3d axis, Point3d center)
        {
            Vector3d u = axis.GetNormal();
            double c = Math.Cos(angle), s = Math.Sin(angle), k = 1 - c;
            var r = new[]
            {
                c + u.X * u.X * k, u.X * u.Y * k - u.Z * s, u.X * u.Z * k + u.Y * s,
                u.Y * u.X * k + u.Z * s, c + u.Y * u.Y * k, u.Y * u.Z * k - u.X * s,
                u.Z * u.X * k - u.Y * s, u.Z * u.Y * k + u.X * s, c + u.Z * u.Z * k,
            };
            var rotated = Apply(r, new Vector3d(center.X, center.Y, center.Z));
            return new Matrix3d(r, new Vector3d(center.X - rotated.X, center.Y - rotated.Y, center.Z - rotated.Z));
        }

        private static Vector3d Apply(double[] r, Vector3d v)
        {
            return new Vector3d(r[0] * v.X + r[1] * v.Y + r[2] * v.Z, r[3] * v.X + r[4] * v.Y + r[5] * v.Z, r[6] * v.X + r[7] * v.Y + r[8] * v.Z);
        }

        internal Vector3d Transform(Vector3d v)
        {
            return Apply(Linear, v);
        }

        internal Point3d Transform(Point3d p)
        {
            Vector3d v = Apply(Linear, new Vector3d(p.X, p.Y, p.Z));
            return new Point3d(v.X + t.X, v.Y + t.Y, v.Z + t.Z);
        }
    }
}
