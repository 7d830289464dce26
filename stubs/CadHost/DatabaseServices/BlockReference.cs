// Stand-in for the CAD system: an insert of a block at a position, with its normal (the block's Z
// axis) and its rotation about that normal.
using System;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class BlockReference : Entity
    {
        public BlockReference(Point3d position, ObjectId blockTableRecord)
        {
            Position = position;
            BlockTableRecord = blockTableRecord;
        }

        public Point3d Position { get; set; }

        public Vector3d Normal { get; set; } = Vector3d.ZAxis;

        /// <summary>Radians about the normal, from the X axis of the normal's own coordinate system.</summary>
        internal double Rotation { get; set; }

        public ObjectId BlockTableRecord { get; }

        /// <summary>The values of the block's attributes, by tag.</summary>
        internal System.Collections.Generic.Dictionary<string, string> Attributes { get; private set; } = new System.Collections.Generic.Dictionary<string, string>();

        internal override void CopyCollections()
        {
            Attributes = new System.Collections.Generic.Dictionary<string, string>(Attributes);
        }

        /// <summary>The name of the block inserted.</summary>
        public string Name => ((BlockTableRecord)Database.GetObject(BlockTableRecord)).Name;

        public void TransformBy(Matrix3d transform)
        {
            Vector3d x = transform.Transform(Axes(Normal, Rotation));
            Position = transform.Transform(Position);
            Normal = transform.Transform(Normal).GetNormal();
            Vector3d ax = Axes(Normal, 0), ay = Normal.CrossProduct(ax);
            Rotation = Math.Atan2(x.DotProduct(ay), x.DotProduct(ax));
            if (Rotation < 0)
                Rotation += 2 * Math.PI;
        }

        /// <summary>The block's X direction: the arbitrary-axis X of the normal, turned by rotation.</summary>
        private static Vector3d Axes(Vector3d normal, double rotation)
        {
            Vector3d n = normal.GetNormal();
            Vector3d ax = (Math.Abs(n.X) < 1.0 / 64 && Math.Abs(n.Y) < 1.0 / 64 ? Vector3d.YAxis.CrossProduct(n) : Vector3d.ZAxis.CrossProduct(n)).GetNormal();
            Vector3d ay = n.CrossProduct(ax);
            return new Vector3d(ax.X * Math.Cos(rotation) + ay.X * Math.Sin(rotation),
                ax.Y * Math.Cos(rotation) + ay.Y * Math.Sin(rotation), ax.Z * Math.Cos(rotation) + ay.Z * Math.Sin(rotation));
        }
    }
}
