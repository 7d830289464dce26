using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using System;

namespace Autodesk.AutoCAD.ExportLayout
{
    /// <summary>
    /// Contains a set of tools designed
    /// to determine whether an entity
    /// in MS is visible in certain viewport
    /// </summary>
    internal sealed class VisibilityChecker
    {
        /// <summary>
        /// Epsilon value to use in visibility checks
        /// </summary>
        static double _epsilon = 1e-10;

        /// <summary>
        /// Returns sub-set of objectsCollection - visible objects
        /// </summary>
        /// <param name="objectsCollection">collection of entities</param>
        /// <param name="viewportId">view port</param>
        /// <param name="vpTransformMatrix">transformation matrix of the view port</param>
        public static ObjectIdCollection GetVisibleObjects(ObjectIdCollection objectsCollection,
                                                           ObjectId viewportId,
                                                           Matrix3d vpTransformMatrix)
        {
            // Entities are tested one at a time, so the result keeps the order of the input
            // collection; an empty input returns an empty collection.
            ObjectIdCollection visibleObjects = new ObjectIdCollection();

            using (Transaction transaction = viewportId.Database.TransactionManager.StartTransaction())
            {
                // The as-cast yields null for an id that is not a viewport; the checks below then
                // read members of that null reference.
                Viewport viewport = transaction.GetObject(viewportId, OpenMode.ForRead) as Viewport;

                foreach (ObjectId objectId in objectsCollection)
                {
                    // Ids that do not open as entities are skipped and never appear in the result.
                    Entity entity = transaction.GetObject(objectId, OpenMode.ForRead) as Entity;
                    if (entity == null)
                        continue;

                    if (IsBoundingBoxVisible(entity, viewport, vpTransformMatrix))
                        visibleObjects.Add(objectId);
                }
                // Only objects opened for read are involved, so committing leaves the drawing
                // unchanged.
                transaction.Commit();
            }

            return visibleObjects;
        }

        private static bool IsBoundingBoxVisible(Entity ent, Viewport vp, Matrix3d vpTransformMatrix)
        {
            // The X and Y tests reject an entity only when its box lies wholly outside the
            // viewport, widened by the epsilon; touching or overlapping boxes count as visible.
            try
            {
                // Calculate the geometric extents of the entity.
                Extents3d entBBoxUCS = GeometricExtentsCalculator.GetGeometricExtents(ent);

                // Get the geometric extents of the current viewport.
                // Already in DCS
                Extents3d vpBBoxDCS = vp.GeometricExtents;

                //Transform the entity's bounding box to viewport's coordinate system.
                entBBoxUCS.TransformBy(vpTransformMatrix);

                // check whether entity or part of it visible in the view port

                //check whether the whole object is to the right of the viewport
                if (entBBoxUCS.MinPoint.X >= vpBBoxDCS.MaxPoint.X + _epsilon)
                    return false;

                //check whether the whole object is to the left of the viewport
                if (entBBoxUCS.MaxPoint.X <= vpBBoxDCS.MinPoint.X - _epsilon)
                    return false;

                //check whether the whole object is above the viewport
                if (entBBoxUCS.MinPoint.Y >= vpBBoxDCS.MaxPoint.Y + _epsilon)
                    return false;

                //check whether the whole object is below the viewport
                if (entBBoxUCS.MaxPoint.Y <= vpBBoxDCS.MinPoint.Y - _epsilon)
                    return false;

                // Clip distances are multiplied by the custom scale so they are compared in the
                // same units as the transformed box; a viewport at scale 0.5 with back clip 10
                // rejects entities whose maximum Z is below 5.
                if (vp.BackClipOn)
                {
                    //check whether the whole object is behind the back clipping plane
                    if (entBBoxUCS.MaxPoint.Z < (vp.BackClipDistance * vp.CustomScale) - _epsilon)
                        return false;
                }
                // An entity is rejected only when its whole box lies past the front plane; one
                // crossing the plane is still kept.
                if (vp.FrontClipOn)
                {
                    //check whether the whole object is in front of the front clipping plane		
                    if (entBBoxUCS.MinPoint.Z > (vp.FrontClipDistance * vp.CustomScale) + _epsilon)
                        return false;
                }

                return true;
            }
            catch (Autodesk.AutoCAD.Runtime.Exception ex)
            {
                // An entity with no geometry to measure is kept rather than dropped; any other
                // AutoCAD error makes it count as not visible.
                if (ex.ErrorStatus == Autodesk.AutoCAD.Runtime.ErrorStatus.InvalidExtents)//no geometry exists for computing extents
                    return true;
            }
            return false;
        }
    }
}
