// Stand-in for the CAD system: a line of text at a position, with its height and rotation.
using System;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.GraphicsInterface;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public class DBText : Entity
    {
        public Point3d Position { get; set; }

        public Point3d AlignmentPoint { get; set; }

        public double Height { get; set; } = 2.5;

        public double Rotation { get; set; }

        public double Oblique { get; set; }

        public double WidthFactor { get; set; } = 1;

        public string TextString { get; set; } = "";

        public Vector3d Normal { get; set; } = Vector3d.ZAxis;

        public TextHorizontalMode HorizontalMode { get; set; }

        public TextVerticalMode VerticalMode { get; set; }

        public bool IsMirroredInX { get; set; }

        public bool IsMirroredInY { get; set; }

        public string TextStyleName { get; set; } = "Standard";

        public ObjectId TextStyleId
        {
            get => Database.Record(Database.TextStyleTableId, TextStyleName);
            set => TextStyleName = ((SymbolTableRecord)value.Database.GetObject(value)).Name;
        }

        /// <summary>The text has no fields here: its string is its text already.</summary>
        public void ConvertFieldToText()
        {
        }

        private Vector3d Direction => Matrix3d.PlaneToWorld(Normal).Transform(new Vector3d(Math.Cos(Rotation), Math.Sin(Rotation), 0));

        public override void TransformBy(Matrix3d transform)
        {
            Vector3d direction = Direction.TransformBy(transform);
            Height *= transform.GetScale();
            Position = Position.TransformBy(transform);
            AlignmentPoint = AlignmentPoint.TransformBy(transform);
            Normal = Normal.TransformBy(transform).GetNormal();
            Rotation = direction.AngleOnPlane(new Plane(Point3d.Origin, Normal));
        }

        /// <summary>A box of the text's height and its width (0.8 of the height a character, times the width factor).</summary>
        public override Extents3d GeometricExtents
        {
            get
            {
                Vector3d x = Direction, y = Normal.CrossProduct(x);
                // Width is estimated as 0.8 of the height per character (at least one), times the
                // width factor, where AutoCAD measures the font: height 2.5, text AB and factor 1
                // give 4.
                double w = Height * 0.8 * WidthFactor * Math.Max(1, TextString.Length);
                var e = new Extents3d(Position, Position);
                e.AddPoint(Position + x * w);
                e.AddPoint(Position + y * Height);
                e.AddPoint(Position + x * w + y * Height);
                return e;
            }
        }

        public override bool WorldDraw(WorldDraw wd)
        {
            var style = new TextStyle { StyleName = TextStyleName, TextSize = Height, XScale = WidthFactor, ObliquingAngle = Oblique };
            wd.Geometry.Text(Position, Normal, Direction, TextString, true, style);
            return true;
        }
    }
}
