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

        public static Matrix3d Identity => new Matrix3d(null, new Vector3d(0, 0, 0));

        /// <summary>This transform after the other: (a * b) applies b first.</summary>
        public static Matrix3d operator *(Matrix3d a, Matrix3d b)
        {
            double[] x = a.Linear, y = b.Linear, r = new double[9];
            for (int i = 0; i < 3; i++)
                for (int j = 0; j < 3; j++)
                    r[i * 3 + j] = x[i * 3] * y[j] + x[i * 3 + 1] * y[3 + j] + x[i * 3 + 2] * y[6 + j];
            Vector3d bt = Apply(x, b.t);
            return new Matrix3d(r, new Vector3d(bt.X + a.t.X, bt.Y + a.t.Y, bt.Z + a.t.Z));
        }

        public Matrix3d PostMultiplyBy(Matrix3d rightSide) => this * rightSide;

        public Matrix3d PreMultiplyBy(Matrix3d leftSide) => leftSide * this;

        public Matrix3d Inverse()
        {
            double[] a = Linear;
            double det = a[0] * (a[4] * a[8] - a[5] * a[7]) - a[1] * (a[3] * a[8] - a[5] * a[6]) + a[2] * (a[3] * a[7] - a[4] * a[6]);
            var r = new[]
            {
                (a[4] * a[8] - a[5] * a[7]) / det, (a[2] * a[7] - a[1] * a[8]) / det, (a[1] * a[5] - a[2] * a[4]) / det,
                (a[5] * a[6] - a[3] * a[8]) / det, (a[0] * a[8] - a[2] * a[6]) / det, (a[2] * a[3] - a[0] * a[5]) / det,
                (a[3] * a[7] - a[4] * a[6]) / det, (a[1] * a[6] - a[0] * a[7]) / det, (a[0] * a[4] - a[1] * a[3]) / det,
            };
            Vector3d rt = Apply(r, t);
            return new Matrix3d(r, new Vector3d(-rt.X, -rt.Y, -rt.Z));
        }

        public static Matrix3d Scaling(double scaleAll, Point3d center)
        {
            return new Matrix3d(new[] { scaleAll, 0, 0, 0, scaleAll, 0, 0, 0, scaleAll },
                new Vector3d(center.X * (1 - scaleAll), center.Y * (1 - scaleAll), center.Z * (1 - scaleAll)));
        }

        /// <summary>World coordinates into the plane's: its origin to 0,0,0 and its normal to the Z axis.</summary>
        public static Matrix3d WorldToPlane(Plane plane)
        {
            Vector3d n = plane.Normal.GetNormal();
            Vector3d ax = (System.Math.Abs(n.X) < 1.0 / 64 && System.Math.Abs(n.Y) < 1.0 / 64 ? Vector3d.YAxis.CrossProduct(n) : Vector3d.ZAxis.CrossProduct(n)).GetNormal();
            Vector3d ay = n.CrossProduct(ax);
            var r = new[] { ax.X, ax.Y, ax.Z, ay.X, ay.Y, ay.Z, n.X, n.Y, n.Z };
            Vector3d o = Apply(r, new Vector3d(plane.PointOnPlane.X, plane.PointOnPlane.Y, plane.PointOnPlane.Z));
            return new Matrix3d(r, new Vector3d(-o.X, -o.Y, -o.Z));
        }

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
