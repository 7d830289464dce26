// Stand-in for the CAD system: multiline text: its contents in a box at a location.
using System;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.GraphicsInterface;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public class MText : Entity
    {
        public Point3d Location { get; set; }

        public string Contents { get; set; } = "";

        public double TextHeight { get; set; } = 2.5;

        public double Width { get; set; }

        public double Rotation { get; set; }

        public Vector3d Normal { get; set; } = Vector3d.ZAxis;

        public Vector3d Direction
        {
            get => Matrix3d.PlaneToWorld(Normal).Transform(new Vector3d(Math.Cos(Rotation), Math.Sin(Rotation), 0));
            set => Rotation = value.AngleOnPlane(new Plane(Point3d.Origin, Normal));
        }

        public AttachmentPoint Attachment { get; set; } = AttachmentPoint.TopLeft;

        public ColumnType ColumnType { get; set; } = ColumnType.NoColumns;

        public int ColumnCount { get; set; } = 1;

        public double ColumnWidth { get; set; }

        public double ColumnGutterWidth { get; set; }

        public bool ColumnAutoHeight { get; set; } = true;

        private double[] columnHeights = new double[0];

        public double GetColumnHeight(int index) => index < columnHeights.Length ? columnHeights[index] : 0;

        public void SetColumnHeight(int index, double value)
        {
            if (index >= columnHeights.Length)
                Array.Resize(ref columnHeights, index + 1);
            columnHeights[index] = value;
        }

        public string TextStyleName { get; set; } = "Standard";

        public ObjectId TextStyleId
        {
            get => Database.Record(Database.TextStyleTableId, TextStyleName);
            set => TextStyleName = ((SymbolTableRecord)value.Database.GetObject(value)).Name;
        }

        /// <summary>
        /// Only \P breaks lines here. Unlike AutoCAD, which reads other MText format codes as
        /// formatting, this stub leaves them in the text, where they count as characters for the
        /// width.
        /// </summary>
        private string[] Lines => Contents.Replace("\\P", "\n").Split('\n');

        /// <summary>The longest line at 0.8 of the height a character, or the box width when that is given.</summary>
        public double ActualWidth
        {
            get
            {
                double w = 0;
                foreach (string line in Lines)
                    w = Math.Max(w, line.Length * TextHeight * 0.8);
                return Width > 0 ? Math.Min(Width, w) : w;
            }
        }

        /// <summary>The lines at 5/3 of the height each.</summary>
        public double ActualHeight => TextHeight + (Lines.Length - 1) * TextHeight * 5.0 / 3.0;

        /// <summary>
        /// Gives the contents as stored, because this stub keeps no fields to turn back into field
        /// codes.
        /// </summary>
        public string getMTextWithFieldCodes() => Contents;

        /// <summary>
        /// Does nothing here, unlike AutoCAD, which replaces the text's fields with their values.
        /// </summary>
        public void ConvertFieldToText()
        {
        }

        public void SetPropertiesFrom(MText other)
        {
            base.SetPropertiesFrom(other);
        }

        public override void TransformBy(Matrix3d transform)
        {
            Vector3d direction = Direction.TransformBy(transform);
            double scale = transform.GetScale();
            TextHeight *= scale;
            Width *= scale;
            Location = Location.TransformBy(transform);
            Normal = Normal.TransformBy(transform).GetNormal();
            Direction = direction;
        }

        public override Extents3d GeometricExtents
        {
            get
            {
                Vector3d x = Direction, y = Normal.CrossProduct(x);
                var e = new Extents3d(Location, Location);
                e.AddPoint(Location + x * ActualWidth);
                e.AddPoint(Location + y * -ActualHeight);
                e.AddPoint(Location + x * ActualWidth + y * -ActualHeight);
                return e;
            }
        }

        /// <summary>Each line as text, from the top down.</summary>
        public override bool WorldDraw(WorldDraw wd)
        {
            Vector3d x = Direction, y = Normal.CrossProduct(x);
            string[] lines = Lines;
            var style = new TextStyle { StyleName = TextStyleName, TextSize = TextHeight };
            for (int i = 0; i < lines.Length; i++)
                wd.Geometry.Text(Location + y * -(TextHeight + i * TextHeight * 5.0 / 3.0), Normal, x, lines[i], true, style);
            return true;
        }

        internal override void CopyCollections()
        {
            columnHeights = (double[])columnHeights.Clone();
        }
    }
}
