/*
 * Reads drawing data from the document's database inside a transaction, opening objects only for
 * read. One method collects the names of the view table records. The other walks model space, and
 * recursively each block definition its block references lead to, and stops at the first entity
 * that is non-planar or a custom object. The recursion shares one set of visited block ids, so
 * each definition is scanned at most once and reference cycles end. Both methods throw
 * ArgumentNullException for a null document.
 */
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using System;
using System.Collections.Generic;

namespace Autodesk.AutoCAD.WebServices.CloudRender
{
    public static class DocumentInfoExtensions
    {
        public static IList<string> GetViewNames(this Document doc)
        {
            if (doc == null)
            {
                throw new ArgumentNullException("doc");
            }

            // Stays empty and is returned as is when the view table holds no records.
            var viewNames = new List<string>();
                
            Database db = doc.Database;
            var tm = db.TransactionManager;

            // The table and records fetched through tm.GetObject are read inside this transaction,
            // which ends before the list is returned; only the name strings leave the block.
            using (tm.StartTransaction())
            {
                using (var vt = tm.GetObject(db.ViewTableId, OpenMode.ForRead, false) as ViewTable)
                {
                    // Enumerating the ViewTable yields the ObjectId of each record, and each id is
                    // opened in turn to read its name.
                    foreach (ObjectId viewId in vt)
                    {
                        var view = tm.GetObject(viewId, OpenMode.ForRead) as ViewTableRecord;
                        viewNames.Add(view.Name);
                    }
                }
            }

            return viewNames;
        }

        public static bool Has3DObject(this Document doc)
        {
            if (doc == null)
            {
                throw new ArgumentNullException("doc");
            }

            Database db = doc.Database;
            var tm = db.TransactionManager;
            using (tm.StartTransaction())
            {
                var bt = tm.GetObject(db.BlockTableId, OpenMode.ForRead, false) as BlockTable;
                using (bt)
                {
                    ObjectId blockId = bt[BlockTableRecord.ModelSpace];
                    // Only model space is the root, so a block definition is examined only if
                    // model space reaches it through a chain of references. The visited set starts
                    // empty.
                    return Has3DObject(tm, blockId, new HashSet<ObjectId>());
                }
            }
        }

        /// <summary>
        /// Scans every entity of one block definition before recursing. It returns true as soon as
        /// a match is found, so the remaining entities and references of that definition are
        /// skipped.
        /// </summary>
        private static bool Has3DObject(TransactionManager tm, ObjectId blockId, HashSet<ObjectId> traversedBlocks)
        {
            // Created only once the first block reference appears, so a definition without
            // references skips the recursion loop entirely.
            HashSet<ObjectId> blockReferences = null;
            using (var br = tm.GetObject(blockId, OpenMode.ForRead, false) as BlockTableRecord)
            {
                foreach (ObjectId objId in br)
                {
                    var obj = tm.GetObject(objId, OpenMode.ForRead) as Entity;

                    // An entity that reports itself as not planar is treated as 3D content.
                    if (obj.IsPlanar == false)
                    {
                        return true;
                    }

                    // A custom object counts as 3D even if it passed the planarity test.
                    if (DBObject.IsCustomObject(objId))
                    {
                        return true;
                    }

                    BlockReference blockRef = obj as BlockReference;
                    if (blockRef != null)
                    {
                        if (blockReferences == null)
                        {
                            blockReferences = new HashSet<ObjectId>();
                        }

                        ObjectId nextBlockId = ObjectId.Null;
                        // A dynamic block reference is followed to its dynamic definition when
                        // that id is set. Otherwise the reference's own definition is used. A
                        // reference with neither id set is not followed.
                        if (blockRef.IsDynamicBlock == true && blockRef.DynamicBlockTableRecord.IsNull == false)
                        {
                            nextBlockId = blockRef.DynamicBlockTableRecord;
                        }
                        else if (blockRef.BlockTableRecord.IsNull == false)
                        {
                            nextBlockId = blockRef.BlockTableRecord;
                        }

                        if (nextBlockId.IsNull == false)
                        {
                            // The set removes duplicates, so twenty references to the same
                            // definition still cause a single visit.
                            blockReferences.Add(nextBlockId);
                        }
                    }
                } // foreach
            }

            // The block is marked visited before its references are followed. A definition that
            // refers back to itself, directly or through a chain, is therefore not entered again.
            // For example, if model space references A and A references A, A is scanned once.
            traversedBlocks.Add(blockId);

            if (blockReferences != null)
            {
                foreach (ObjectId blkId in blockReferences)
                {
                    if (traversedBlocks.Contains(blkId) == false)
                    {
                        if (Has3DObject(tm, blkId, traversedBlocks) == true)
                        {
                            return true;
                        }
                    }
                } // foreach
            }

            return false;
        }
    }
}
