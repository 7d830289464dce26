using System;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.ExportLayout
{
    /// <summary>
    /// Helper class for faster creation of an anonymous block reference from a set of AutoCAD entities.
    /// </summary>
    internal sealed class AnonymousBlockRefBuilder
    {
        /// <summary>
        /// Builds an anonymous block from loose entities and inserts one reference to it at their
        /// lower-left corner.
        /// </summary>
        private Database _targetDb;
        private ObjectId _newBlockDefId;
        private ObjectId _newBlockRefId;
        private Point3d _basePoint;
        private Point3d _insertPoint;

        internal ObjectId NewBlockRefId
        {
            get { return _newBlockRefId; }
        }

        public AnonymousBlockRefBuilder(Database targetDb)
        {
            _targetDb = targetDb;
        }

        /// <summary>
        /// Create and insert the anonymous block reference using the given collection of AutoCAD entities.
        /// </summary>
        /// <param name="trans">The current transaction.</param>
        /// <param name="objectsToBlock">The entities which make up the anonymous block reference.</param>
        /// <returns>True if successful; false otherwise.</returns>
        internal bool CreateAndInsertAnonymousBlock(Transaction trans, DBObjectCollection objectsToBlock)
        {
            // Reset first so a failed call never leaves ids from an earlier call visible through
            // NewBlockRefId.
            _newBlockDefId = ObjectId.Null;
            _newBlockRefId = ObjectId.Null;

            if (objectsToBlock.Count == 0)
            {
                return false;
            }

            // Only the first entity's database is compared; entities from another database must
            // not be passed.
            if (objectsToBlock[0].Database != null && objectsToBlock[0].Database != _targetDb)
            {
                return false;
            }

            // create the anonymous or inline block def
            ObjectId ownerId = ObjectId.Null;
            BlockTableRecord btr = new BlockTableRecord();
            // The "*" name prefix makes the table assign a unique anonymous block name.
            btr.Name = "*E";
            BlockTable bt = trans.GetObject(_targetDb.BlockTableId, OpenMode.ForWrite, false) as BlockTable;
            _newBlockDefId = bt.Add(btr);
            if (_newBlockDefId.IsValid == false)
            {
                _newBlockDefId = ObjectId.Null;
                return false;
            }
            trans.AddNewlyCreatedDBObject(btr, true);

            // Grab the bounding box of the input entity set
            // Create a list for entities which already have an owner
            Extents3d extents = new Extents3d();
            ObjectIdCollection entsWithOwner = new ObjectIdCollection();
            foreach (DBObject dboj in objectsToBlock)
            {
                Entity entity = dboj as Entity;
                if (entity == null)
                    continue;

                // accumulate extends if valid
                try
                {
                    extents.AddExtents(GeometricExtentsCalculator.GetGeometricExtents(entity));
                }
                catch (Autodesk.AutoCAD.Runtime.Exception e)
                {
                    // Only error status 312 from the extents calculation is swallowed; such an
                    // entity adds nothing to the extents but is still blocked. Other errors
                    // propagate.
                    if (e.ErrorStatus != (Autodesk.AutoCAD.Runtime.ErrorStatus)312)
                    {
                        throw e;
                    }
                }

                // see if we should append now or assume ownership later
                ObjectId entOwnerId = entity.OwnerId;
                // New entities with no owner are appended now; owned ones are moved together later
                // with AssumeOwnershipOf.
                if (entOwnerId.IsNull)
                {
                    // no owner yet, so add it now
                    btr.AppendEntity(entity);
                    trans.AddNewlyCreatedDBObject(entity, add: true);
                }
                else
                {
                    // already has an owner, so just record the id until after they
                    // are all filled in
                    if (ownerId.IsNull)
                    {
                        // The first existing owner becomes the space that receives the new block
                        // reference.
                        ownerId = entity.OwnerId;
                    }
                    entsWithOwner.Add(entity.ObjectId);
                }
            }
            if (entsWithOwner.Count > 0)
            {
                // At this point the ownership for all objects in the set is still NOT 
                // in the anonymous block definition
                // AssumeOwnership will mark this btr as owner and set modified
                btr.AssumeOwnershipOf(entsWithOwner);
            }

            // move the entities so that the lower left corner of their extents lies on the block base point
            btr.Origin = _basePoint = new Point3d(0, 0, 0);
            // Example: extents from (10,5) to (30,20) shift the entities by (-10,-5) and insert at
            // (10,5), so drawn positions stay the same.
            _insertPoint = extents.MinPoint;
            Matrix3d moveBack = Matrix3d.Displacement(_basePoint - _insertPoint);
            foreach (DBObject dboj in objectsToBlock)
            {
                Entity entity = dboj as Entity;
                if (entity == null)
                    continue;

                entity.TransformBy(moveBack);
            }

            BlockReference blkRef = new BlockReference(_insertPoint, _newBlockDefId);
            // if no owner has been established yet, use the model blockspace
            if (ownerId.IsNull)
            {
                // With no owned inputs, the reference is placed in model space.
                ownerId = SymbolUtilityServices.GetBlockModelSpaceId(_targetDb);
            }

            BlockTableRecord ownerBtr = trans.GetObject(ownerId, OpenMode.ForWrite) as BlockTableRecord;
            if (ownerBtr != null)
            {
                _newBlockRefId = ownerBtr.AppendEntity(blkRef);
                trans.AddNewlyCreatedDBObject(blkRef, true);
            }
            // Returns true even when the owner could not be opened; NewBlockRefId is then still
            // null.
            return true;
        }
    } // end AnonymousBlockRefBuilder class
}
