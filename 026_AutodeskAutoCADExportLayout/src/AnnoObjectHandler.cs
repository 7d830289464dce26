using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.ExportLayout.Wrappers;
using Autodesk.AutoCAD.Internal;
using Autodesk.AutoCAD.Runtime;
using Exception = Autodesk.AutoCAD.Runtime.Exception;
using System;

namespace Autodesk.AutoCAD.ExportLayout
{
    // Utility class for annotative object handling
    internal sealed class AnnoObjectHandler
    {
        // Set the annotation scale of the database in which
        // the supplied viewport lives to the one currently
        // set in the viewport.
        // In the exported file this will have the same effect
        // as passing the VP annotation scale through from the
        // source file.
        public static void SetCurrentAnnotationScale(
                            ObjectId viewportId,
                            Database newDB,
                            bool    forceCannoscale)
        {
            // The viewport is read through a transaction on its own database, which may differ
            // from newDB.
            Transaction btrans = viewportId.Database.TransactionManager.StartTransaction();
            using (btrans)
            {
                // The cast yields null for an id that is not a viewport, and the next line then
                // throws.
                Viewport vportObj = btrans.GetObject(viewportId, OpenMode.ForRead) as Viewport;
                SetCurrentAnnotationScale(
                    vportObj.AnnotationScale.Name,
                    newDB,
                    forceCannoscale);
                btrans.Commit();
            }
        }

        // Set the annotation scale of the passed database to
        // the passed annotation scale.
        public static void SetCurrentAnnotationScale(
                            string    scaleName,
                            Database  db,
                            bool      forceCannoscale)
        {
            ObjectContextCollection ctxScaleCol = GetAnnoScaleCollection(db);
            if (!DebugUtil.Verify(ctxScaleCol != null, "Error obtaining anno scale collection."))
            {
                return;
            }
            // Lookup is by exact name; a null result means the scale does not exist in this
            // database.
            AnnotationScale curAnnotScale = ctxScaleCol.GetContext(scaleName) as AnnotationScale;
            if (!DebugUtil.Verify(curAnnotScale != null, "Setting current annotation scale failed."))
            {
                // "1:1" is a built-in anno scale that is not present in the source
                // database's anno scale collection.  We're going to manually add a copy
                // of it to the new database and move on.
                if (scaleName != "1:1")
                {
                    return;
                }

                // The added 1:1 scale is 1 paper unit to 1 drawing unit.
                curAnnotScale = new AnnotationScale();
                curAnnotScale.Name = scaleName;
                curAnnotScale.PaperUnits = 1;
                curAnnotScale.DrawingUnits = 1;
                ctxScaleCol.AddContext(curAnnotScale);
            }
            else if (!DebugUtil.Verify(curAnnotScale.UniqueIdentifier != IntPtr.Zero, "Anno scale not db-resident?"))
            {
                return;
            }

            // Setting current context will erase contents, but we
            // call this method prior to opening the database.  This
            // seems to unnecessarily print a warning to the console.
            Interop.SetAutoDelete(ctxScaleCol.CurrentContext, false);
            ctxScaleCol.CurrentContext = curAnnotScale;
            // Only when forced is CANNOSCALE changed too; otherwise only the collection's current
            // context moves.
            if (forceCannoscale)
            {
                db.Cannoscale = curAnnotScale;
            }
        }

        // Clone all records from the anno scale collection in source db
        // into the anno scale collection in the destination db
        public static void AddCustomScales(Database sourceDB, Database newDB)
        {
            // The names are swapped: srcCollection belongs to the destination database and
            // clnCollection to the source, so scales flow from sourceDB into newDB.
            ObjectContextCollection srcCollection = GetAnnoScaleCollection(newDB);
            ObjectContextCollection clnCollection = GetAnnoScaleCollection(sourceDB);

            foreach (ObjectContext ctx in clnCollection)
            {
                // Skips names already present in the destination, so calling this twice adds
                // nothing and built-in scales such as 1:1 are never duplicated.
                if (srcCollection.GetContext(ctx.Name) == null)
                {
                    AnnotationScale acx = (AnnotationScale)ctx;
                    // A fresh scale is built from name, paper units and drawing units because the
                    // context object itself lives in the other database.
                    AnnotationScale newScale = new AnnotationScale();
                    newScale.Name = acx.Name;
                    newScale.PaperUnits = acx.PaperUnits;
                    newScale.DrawingUnits = acx.DrawingUnits;
                    srcCollection.AddContext(newScale);
                }
            }
        }

        // Make annotative object non-annotative; for leaders the
        // custom viewport scale is moved into the dim scale.
        public static void MakeNonAnnotative(Entity clonedEnt, double sourceVpCustomScale)
        {
            if (clonedEnt == null)
            {
                return;
            }

            // Block references return early: only their annotative attributes are changed, and
            // only when the block reference itself is not annotative.
            if (clonedEnt is BlockReference)
            {
                BlockReference blkref = (clonedEnt as BlockReference);
                // An annotative block reference is left untouched here, including its attributes.
                if ((blkref != null) && !IsObjectAnnotative(blkref) && (blkref.AttributeCollection.Count > 0))
                {
                    Transaction btrans = blkref.Database.TransactionManager.StartTransaction();
                    using (btrans)
                    {
                        foreach (ObjectId attId in blkref.AttributeCollection)
                        {
                            // Erased attributes are opened too (open-erased flag true); the null
                            // check then skips anything that is not an attribute.
                            AttributeReference attRef = btrans.GetObject(
                                                            attId,
                                                            OpenMode.ForWrite,
                                                            false,
                                                            true) as AttributeReference;
                            if ((attRef == null) || !IsObjectAnnotative(attRef))
                            {
                                continue;
                            }

                            // If the attribute reference is not contained in
                            // the cannoscale context, it likely has a display
                            // rep for another layout, and without it being in
                            // cannoscale, the user won't see it - mark as
                            // invisible.
                            if (!attRef.HasContext(attRef.Database.Cannoscale))
                            {
                                attRef.Invisible = true;
                            }

                            // Changing the annotative state removes all anno
                            // contexts, so our attribute would end up visible
                            // in all viewports we parse later - not what we
                            // want - so it's important we set to invisible
                            // before we set the anno state
                            attRef.Annotative = AnnotativeStates.False;
                        }
                        btrans.Commit();
                    }
                }
                return;
            }

            if (IsObjectAnnotative(clonedEnt))
            {
                clonedEnt.Annotative = AnnotativeStates.False;
            }

            // Leader objects need to take their annotation scaling into
            // consideration via their dim scale.
            if (clonedEnt is Leader)
            {
                // Move the anno scale into the dimscale
                Leader leaderEnt = clonedEnt as Leader;
                if (leaderEnt == null)
                {
                    return;
                }

                // A zero scale leaves Dimscale alone, so callers pass 0 to skip leader rescaling;
                // the sign is dropped, e.g. Dimscale 2 with scale -0.5 becomes 1.
                if (sourceVpCustomScale != 0)
                {
                    leaderEnt.Dimscale = (leaderEnt.Dimscale * Math.Abs(sourceVpCustomScale));
                }
            }
        }

        // Determines whether DBObject is annotative.
        public static bool IsObjectAnnotative(DBObject obj)
        {
            return ((obj != null) && obj.Annotative == AnnotativeStates.True);
        }

        // Revert annotation scale back to default 1:1
        public static void ResetAnnoDB(Database newDB)
        {
            // Forces CANNOSCALE as well as the current context back to 1:1.
            SetCurrentAnnotationScale("1:1", newDB, true);
        }

        // Reset annoatative state on object with scale notation
        // Should not do this on DBText - will just make non-ordinary
        // text invisible.
        public static void ResetAnnoScaleDependentProps(Entity ent)
        {
            try
            {
                if (IsObjectAnnotative(ent))
                {
                    BlockReference blkRef = ent as BlockReference;
                    if (blkRef != null)
                    {
                        // If a blockreference is annotative, add the 1:1 so it's
                        // visible in model space before we reset the dependent props
                        AddOneToOneAnnotationScale(ent);
                    }
                    ent.ResetScaleDependentProperties();

                    // If this is a blockref, visit each inner annotative
                    // attribute and ensure their scale dependent properties
                    // are updated as well
                    BlockReference br = ent as BlockReference;
                    if ((br != null) && (br.AttributeCollection.Count > 0))
                    {
                        Transaction btrans = br.Database.TransactionManager.StartTransaction();
                        using (btrans)
                        {
                            foreach (ObjectId attId in br.AttributeCollection)
                            {
                                AttributeReference attRef = btrans.GetObject(
                                                            attId,
                                                            OpenMode.ForWrite,
                                                            false,
                                                            true) as AttributeReference;
                                if (attRef != null)
                                {
                                    attRef.ResetScaleDependentProperties();
                                }
                            }
                            btrans.Commit();
                        }
                    }
                }
            }
            catch (Exception e)
            {
                // Not all entities are annotative, will hit this in several
                // cases
                if ((e.ErrorStatus != Autodesk.AutoCAD.Runtime.ErrorStatus.NotApplicable) &&
                    (e.ErrorStatus != Autodesk.AutoCAD.Runtime.ErrorStatus.NotThatKindOfClass))
                {
                    throw e;
                }
            }
        }

        // In the transaction we are creating a viewport which will have a vp annotation scale
        // we need to remove any annotation context (display representations) anywhere else in people's drawings
        // because the custom anno scale stuff pushed the 1:2 annotative text to 1:1 which we don't want.
        // Doing this prevents the object from having any anno contexts (display representations).  Instead we
        // want to add it explicitly into cannoscale (1:1) so it will be visible and vetted against the viewport anno scale.
        internal static void AddOneToOneAnnotationScale(Entity ent)
        {
            if ((ent == null) || (ent.Database == null))
            {
                return;
            }
            ObjectContextCollection ctxScaleCol = GetAnnoScaleCollection(ent.Database);
            if (!DebugUtil.Verify(ctxScaleCol != null, "Error obtaining anno scale collection."))
            {
                return;
            }

            // Returns without changes when the database has no 1:1 scale.
            ObjectContext oneToOneCtx = ctxScaleCol.GetContext("1:1");
            if (!DebugUtil.Verify(oneToOneCtx != null, "Unable to get 1:1 object context."))
            {
                return;
            }

            // Add the 1:1 anno scale to it if it doesn't exist
            if (!ent.HasContext(oneToOneCtx))
            {
                ent.AddContext(oneToOneCtx);
            }
        }

        internal static ObjectContextCollection GetAnnoScaleCollection(Database db)
        {
            // ACDB_ANNOTATIONSCALES is the context collection holding annotation scales.
            return db.ObjectContextManager.GetContextCollection("ACDB_ANNOTATIONSCALES");
        }
    }

    // This class helps manage the scoping of setting and resetting the annotation scale
    // on entites
    internal sealed class AnnotativeScaleSetter : IDisposable
    {
        private string _originalAnnoScale;
        private Database _database;
        public AnnotativeScaleSetter(ObjectId viewportId)
        {
            // Both fields stay null on every early return, which makes Dispose a no-op.
            _originalAnnoScale = null;
            _database = null;

            // Passing in vport rather than name because
            // the name string comparison was resulting in
            // situations where "1:50" would match "50:1"
            Transaction btrans = viewportId.Database.TransactionManager.StartTransaction();
            using (btrans)
            {
                Viewport vportObj = btrans.GetObject(viewportId, OpenMode.ForRead) as Viewport;
                if (vportObj == null)
                {
                    return;
                }

                ObjectContextCollection ctxScaleCol = AnnoObjectHandler.GetAnnoScaleCollection(viewportId.Database);
                if (ctxScaleCol == null)
                {
                    return;
                }

                // Save original anno scale.
                AnnotationScale curAnnoScale = ctxScaleCol.CurrentContext as AnnotationScale;
                if (curAnnoScale == null)
                {
                    return;
                }
                // The name and database are stored only after the current scale is known, so
                // Dispose restores exactly what was current before construction.
                _originalAnnoScale = curAnnoScale.Name;
                _database = viewportId.Database;

                // CANNOSCALE is not forced here, so the restore in Dispose only has to reset the
                // current context.
                AnnoObjectHandler.SetCurrentAnnotationScale(vportObj.AnnotationScale.Name, _database, false);
                btrans.Commit();
            }
        }

        public void Dispose()
        {
            // Revert original anno scale.
            if ((_originalAnnoScale != null) && (_database != null))
            {
                AnnoObjectHandler.SetCurrentAnnotationScale(_originalAnnoScale, _database, false);
            }
        }
    }
}
