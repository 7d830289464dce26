/*
 * Rescales cloned dimensions to match a viewport's custom scale. DimensionScaleObjects walks the
 * source ids and picks those whose clone is a live dimension. GetDimObjectAssociativeType then
 * classifies the source dimension by the space of its associated geometry and may supply a
 * viewport in place of the caller's. DimscaleScaleObj writes the new Dimscale, Dimlfac and
 * annotative flag onto the clone. GetOwnerSpace climbs owner links to find model or paper space.
 * The class holds no fields, each method opens and commits its own transactions, and
 * UpdateDimBreak, which recomputes break geometry for one dimension or multileader, is used
 * separately.
 */
using System;

using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.Internal;

namespace Autodesk.AutoCAD.ExportLayout
{
    /// <summary>
    /// Internal class for dimension scale feature
    /// </summary>
    /// 
    sealed class DimensionScale
    {
        /// <summary>
        /// Function to support for Dimension scaling
        /// </summary>
        /// 
        /// <param name="viewportId">Viewport ObjectId</param>
        /// <param name="clonedObjectsIdMap">Id mapping of cloned objects</param>
        /// <param name="sourceObjIds">Source object ids</param>
        
        internal void DimensionScaleObjects(ObjectId viewportId,
                            IdMapping clonedObjectsIdMap, ObjectIdCollection sourceObjIds)
        {
            // Holds the viewport found among a dimension's associated geometry; it is passed by
            // ref and only filled while still null.
            ObjectId vpId = ObjectId.Null;
            DimAssociativityType dimAssociativeType;

            foreach (ObjectId objId in sourceObjIds)
            {
                // In each pair the Key is the source id and the Value is the clone; source ids
                // missing from the map are skipped.
                if (clonedObjectsIdMap.Contains(objId))
                {
                    IdPair keyValuePair = clonedObjectsIdMap[objId];
                    if (keyValuePair.Key.IsNull)
                        continue;

                    // The dimension test runs on the source object, while the clone only has to
                    // exist and not be erased.
                    if (IsADimensionObject(keyValuePair.Key) &&
                        !keyValuePair.Value.IsNull &&
                        !keyValuePair.Value.IsEffectivelyErased &&
                        !keyValuePair.Value.IsErased)
                    {
                        // Must be reset for every dimension, or a viewport found for an earlier
                        // dimension would be reused for later ones.
                        vpId = ObjectId.Null;
                        dimAssociativeType = GetDimObjectAssociativeType(keyValuePair.Key, ref vpId);
                        // A viewport the source dimension was associated with takes priority over
                        // the viewport passed in by the caller.
                        if (vpId.IsNull)
                            DimscaleScaleObj(keyValuePair, viewportId, dimAssociativeType);
                        else
                            DimscaleScaleObj(keyValuePair, vpId, dimAssociativeType);
                    }
                }
            }
        }


        ///<summary>
        /// calculates and scales the dimensions in the paperspace
        ///</summary>
        /// 
        ///<param name="clonedIdPair"> Source to destination Id Pair for cloned object </param>
        ///<param name="viewportId"> Viewport ObjectId </param>
        ///<param name="dimAssociativeType"> Type of dimension associativity </param>

        private void DimscaleScaleObj(IdPair clonedIdPair, ObjectId viewportId, DimAssociativityType dimAssociativeType)
        {
            using (Transaction trans =
                clonedIdPair.Value.Database.TransactionManager.StartTransaction())
            {
                // Returning here disposes the transaction without committing, so the clone is left
                // unchanged.
                if (clonedIdPair.Value.IsNull ||
                    !clonedIdPair.Value.IsValid ||
                    clonedIdPair.Value.IsErased ||
                    clonedIdPair.Value.IsEffectivelyErased)
                    return;

                // Opened for write without opening erased objects, and forced open even if its
                // layer is locked.
                Dimension dimObj =
                   trans.GetObject(clonedIdPair.Value, OpenMode.ForWrite, false, true)
                        as Dimension;

                if (dimObj == null)
                    return;

                // The viewport may live in a different database than the clone, so it gets its own
                // nested transaction from its own database.
                using (Transaction vpTrans =
                    viewportId.Database.TransactionManager.StartTransaction())
                {
                    Viewport vpObj =
                        vpTrans.GetObject(viewportId, OpenMode.ForRead) as Viewport;

                    // Owner space is taken from the source dimension (the Key), not from the
                    // clone.
                    DimOwnerSpace clonedOwnerSpace = GetOwnerSpace(clonedIdPair.Key, vpTrans);
                    switch (dimAssociativeType)
                    {
                        // Example: a model space dimension that is not annotative, with Dimscale
                        // 1, Dimlfac 1 and CustomScale 0.5, becomes annotative, gets Dimscale 0.5
                        // and Dimlfac 1/0.5 = 2. A Dimlfac of zero or below is replaced by |1/0.5|
                        // = 2 instead.
                        case DimAssociativityType.NonAssociative:
                            if (clonedOwnerSpace == DimOwnerSpace.ModelSpace)
                            {
                                // Both branches multiply Dimscale the same way, and only a
                                // non-annotative dimension also has its annotative flag set.
                                if (dimObj.Annotative == AnnotativeStates.False)
                                {
                                    dimObj.Annotative = AnnotativeStates.True;
                                    dimObj.Dimscale *= vpObj.CustomScale; ;
                                }
                                else
                                {
                                    dimObj.Dimscale *= vpObj.CustomScale;
                                }

                                if (dimObj.Dimlfac > 0)
                                {
                                    dimObj.Dimlfac /= System.Math.Abs(vpObj.CustomScale);
                                }
                                else
                                {
                                    dimObj.Dimlfac = System.Math.Abs(1 / vpObj.CustomScale);
                                }
                            }
                            else
                            {
                                // Dimensions outside model space keep their scale and only lose a
                                // negative sign on Dimlfac, so -2 becomes 2.
                                dimObj.Dimlfac = System.Math.Abs(dimObj.Dimlfac);
                            }
                            break;

                        // Uses the same model space arithmetic as the non-associative case.
                        // Outside model space, only paper space owners get Dimlfac made positive,
                        // and an unresolved owner is left untouched.
                        case DimAssociativityType.AssociativeToModelSpaceObj:
                            if (clonedOwnerSpace == DimOwnerSpace.ModelSpace)
                            {
                                if (dimObj.Annotative == AnnotativeStates.False)
                                {
                                    dimObj.Annotative = AnnotativeStates.True;
                                    dimObj.Dimscale *= vpObj.CustomScale; ;
                                }
                                else
                                {
                                    dimObj.Dimscale *= vpObj.CustomScale;
                                }

                                if (dimObj.Dimlfac > 0)
                                {
                                    dimObj.Dimlfac /= System.Math.Abs(vpObj.CustomScale);
                                }
                                else
                                {
                                    dimObj.Dimlfac = System.Math.Abs(1 / vpObj.CustomScale);
                                }
                            }
                            else
                            {
                                if (clonedOwnerSpace == DimOwnerSpace.PaperSpace)
                                {
                                    dimObj.Dimlfac = System.Math.Abs(dimObj.Dimlfac);
                                }
                            }
                            break;
                        // AssociativeToPaperSpaceObj lands here, which leaves the dimension
                        // unchanged while both transactions still commit.
                        default:
                            break;
                    }
                    // The inner viewport transaction is committed before the outer dimension
                    // transaction.
                    vpTrans.Commit();
                }
                trans.Commit();
            }
        }


        ///<summary>
        /// Returns associativity of the dimension object with the geometry.
        /// In most of the cases it will be non-associative as there is
        /// no viewport to one to one mapping while cloning the database
        ///</summary>
        /// 
        ///<param name="objId"> ObjectId of the dimension object </param>
        ///<param name="vpId"> Mapped viewportId in the final cloned database </param>
        ///
        ///<returns> Associativity of dimension object </returns>

        private DimAssociativityType GetDimObjectAssociativeType(ObjectId objId, ref ObjectId vpId)
        {
            // This default is returned when the object is not a dimension, has no association, or
            // has no live associated geometry.
            DimAssociativityType dimAssociativeType = DimAssociativityType.NonAssociative;

            //For a dimension, getting geometry object is the only reason 
            //for getting a dimension associative id in this implementation
            using (Transaction trans = objId.Database.TransactionManager.StartTransaction())
            {
                if (trans.GetObject(objId, OpenMode.ForRead, false) is Dimension)
                {
                    // An id that is null means the dimension has no association object, so it
                    // stays non-associative.
                    ObjectId dimAssocId = DimensionAssociation.GetDimensionAssociationId(objId);
                    if (!dimAssocId.IsNull)
                    {
                        DimensionAssociation dimAssoc =
                            trans.GetObject(dimAssocId, OpenMode.ForRead) as DimensionAssociation;

                        if (dimAssoc != null && dimAssoc.DimAssocGeomIds.Count > 0)
                        {
                            // Viewports are skipped and only the first one is remembered. The loop
                            // stops at the first other live geometry. Example: geometry [viewport
                            // V, line in model space] sets vpId to V and returns
                            // AssociativeToModelSpaceObj.
                            foreach (ObjectId assocId in dimAssoc.DimAssocGeomIds)
                                if (!assocId.IsNull &&
                                   !assocId.IsEffectivelyErased &&
                                   !assocId.IsErased)
                                {
                                    // Forced open even on a locked layer. An object that cannot be
                                    // opened is skipped rather than ending the scan.
                                    DBObject obj = trans.GetObject(assocId, OpenMode.ForRead, false, true);
                                    if (obj == null)
                                        continue;

                                    if (obj is Viewport)
                                    {
                                        if (vpId.IsNull)
                                            vpId = assocId;
                                        continue;
                                    }

                                    DimOwnerSpace clonedOwnerSpace = GetOwnerSpace(assocId, trans);

                                    if (clonedOwnerSpace == DimOwnerSpace.ModelSpace)
                                    {
                                        dimAssociativeType = DimAssociativityType.AssociativeToModelSpaceObj;
                                        break;
                                    }
                                    else
                                    {
                                        // Geometry whose owner cannot be resolved still ends the
                                        // scan, so the result stays NonAssociative.
                                        if (clonedOwnerSpace ==
                                            DimOwnerSpace.PaperSpace)
                                        {
                                            dimAssociativeType = DimAssociativityType.AssociativeToPaperSpaceObj;
                                        }
                                        break;
                                    }
                                }
                        }
                    }
                }
                trans.Commit();
            }
            return dimAssociativeType;
        }


        ///<summary>
        /// Recursive function to get the Owner Space of the given Object ID
        ///</summary>
        /// 
        ///<param name="objId"> ObjectId of the entity </param>
        ///<param name="trans"> Transaction of the entity's database </param>
        ///
        ///<returns> Block table record child </returns>

        private DimOwnerSpace GetOwnerSpace(ObjectId objId, Transaction trans)
        {
            // These are the model space and paper space block ids of the object's own database, so
            // an object is only compared with blocks in its own database.
            ObjectId msId = SymbolUtilityServices.GetBlockModelSpaceId(objId.Database);
            ObjectId psId = SymbolUtilityServices.GetBlockPaperSpaceId(objId.Database);
            DBObject dbObj = trans.GetObject(objId, OpenMode.ForRead, false, true);
            if (dbObj.OwnerId == msId)
                return DimOwnerSpace.ModelSpace;

            if (dbObj.OwnerId == psId)
                return DimOwnerSpace.PaperSpace;

            // The recursion ends at model space, at paper space, or at the first object with a
            // null owner.
            if (dbObj.OwnerId.IsNull)
                return DimOwnerSpace.OwnerNotFound;

            // Otherwise the search climbs one level to the owner and repeats the same checks
            // there.
            return GetOwnerSpace(dbObj.OwnerId, trans);
        }


        ///<summary>
        /// Check to see if the entity is a dimension
        ///</summary>
        /// 
        ///<param name="objId"> Entity ObjectId to be checked for dimension</param>
        ///
        ///<returns> True if the entity is a dimension</returns>

        private bool IsADimensionObject(ObjectId objId)
        {
            // Opens the object only to test its type, and the transaction is committed without
            // changes.
            bool isDim = false;
            using (Transaction trans = objId.Database.TransactionManager.StartTransaction())
            {
                // Passing false for openErased means an erased object is not opened for this type
                // test.
                if (trans.GetObject(objId, OpenMode.ForRead, false) is Dimension)
                    isDim = true;
                trans.Commit();
            }
            return isDim;
        }

        /// <summary>
        /// Function to update the dim breaks
        /// </summary>
        /// <param name="obj">Dimension or multileader object</param>
        public void UpdateDimBreak(DBObject obj)
        {
            // A null object is ignored without error.
            if (obj == null)
                return;

            if (obj is Dimension)
            {
                Dimension dim = obj as Dimension;
                if (dim != null)
                {
                    // The whole dimension block is recomputed, and the method returns at once so
                    // the multileader branch is never reached.
                    dim.RecomputeDimensionBlock(true);
                    return;
                }
            }
            else if (obj is MLeader)
            {
                MLeader mld = obj as MLeader;
                if (mld != null)
                {
                    // For a multileader only its break points are recomputed. Objects that are
                    // neither dimensions nor multileaders fall through unchanged.
                    mld.recomputeBreakPoints();
                }
            }
        }
    }
}
