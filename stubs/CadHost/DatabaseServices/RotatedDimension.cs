// Stand-in for the CAD system: a linear dimension at an angle: the distance between two points measured along it.
using System;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public class RotatedDimension : Dimension
    {
        public RotatedDimension()
        {
        }

        /// <summary>
        /// The dimensionStyle argument is ignored here; AutoCAD gives the dimension that style.
        /// </summary>
        public RotatedDimension(double rotation, Point3d line1Point, Point3d line2Point, Point3d dimensionLinePoint, string dimensionText, ObjectId dimensionStyle)
        {
            Rotation = rotation;
            XLine1Point = line1Point;
            XLine2Point = line2Point;
            DimLinePoint = dimensionLinePoint;
            DimensionText = dimensionText ?? "";
        }

        public double Rotation { get; set; }

        public Point3d XLine1Point { get; set; }

        public Point3d XLine2Point { get; set; }

        public Point3d DimLinePoint { get; set; }

        public string DimensionText { get; set; } = "";

        private Vector3d Along => new Vector3d(Math.Cos(Rotation), Math.Sin(Rotation), 0);

        public override double Measurement => Math.Abs((XLine2Point - XLine1Point).DotProduct(Along)) * Dimlfac;

        public override void TransformBy(Matrix3d transform)
        {
            Vector3d along = Along.TransformBy(transform);
            XLine1Point = XLine1Point.TransformBy(transform);
            XLine2Point = XLine2Point.TransformBy(transform);
            DimLinePoint = DimLinePoint.TransformBy(transform);
            Rotation = Math.Atan2(along.Y, along.X);
        }

        /// <summary>Two extension lines from the points to the dimension line, the dimension line, and the measurement above its middle.</summary>
        internal override DBObjectCollection Picture()
        {
            // No arrowheads, extension-line offsets or extensions are drawn, unlike AutoCAD's
            // dimension graphics.
            Vector3d u = Along;
            Point3d p1 = XLine1Point + u * (DimLinePoint - XLine1Point).DotProduct(u), p2 = XLine2Point + u * (DimLinePoint - XLine2Point).DotProduct(u);
            Vector3d off1 = DimLinePoint - p1, off2 = DimLinePoint - p2;
            Point3d d1 = XLine1Point + off1, d2 = XLine2Point + off2;
            var text = new DBText
            {
                TextString = DimensionText.Length > 0 ? DimensionText.Replace("<>", Format()) : Format(),
                Height = Dimtxt * Dimscale,
                Rotation = Rotation,
                TextStyleName = TextStyleName,
            };
            Point3d mid = new Point3d((d1.X + d2.X) / 2, (d1.Y + d2.Y) / 2, (d1.Z + d2.Z) / 2);
            Vector3d up = Vector3d.ZAxis.CrossProduct(u);
            text.Position = mid + up * (Dimtxt * Dimscale * 0.5) - u * (text.TextString.Length * text.Height * 0.4);
            return new DBObjectCollection { new Line(XLine1Point, d1), new Line(XLine2Point, d2), new Line(d1, d2), text };
        }

        /// <summary>
        /// Rounds to at most four decimals and drops trailing zeros; AutoCAD formats by the style's
        /// precision and zero suppression.
        /// </summary>
        private string Format() => Math.Round(Measurement, 4).ToString("0.####", System.Globalization.CultureInfo.InvariantCulture);
    }
}
