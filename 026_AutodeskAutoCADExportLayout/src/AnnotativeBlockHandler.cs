using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.ExportLayout.Wrappers;
using Autodesk.AutoCAD.Geometry;
using Exception = Autodesk.AutoCAD.Runtime.Exception;

namespace Autodesk.AutoCAD.ExportLayout
{

    // A class that makes annotative objects in block definitions and blockrefs non-annotative
    internal sealed class AnnotativeBlockHandler
    {

        // Tracks the transaction used while visiting the
        // nested block references.
        Transaction _dstTrans;

        // constructor
        public AnnotativeBlockHandler() { _dstTrans = null; }

        // Scale the attribute heights of a blockref and of its
        // nested annotative blockrefs by the annotation scale.
        public void ScaleAnnotativeBlockRefs(Entity clonedEnt, double annoScale)
        {
            // A zero scale returns before any work, which also keeps the attribute-height division
            // from dividing by zero.
            if (annoScale == 0)
            {
                return;
            }

            BlockReference blkref = clonedEnt as BlockReference;
            if (blkref != null)
            {
                ScaleAnnoBlockRef(blkref, annoScale);

                // Use an additional transaction to iterate
                // through the entire block
                Transaction dstTrans = _dstTrans = blkref.Database.TransactionManager.StartTransaction();
                using (dstTrans)
                {
                    ScaleNestedAnnotativeBlockRefs(blkref, annoScale);
                    dstTrans.Commit();
                }
                _dstTrans = null;
            }
        }

        // Scale attribute heights - not scale factors for blockrefs
        // Also not being recursive - currently only addressed visible
        // blockrefs - 1-level deep.
        private void ScaleAnnoBlockRef(BlockReference blockref, double annoScale)
        {

            bool isAnnoBlkRef = AnnoObjectHandler.IsObjectAnnotative(blockref);

            // Scale factors are written back unchanged; only attribute heights are rescaled here.
            Scale3d val = blockref.ScaleFactors;
            blockref.ScaleFactors = val;

            // If there are attributes, scale those of an annotative
            // block or those that are annotative themselves.
            if (blockref.AttributeCollection.Count > 0)
            {
                Transaction btrans = blockref.Database.TransactionManager.StartTransaction();
                using (btrans)
                {

                    foreach (ObjectId attId in blockref.AttributeCollection)
                    {
                        AttributeReference attRef = btrans.GetObject(
                                                    attId,
                                                    OpenMode.ForWrite,
                                                    false,
                                                    true) as AttributeReference;
                        if ((attRef != null) &&
                            (isAnnoBlkRef || (attRef.Annotative == AnnotativeStates.True)))
                        {
                            attRef.Height = attRef.Height / annoScale;
                        }
                    }
                    btrans.Commit();
                }
            }
        }

        // Scales nested annotative block references, using ScaleAnnoBlockRef method.
        // Direct attributes handled in ScaleAnnoBlockRef first; this method
        // is operationsg on nested blocks - which can have their own direct
        // attributes, nested blocks, etc, recursively.
        private void ScaleNestedAnnotativeBlockRefs(BlockReference ownerBRef, double annoScale)
        {
            // Returns when no shared transaction is active, so this only works when called from
            // ScaleAnnotativeBlockRefs.
            if ((_dstTrans == null) || (ownerBRef == null))
            {
                return;
            }

            BlockTableRecord blockDef = _dstTrans.GetObject(ownerBRef.BlockTableRecord, OpenMode.ForRead) as BlockTableRecord;
            if (blockDef == null)
            {
                return;
            }

            foreach (ObjectId id in blockDef)
            {
                Entity ent = _dstTrans.GetObject(id, OpenMode.ForRead, false, true) as Entity;
                if (ent == null)
                {
                    continue;
                }

                BlockReference blkref = ent as BlockReference;
                if (blkref != null)
                {
                    if (AnnoObjectHandler.IsObjectAnnotative(blkref))
                    {
                        // Reopened for write only when annotative; recursion still descends into
                        // non-annotative nested references.
                        BlockReference writeableBlkRef = _dstTrans.GetObject(id, OpenMode.ForWrite, false, true) as BlockReference;
                        ScaleAnnoBlockRef(writeableBlkRef, annoScale);
                    }
                    ScaleNestedAnnotativeBlockRefs(blkref, annoScale);
                }
            }
        }

        // Make all block table records present in the newly created database
        // NON-annotative
        public static void MakeAllBlockTableRecordsNonAnnotative(Database dstDb)
        {
            if (dstDb == null)
            {
                return;
            }
            
            Transaction dstTrans = dstDb.TransactionManager.StartTransaction();
            using (dstTrans)
            {
                BlockTable bt = dstTrans.GetObject(dstDb.BlockTableId, OpenMode.ForRead) as BlockTable;
                foreach (ObjectId btrId in bt)
                {
                    // Erased block records are skipped.
                    if (btrId.IsErased)
                    {
                        continue;
                    }
                    BlockTableRecord btr = dstTrans.GetObject(btrId, OpenMode.ForRead) as BlockTableRecord;
                    if (AnnoObjectHandler.IsObjectAnnotative(btr))
                    {
                        btr.UpgradeOpen();
                        btr.Annotative = AnnotativeStates.False;

                        // Remove anno representations from referencing block refs
                        // Some blockrefs may not have been properly cloned into
                        // the newly created databases, so we want to skip over
                        // these cases. (E.g. color picker block, AutoCAD internals.)

                        foreach (ObjectId id in btr.GetBlockReferenceIds(true, false))
                        {
                            if (id.IsNull) { continue; }
                            BlockReference blkRef =
                                dstTrans.GetObject(
                                    id,
                                    OpenMode.ForWrite,
                                    false,
                                    true) as BlockReference;
                            if (blkRef == null) { continue; }

                            // The block record is no longer annotative, so annotation contexts on
                            // its references are removed.
                            AnnotationContextHelper.RemoveAllContexts(blkRef);
                        }
                    }
                }

                dstTrans.Commit();
            }
        }

    }
}
