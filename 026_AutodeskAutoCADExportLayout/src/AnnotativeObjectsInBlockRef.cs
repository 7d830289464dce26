using System;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.ExportLayout.Wrappers;
using Autodesk.AutoCAD.Internal;
using Autodesk.AutoCAD.Runtime;
using Exception = Autodesk.AutoCAD.Runtime.Exception;

namespace Autodesk.AutoCAD.ExportLayout
{

    // A class to make all contents of blockrefs non-annotative if and only
    // if the block contains annotative objects of any type.

    // Either modifies the current block def, or creates a new
    // anonymous block def for the blockref that holds the
    // non-annotative contents of the blockref.
    internal sealed class AnnotativeObjectsInBlockRef
    {

        // Will track if we are creating a new block definition
        // during scale adjustment tasks, e.g. within the 
        // MakeBlockContentsNonAnnotative method.
        Transaction _dstTrans;

        // constructor
        public AnnotativeObjectsInBlockRef() { _dstTrans = null; }

        // Makes the contents of a blockref non-annotative IFF they contain
        // objects that are annotative. Nested blockrefs with annotative
        // contents are exploded, and annotative state is removed throughout
        // the blockref's ownership tree.
        public void MakeBlockContentsNonAnnotative(
                        BlockReference blockRef,
                        double vpCustomScale,
                        ObjectId vpId,
                        bool modifyCurrentBtr)
        {
            // Requires a block reference and a viewport id; otherwise nothing changes.
            if (!DebugUtil.Verify((blockRef != null) && !vpId.IsNull))
            {
                return;
            }

            // Start dstDb transaction
            Transaction dstTrans = _dstTrans = blockRef.Database.TransactionManager.StartTransaction();
            using (dstTrans)
            {
                // Go through block contents, identify if we need to explode
                if (!BlockRefContentsAnnotative(blockRef))
                {
                    return;
                }

#pragma warning disable 618
                // The block reference must already be open for write, because its block table
                // record may be reassigned below.
                if(!DebugUtil.Verify(blockRef.IsWriteEnabled))
                {
                    return;
                }
#pragma warning restore 618

                BlockTableRecord newBtr = null;
                if (modifyCurrentBtr)
                {
                    newBtr = dstTrans.GetObject(blockRef.BlockTableRecord, OpenMode.ForWrite) as BlockTableRecord;
                }
                else
                {
                    // Get the current block contents in newBtr, and pipe them in.
                    using (IdMapping idMap = new IdMapping())
                    {
                        BlockTableRecord srcBtr = dstTrans.GetObject(blockRef.BlockTableRecord, OpenMode.ForRead) as BlockTableRecord;
                        if (srcBtr == null)
                        {
                            return;
                        }

                        BlockTable bt = dstTrans.GetObject(blockRef.Database.BlockTableId, OpenMode.ForWrite) as BlockTable;
                        if (bt == null)
                        {
                            return;
                        }

                        // Use an anonymous name for the added block.
                        newBtr = new BlockTableRecord();
                        // "*E" is an anonymous block name, so repeated copies get distinct unique
                        // names when added.
                        newBtr.Name = "*E";

                        // Add block to blocktable
                        ObjectId newBtrId = bt.Add(newBtr);
                        if (!newBtrId.IsValid)
                        {
                            throw new Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.TransactionError);
                        }
                        dstTrans.AddNewlyCreatedDBObject(newBtr, true);

                        // Define a collection of objectids for input to DeepCloneObjects
                        ObjectIdCollection srcIds = new ObjectIdCollection();
                        foreach (ObjectId id in srcBtr)
                        {
                            srcIds.Add(id);
                        }

                        // The deep clone fills the new record with copies, leaving the original
                        // definition and its other references unchanged.
                        blockRef.Database.DeepCloneObjects(srcIds, newBtrId, idMap, false);
                        // Only this reference is pointed at the copy.
                        blockRef.BlockTableRecord = newBtr.Id;
                    }
                }

                if (newBtr != null)
                {
                    // Zap annotative state and scale denominator stores for all objects in new btr
                    MakeObjectsNonAnnotativeWithinBlockDef(newBtr, vpCustomScale, vpId);
                }

                dstTrans.Commit();
            }
        }

        // For each entity, check their current visibility in the current layout,
        // Erase if not visible, otherwise make it non-annotative
        private void MakeObjectsNonAnnotativeWithinBlockDef(BlockTableRecord newBtr, double vpCustomScale, ObjectId vpId)
        {
            // Collect the objects of the block def
            ObjectIdCollection blockObjs = new ObjectIdCollection();
            foreach (ObjectId id in newBtr)
            {
                blockObjs.Add(id);
            }
            Transaction vpTs = vpId.Database.TransactionManager.StartTransaction();
            using (vpTs)
            {
                Viewport vport = vpTs.GetObject(vpId, OpenMode.ForRead, false, true) as Viewport;
                // We're going to check state regardless - 
                // we may go from anno to non-anno here, which would
                // change visibility state.
                bool allVisible =
                    ((vport != null) &&
                     AnnotativeObjectVisibility.CurrentLayoutAnnoAllVisible(
                                                vport.Database,
                                                vpTs));
                // Each pass handles the entities produced by exploding in the previous pass,
                // repeating until an explode produces nothing new.
                do
                {
                    ObjectIdCollection exploded = new ObjectIdCollection();
                    foreach (ObjectId id in blockObjs)
                    {
                        Entity ent = _dstTrans.GetObject(id, OpenMode.ForWrite, false, true) as Entity;
                        if (ent == null)
                        {
                            continue;
                        }

                        // Check how entity is currently visible in the
                        // current layout
                        if (vport != null && !allVisible &&
                            (AnnotativeObjectVisibility.VisibilityState(ent, vport, vpTs)
                             == AnnoObjectVisibilityState.NotVisible))
                        {
                            ent.Erase();
                            continue;
                        }

                        // Zap all state for the given object
                        AnnoObjectHandler.MakeNonAnnotative(ent, 0);

                        // Recurse through an annotative blockref, exploding where appropriate 
                        if (DatabaseUtilities.IsTrueBlockReference(ent))
                        {
                            BlockReference br = (ent as BlockReference);
                            if (BlockRefContentsAnnotative(br))
                            {
                                SmartExploder explodeTrick = new SmartExploder();

                                explodeTrick.ExplodeAndAppend(
                                    br,
                                    vpCustomScale,
                                    true,
                                    true,
                                    true,
                                    false);
                                if (explodeTrick.Exploded)
                                {
                                    foreach (ObjectId expId in explodeTrick.ExplodeResultIds)
                                    {
                                        exploded.Add(expId);
                                    }
                                    // The reference is erased only after a successful explode, and
                                    // its exploded pieces are processed on the next pass.
                                    br.Erase();
                                }
                            }
                        }
                    }

                    blockObjs = exploded;
                }
                while (blockObjs.Count > 0);

            }

        }

        // Defines whether an input blockref's block definition references
        // annotative content that is no the block definition record itself.
        private bool BlockRefContentsAnnotative(BlockReference blockRef)
        {
            // Recursion follows nested block references to any depth; a block that contains itself
            // would recurse without end.
            BlockTableRecord blockDef = _dstTrans.GetObject(blockRef.BlockTableRecord, OpenMode.ForRead) as BlockTableRecord;
            if (blockDef == null)
            {
                return false;
            }

            foreach (ObjectId id in blockDef)
            {
                Entity ent = _dstTrans.GetObject(id, OpenMode.ForRead, false, true) as Entity;
                if (ent == null)
                {
                    continue;
                }

                if (AnnoObjectHandler.IsObjectAnnotative(ent))
                {
                    // If entity is annotative, yes it's annotative for our purposes
                    return true;
                }
                if (DatabaseUtilities.IsTrueBlockReference(ent))
                {
                    // Look into nested blockrefs for annotative objects
                    BlockReference blkref = ent as BlockReference;
                    if ((blkref != null) && BlockRefContentsAnnotative(blkref))
                    {
                        return true;
                    }
                }
            }
            return false;
        }
    }

}
