/*
 * Computes the box that Trimmer compares against a boundary. Multiline text does not use its own
 * extents; instead, a box is built from the text's location, actual width and actual height, and
 * it is rotated about the location when the text is rotated. Every other entity returns its
 * GeometricExtents unchanged.
 */
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.ExportLayout
{
    public sealed class GeometricExtentsCalculator
    {
        /// <summary>
        /// Treats Location as the top-left corner: the box spans X to X + width and Y − height to
        /// Y. For location (10, 20), width 5 and height 2, it runs from (10, 18) to (15, 20). A
        /// null argument gives the box from (−1, −1, −1) to (0, 0, 0).
        /// </summary>
        protected static Extents3d AccurateMTextExtents(MText? mtext)
        {
            Extents3d val = default(Extents3d);
            Point3d maxPoint = new Point3d(0.0, 0.0, 0.0);
            Point3d minPoint = new Point3d(-1.0, -1.0, -1.0);
            val.Set(minPoint, maxPoint);
            if (mtext != null)
            {
                double actualWidth = mtext.ActualWidth;
                double actualHeight = mtext.ActualHeight;
                Point3d location = mtext.Location;
                val.Set(location, location);
                double z = location.Z;
                double num = location.Y - actualHeight;
                double x = location.X;
                Point3d point = new Point3d(x, num, z);
                val.AddPoint(point);
                double z2 = location.Z;
                double y = location.Y;
                double num2 = location.X + actualWidth;
                Point3d point2 = new Point3d(num2, y, z2);
                val.AddPoint(point2);
                double z3 = location.Z;
                double num3 = location.Y - actualHeight;
                double num4 = location.X + actualWidth;
                Point3d point3 = new Point3d(num4, num3, z3);
                val.AddPoint(point3);
                double rotation = mtext.Rotation;
                // Rotations within 1e-6 radians of zero leave the box axis-aligned; otherwise the
                // box is transformed by a rotation of Rotation radians about Normal through the
                // location.
                if (rotation >= 1E-06 || rotation <= -0.000001)
                {
                    Vector3d normal = mtext.Normal;
                    Matrix3d val2 = Matrix3d.Rotation(rotation, normal, location);
                    val.TransformBy(val2);
                }
            }
            return val;
        }
    
        /// <summary>
        /// The extents of the entity; multiline text gets the box of its actual width and height.
        /// </summary>
        public static Extents3d GetGeometricExtents(Entity? entity)
        {
            if (entity is MText mtext)
            {
                return AccurateMTextExtents(mtext);
            }
            // GeometricExtents can throw for entities with no extents; CheckBoundingBoxContainment
            // in Trimmer catches AutoCAD runtime exceptions from this call and treats the entity
            // as on the boundary.
            return entity.GeometricExtents;
        }
}
}
