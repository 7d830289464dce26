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

        /// <summary>
        /// In this stub a default Matrix3d, with a null array and zero translation, acts as the
        /// identity, unlike AutoCAD, where new Matrix3d() is the all-zero matrix and only
        /// Matrix3d.Identity is the identity.
        /// </summary>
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

        public static Matrix3d Identity => new Matrix3d();

        public static Matrix3d Scaling(double scaleAll, Point3d center)
        {
            var r = new[] { scaleAll, 0, 0, 0, scaleAll, 0, 0, 0, scaleAll };
            return new Matrix3d(r, new Vector3d(center.X * (1 - scaleAll), center.Y * (1 - scaleAll), center.Z * (1 - scaleAll)));
        }

        /// <summary>From the plane's own coordinates (its origin, the arbitrary-axis X and Y of its normal) to world.</summary>
        public static Matrix3d PlaneToWorld(Plane plane)
        {
            Vector3d z = plane.Normal, x = z.GetPerpendicularVector(), y = z.CrossProduct(x);
            return new Matrix3d(new[] { x.X, y.X, z.X, x.Y, y.Y, z.Y, x.Z, y.Z, z.Z }, new Vector3d(plane.PointOnPlane.X, plane.PointOnPlane.Y, plane.PointOnPlane.Z));
        }

        public static Matrix3d PlaneToWorld(Vector3d normal) => PlaneToWorld(new Plane(Point3d.Origin, normal));

        public static Matrix3d WorldToPlane(Plane plane) => PlaneToWorld(plane).Inverse();

        public static Matrix3d WorldToPlane(Vector3d normal) => PlaneToWorld(normal).Inverse();

        public static Matrix3d operator *(Matrix3d a, Matrix3d b) => a.PostMultiplyBy(b);

        public static bool operator ==(Matrix3d a, Matrix3d b)
        {
            double[] x = a.Linear, y = b.Linear;
            for (int i = 0; i < 9; i++)
                if (x[i] != y[i])
                    return false;
            return a.t.X == b.t.X && a.t.Y == b.t.Y && a.t.Z == b.t.Z;
        }

        public static bool operator !=(Matrix3d a, Matrix3d b) => !(a == b);

        public override bool Equals(object obj) => obj is Matrix3d m && m == this;

        public override int GetHashCode() => t.X.GetHashCode() ^ t.Y.GetHashCode();

        /// <summary>This transform after the given one: (this * right)(p) = this(right(p)).</summary>
        public Matrix3d PostMultiplyBy(Matrix3d right)
        {
            double[] a = Linear, b = right.Linear, r = new double[9];
            for (int i = 0; i < 3; i++)
                for (int j = 0; j < 3; j++)
                    r[i * 3 + j] = a[i * 3] * b[j] + a[i * 3 + 1] * b[3 + j] + a[i * 3 + 2] * b[6 + j];
            Vector3d bt = Apply(a, right.t);
            return new Matrix3d(r, new Vector3d(bt.X + t.X, bt.Y + t.Y, bt.Z + t.Z));
        }

        public Matrix3d PreMultiplyBy(Matrix3d left) => left.PostMultiplyBy(this);

        public Matrix3d Inverse()
        {
            double[] a = Linear;
            double det = a[0] * (a[4] * a[8] - a[5] * a[7]) - a[1] * (a[3] * a[8] - a[5] * a[6]) + a[2] * (a[3] * a[7] - a[4] * a[6]);
            if (det == 0)
                throw new Autodesk.AutoCAD.Runtime.Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.InvalidInput);
            var r = new[]
            {
                (a[4] * a[8] - a[5] * a[7]) / det, (a[2] * a[7] - a[1] * a[8]) / det, (a[1] * a[5] - a[2] * a[4]) / det,
                (a[5] * a[6] - a[3] * a[8]) / det, (a[0] * a[8] - a[2] * a[6]) / det, (a[2] * a[3] - a[0] * a[5]) / det,
                (a[3] * a[7] - a[4] * a[6]) / det, (a[1] * a[6] - a[0] * a[7]) / det, (a[0] * a[4] - a[1] * a[3]) / det,
            };
            Vector3d it = Apply(r, t);
            return new Matrix3d(r, new Vector3d(-it.X, -it.Y, -it.Z));
        }

        /// <summary>The scale of the transform: the length of its transformed X axis.</summary>
        public double GetScale() => Transform(new Vector3d(1, 0, 0)).Length;

        /// <summary>True when the three axes stay at right angles and of one length.</summary>
        public bool IsUniscaledOrtho()
        {
            Vector3d x = Transform(new Vector3d(1, 0, 0)), y = Transform(new Vector3d(0, 1, 0)), z = Transform(new Vector3d(0, 0, 1));
            double l = x.Length, e = 1e-10 * Math.Max(1, l * l);
            return Math.Abs(x.DotProduct(y)) < e && Math.Abs(y.DotProduct(z)) < e && Math.Abs(x.DotProduct(z)) < e
                && Math.Abs(y.Length - l) < 1e-10 * Math.Max(1, l) && Math.Abs(z.Length - l) < 1e-10 * Math.Max(1, l);
        }
    }
}
