/*
 * Copies the clip boundary of one block reference onto another in the same database. The boundary
 * is the spatial filter stored under ACAD_FILTER/SPATIAL in the source's extension dictionary. Its
 * vertices, normal, elevation and clip distances are carried through world coordinates into the
 * target's block coordinates. All reads and writes run in one transaction, and dictionaries are
 * created on the target when missing. Each early return disposes the transaction without
 * committing, so a partial copy changes nothing.
 */
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.DatabaseServices.Filters;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Internal;

using Exception = System.Exception;

namespace Autodesk.AutoCAD.ExportLayout
{
    internal class XClipCopier
    {
        public static void TryCopyXClipDataForBlockReference(BlockReference origEnt, BlockReference targetEnt)
        {
            // If there is no source extension dictionary, there is no clip to copy.
            if (origEnt == null || origEnt.ExtensionDictionary.IsNull || targetEnt == null)
                return;

            // Both entities must share a database because a single transaction from the source's
            // database is used to write to the target.
            if (!DebugUtil.Verify(origEnt.Database == targetEnt.Database))
            {
                return;
            }

            using (var tr = origEnt.Database.TransactionManager.StartTransaction())
            {
                DBDictionary origEd =
                    tr.GetObject(origEnt.ExtensionDictionary, OpenMode.ForRead) as DBDictionary;
                if (origEd == null || !origEd.Contains("ACAD_FILTER"))
                    return;

                DBDictionary origFilters =
                    tr.GetObject(origEd.GetAt("ACAD_FILTER"), OpenMode.ForRead) as DBDictionary;

                if (origFilters == null || !origFilters.Contains("SPATIAL"))
                    return;

                SpatialFilter origSpatialFilter = tr.GetObject(origFilters.GetAt("SPATIAL"), OpenMode.ForRead) as SpatialFilter;
                if (origSpatialFilter == null)
                    return;
                var origSpatialDef = origSpatialFilter.Definition;

                // PostMultiplyBy applies the stored inverse block transform first and then the
                // compound transform, taking clip-space points to world coordinates.
                Matrix3d origEntToSourceWc = origEnt.CompoundObjectTransform.PostMultiplyBy(origSpatialFilter.OriginalInverseBlockTransform);
                // Maps world points into the target's block definition space.
                Matrix3d targetWcToInsWc = targetEnt.BlockTransform.Inverse();

                Point2dCollection newVertices = new Point2dCollection(origSpatialDef.GetPoints().Count);
                Vector3d newNormal;
                double newElevation;
                double newBackClipDistance;
                double newFrontClipDistance;
                newElevation = origSpatialDef.Elevation;
                Vector3d dNorm = origSpatialDef.Normal;
                // Origin of the clip plane: the elevation measured along the normal. For example,
                // elevation 2 with normal (0,0,1) gives (0,0,2).
                Point3d dElevationPoint = new Point3d(
                newElevation * dNorm.X, newElevation * dNorm.Y, newElevation * dNorm.Z);

                foreach (Point2d p in origSpatialDef.GetPoints())
                {
                    Point3d orig = new Point3d(new Plane(dElevationPoint, dNorm), p);
                    Point3d source = orig.TransformBy(origEntToSourceWc);
                    Point3d target = source.TransformBy(targetWcToInsWc);
                    // Only X and Y are kept; the Z of the transformed point is dropped.
                    newVertices.Add(new Point2d(target.X, target.Y));
                }

                {
                    Vector3d tempNorm = origSpatialDef.Normal;
                    tempNorm = tempNorm.TransformBy(origEntToSourceWc);
                    // The normal is a unit vector, so the length after the transform is the scale
                    // along it. With a uniform scale of 2 this gives 2, which doubles the
                    // elevation and both clip distances.
                    double scaleFactor = tempNorm.Length;
                    tempNorm = origSpatialDef.Normal;
                    tempNorm = tempNorm.TransformBy(origEntToSourceWc);
                    newNormal = tempNorm.GetNormal();
                    newElevation = scaleFactor * newElevation;
                    newBackClipDistance = scaleFactor * origSpatialDef.BackClip;
                    newFrontClipDistance = scaleFactor * origSpatialDef.FrontClip;
                }

                // The constructor takes the front clip before the back clip.
                SpatialFilterDefinition newSpatialDef =
                    new SpatialFilterDefinition(newVertices, newNormal, newElevation, newFrontClipDistance, newBackClipDistance, origSpatialDef.Enabled);

                if (targetEnt.ExtensionDictionary.IsNull)
                    targetEnt.CreateExtensionDictionary();

                DBDictionary targetED =
                    tr.GetObject(
                     targetEnt.ExtensionDictionary, OpenMode.ForWrite) as DBDictionary;
                if (targetED == null)
                    return;
                // A new ACAD_FILTER dictionary is made when the key is absent or its entry is not
                // a DBDictionary. In the second case SetAt replaces that entry.
                bool addXDict = true;
                DBDictionary targetFilters = null;
                if (targetED.Contains("ACAD_FILTER"))
                {
                    targetFilters =
                        tr.GetObject(
                        targetED.GetAt("ACAD_FILTER"), OpenMode.ForWrite) as DBDictionary;
                    if (targetFilters != null)
                        addXDict = false;
                }

                if (addXDict)
                {
                    targetFilters =
                        new DBDictionary();
                    targetED.SetAt("ACAD_FILTER", targetFilters);
                    // Registering the new object with the transaction makes its creation undone if
                    // the transaction does not commit.
                    tr.AddNewlyCreatedDBObject(targetFilters, true);
                }

                SpatialFilter newSpatialFilter =
                   new SpatialFilter();

                newSpatialFilter.Definition = newSpatialDef;

                // SetAt replaces any SPATIAL filter already on the target, so an existing clip is
                // overwritten.
                targetFilters.SetAt("SPATIAL", newSpatialFilter);
                tr.AddNewlyCreatedDBObject(newSpatialFilter, true);

                tr.Commit();
            }
        }
    }
}
