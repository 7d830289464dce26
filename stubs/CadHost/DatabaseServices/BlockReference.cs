// Stand-in for the CAD system: an insert of a block at a position, with its normal (the block's Z
// axis) and its rotation about that normal.
using System;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.GraphicsInterface;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public class BlockReference : Entity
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

        public ObjectId BlockTableRecord { get; set; }

        /// <summary>The name of the block inserted.</summary>
        public string Name => ((BlockTableRecord)Database.GetObject(BlockTableRecord)).Name;

        public override void TransformBy(Matrix3d transform)
        {
            Vector3d x = transform.Transform(Axes(Normal, Rotation));
            Position = transform.Transform(Position);
            ScaleFactors = new Scale3d(ScaleFactors.X * transform.GetScale(), ScaleFactors.Y * transform.GetScale(), ScaleFactors.Z * transform.GetScale());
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

        public Scale3d ScaleFactors { get; set; } = new Scale3d(1);

        public UnitsValue BlockUnit { get; set; }

        /// <summary>The block that holds the reference.</summary>
        public ObjectId BlockId => OwnerId;

        public AttributeCollection AttributeCollection { get; private set; } = new AttributeCollection();

        /// <summary>From the block's coordinates to world: scaled (by the X factor), turned about the normal, on the normal's plane, at the position.</summary>
        public Matrix3d BlockTransform
        {
            set
            {
                // The position and normal of the transform; its rotation about the normal and its scale (of the X axis).
                Position = value.Transform(Point3d.Origin);
                Normal = value.Transform(Vector3d.ZAxis).GetNormal();
                Vector3d x = value.Transform(new Vector3d(1, 0, 0));
                ScaleFactors = new Scale3d(x.Length);
                Vector3d ax = Axes(Normal, 0), ay = Normal.CrossProduct(ax);
                Rotation = Math.Atan2(x.DotProduct(ay), x.DotProduct(ax));
                if (Rotation < 0)
                    Rotation += 2 * Math.PI;
            }
            get
            {
                Vector3d x = Axes(Normal, Rotation), z = Normal.GetNormal();
                Matrix3d toWorld = Matrix3d.PlaneToWorld(new Plane(Position, z));
                Vector3d planeX = z.GetPerpendicularVector();
                double angle = Math.Atan2(x.DotProduct(z.CrossProduct(planeX)), x.DotProduct(planeX));
                return toWorld * Matrix3d.Rotation(angle, Vector3d.ZAxis, Point3d.Origin) * Matrix3d.Scaling(ScaleFactors.X, Point3d.Origin);
            }
        }

        public Matrix3d CompoundObjectTransform => BlockTransform;

        /// <summary>Copies of the block's entities, placed as the reference shows them.</summary>
        public override void Explode(DBObjectCollection entitySet)
        {
            var block = (BlockTableRecord)Database.GetObject(BlockTableRecord);
            foreach (ObjectId id in block)
            {
                var e = (Entity)Database.GetObject(id);
                if (e is AttributeDefinition)
                    continue;
                var copy = (Entity)e.Clone();
                copy.TransformBy(BlockTransform);
                entitySet.Add(copy);
            }
        }

        public override Extents3d GeometricExtents
        {
            get
            {
                var all = new DBObjectCollection();
                Explode(all);
                var e = new Extents3d();
                foreach (DBObject o in all)
                    e.AddExtents(((Entity)o).GeometricExtents);
                return e;
            }
        }

        public override bool WorldDraw(WorldDraw wd)
        {
            wd.Geometry.PushModelTransform(BlockTransform);
            foreach (ObjectId id in (BlockTableRecord)Database.GetObject(BlockTableRecord))
                wd.Geometry.Draw(Database.GetObject(id));
            wd.Geometry.PopModelTransform();
            return true;
        }

        internal override void CopyCollections()
        {
            AttributeCollection old = AttributeCollection;
            AttributeCollection = new AttributeCollection();
            AttributeCollection.AddRange(old);
        }
    }
}
