using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.ExportLayout
{
    /// <summary>
    /// Helper class to determine whether an annotative object is visible in a given viewport, or visible
    /// in then model in tilemode or in a given layout.
    /// </summary>
    internal sealed class AnnotativeObjectVisibility
    {
        /// <summary>
        /// Determines the visibility state of an object in a given viewport.
        /// </summary>
        /// <param name="obj">The object being considered.</param>
        /// <param name="viewport">The viewport being considered.</param>
        /// <param name="viewportDbTrans">The active transaction of the viewport's database.</param>
        /// <returns>The visibility state of the object in the viewport.</returns>
        public static AnnoObjectVisibilityState VisibilityState(DBObject obj, Viewport viewport, Transaction viewportDbTrans)
        {
            // Non-annotative objects are reported separately so callers can apply their own rule
            // (block references are looked into, anything else is kept).
            if (obj.Annotative != AnnotativeStates.True)
            {
                return AnnoObjectVisibilityState.NotAnnotative;
            }

            // Within the viewport's own database the scale object can be tested directly; across
            // databases only scale names can be compared.
            if (obj.Database == viewport.Database)
            {
                if (obj.HasContext(viewport.AnnotationScale))
                {
                    return AnnoObjectVisibilityState.VisibleInRelatedViewport;
                }
                else
                {
                    return AnnoObjectVisibilityState.NotVisible;
                }
            }
            else
            {
                // See if the scales match.
                var contextList = new System.Collections.Generic.List<ObjectContext>();
                // The list built above is replaced here; contexts come from the collection named
                // by the viewport's annotation scale.
                contextList = Autodesk.AutoCAD.Internal.ObjectContexts.GetContexts(
                    obj, viewport.AnnotationScale.CollectionName);

                int contextListCount = contextList.Count;

                for (int contextListIdx = 0; contextListIdx < contextListCount; ++contextListIdx)
                {
                    AnnotationScale ctx = contextList[contextListIdx] as AnnotationScale;
                    // Match by scale name, because a scale object from another database is a
                    // different object even when it describes the same scale.
                    if ((ctx != null) && (ctx.Name == viewport.AnnotationScale.Name))
                    {
                        return AnnoObjectVisibilityState.VisibleInRelatedViewport;
                    }
                }

                return AnnoObjectVisibilityState.NotVisible;
            }
        }

        /// <summary>
        /// Tilemode check: visibility in model space follows the database's current annotation
        /// scale rather than a viewport's.
        /// </summary>
        public static AnnoObjectVisibilityState VisibilityStateInTileMode(DBObject obj)
        {
            if (obj == null)
            {
                return AnnoObjectVisibilityState.NotVisible;
            }
            else if (obj.Annotative != AnnotativeStates.True)
            {
                return AnnoObjectVisibilityState.NotAnnotative;
            }

            // When AnnoAllVisible is set, every annotative object shows regardless of its scales,
            // so the scale test is skipped.
            if (obj.Database != null && obj.Database.AnnoAllVisible)
            {
                return AnnoObjectVisibilityState.VisibleInAllViewports;
            }

            // Reached with a null Database only if the check above failed on a null; this line
            // then dereferences it.
            if (obj.HasContext(obj.Database.Cannoscale))
            {
                return AnnoObjectVisibilityState.VisibleInRelatedViewport;
            }
            else
            {
                return AnnoObjectVisibilityState.NotVisible;
            }
        }

        /// <summary>
        /// Determine if any of the contents of an 'anonymous block' reference
        /// is visible in a given viewport.
        /// </summary>
        /// <param name="blkRef"> An 'anonymous' block reference object.</param>
        /// <param name="viewport">The viewport being considered.</param>
        /// <param name="trans">The active transaction.</param>
        /// <returns>true if any component of the specified 'anonymous' 
        /// block reference is visible in the view of the specifed viewport.</returns>
        private static bool AreBlockRefContentsVisible(BlockReference blkRef, Viewport viewport, Transaction trans)
        {
            // On bad arguments the block is treated as visible, so an object is kept rather than
            // silently dropped.
            if (!Autodesk.AutoCAD.Internal.DebugUtil.Verify(blkRef != null && viewport != null && trans != null))
            {
                return true;
            }

            // Erased entries are opened too (last argument true) so the walk matches the whole
            // definition.
            Autodesk.AutoCAD.DatabaseServices.BlockTableRecord btr = trans.GetObject(blkRef.BlockTableRecord, OpenMode.ForRead, false, true)
                as Autodesk.AutoCAD.DatabaseServices.BlockTableRecord;
            if (btr == null)
            {
                // An unreadable definition is treated as visible, keeping the reference.
                return true;
            }

            foreach (ObjectId id in btr)
            {
                Entity obj = trans.GetObject(id, OpenMode.ForRead, false, true) as Entity;

                if (obj == null)
                {
                    continue;
                }

                AnnoObjectVisibilityState visibState = AnnotativeObjectVisibility.VisibilityState(obj, viewport, trans);

                if ((visibState == AnnoObjectVisibilityState.VisibleInAllViewports) ||
                    (visibState == AnnoObjectVisibilityState.VisibleInRelatedViewport))
                {
                    return true;
                }
                else if (visibState == AnnoObjectVisibilityState.NotAnnotative)
                {
                    // A nested block reference is recursed into; it counts only if something
                    // inside it is visible, and otherwise the scan moves on to the next entry.
                    if (DatabaseUtilities.IsTrueBlockReference(obj))
                    {
                        BlockReference subBlockRef = obj as BlockReference;
                        if ((subBlockRef == null) || (AreBlockRefContentsVisible(subBlockRef, viewport, trans)))
                        {
                            return true;
                        }
                        else
                        {
                            // contents of sub-component is not visible, continue the iterate object
                            continue;
                        }
                    }
                    else
                    {
                        // return true if non block reference type of object
                        return true;
                    }
                }

            } //end of for loop

            // Only reached when every entry is annotative and hidden or is a nested block with
            // nothing visible, including an empty definition.
            return false;
        }

        /// <summary>
        /// Determines the annotation objects which will be visible in the specified 
        /// viewport and create a new object Id collection for the visible ones.
        /// </summary>
        /// <param name="entIdCollection">The X-Ref object Id collection to be transformed.</param>
        /// <param name="viewportId">The viewport considered for annotation visibility.</param>
        /// <returns>An X-Ref object Id collection for only objects which are visible in the 
        /// specified viewport.</returns>
        public static ObjectIdCollection FilterOutAnnoObjectsNotVisible(ObjectIdCollection entIdCollection, ObjectId viewportId)
        {
            // Starts empty; an unreadable viewport returns this empty collection, which drops
            // every input id.
            ObjectIdCollection transformedSetIds = new ObjectIdCollection();

            using (Transaction viewportDbTrans = viewportId.Database.TransactionManager.StartTransaction())
            {
                Viewport viewport = viewportDbTrans.GetObject(viewportId, OpenMode.ForRead, false) as Viewport;

                if (viewport == null)
                {
                    return transformedSetIds;
                }

                // If all annotative objects are visible in the current layout,
                // there is no need to check the visibility of every object
                bool viewportAnnotVisibState = CurrentLayoutAnnoAllVisible(viewport.Database, viewportDbTrans);

                foreach (ObjectId id in entIdCollection)
                {
                    if (viewportAnnotVisibState)
                    {
                        transformedSetIds.Add(id);
                        continue;
                    }

                    // open objects which are supposed to be resided in other ownership (e.g.: insert mode) 
                    DBObject obj = viewportDbTrans.GetObject(id, OpenMode.ForRead, false, true);

                    if (obj == null)
                    {
                        continue;
                    }

                    AnnoObjectVisibilityState objState = AnnotativeObjectVisibility.VisibilityState(obj,
                        viewport, viewportDbTrans);

                    if ((objState == AnnoObjectVisibilityState.VisibleInAllViewports) ||
                        (objState == AnnoObjectVisibilityState.VisibleInRelatedViewport))
                    {
                        transformedSetIds.Add(id);
                    }
                    else if (objState == AnnoObjectVisibilityState.NotAnnotative)
                    {
                        // Non-annotative block references are kept only when some content shows; a
                        // reference whose definition has no visible parts is dropped.
                        if (DatabaseUtilities.IsTrueBlockReference(obj))
                        {
                            BlockReference blkRef = obj as BlockReference;
                            if ((blkRef != null) && (AreBlockRefContentsVisible(blkRef, viewport, viewportDbTrans)))
                            {
                                transformedSetIds.Add(id);
                            }
                        }
                        else
                        {
                            transformedSetIds.Add(id);
                        }
                    }

                    // Otherwise if state is NotVisible, then don't add id to transformedSetIds
                }

                // nothing has changed during this transaction
                viewportDbTrans.Commit();
            }
            return transformedSetIds;
        }

        /// <summary>
        /// Identify whether or not the current layout or model space has AnnoAllVisisbility
        /// set to true.
        /// </summary>
        /// <param name="db">The AutoCAD database being processed.</param>
        /// <param name="vpDbTrans">The active transaction for the database being processed.</param>
        /// <returns>True if AnnoAllVisibility for the current layout or model space is set
        /// to true.
        /// </returns>
        public static bool CurrentLayoutAnnoAllVisible(Database db, Transaction vpDbTrans)
        {
            // In tilemode the database-wide flag applies; otherwise the current paper space
            // layout's own flag is used.
            if (db.TileMode)
            {
                return db.AnnoAllVisible;
            }

            // Any missing link between the current space and its layout yields false, which forces
            // per-object checks.
            if (db.CurrentSpaceId.IsNull)
            {
                return false;
            }

            BlockTableRecord curSpace = vpDbTrans.GetObject(db.CurrentSpaceId,
                OpenMode.ForRead) as BlockTableRecord;

            if (curSpace == null)
            {
                return false;
            }

            if (curSpace.LayoutId.IsNull)
            {
                return false;
            }

            Layout layout = vpDbTrans.GetObject(curSpace.LayoutId, OpenMode.ForRead) as Layout;

            if (layout == null)
            {
                return false;
            }

            return layout.AnnoAllVisible;
        }
    } //end AnnotativeObjectVisibility class
}
