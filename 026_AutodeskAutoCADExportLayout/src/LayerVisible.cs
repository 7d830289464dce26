using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.DatabaseServices.Filters;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.ExportLayout.Wrappers;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;

namespace Autodesk.AutoCAD.ExportLayout;

internal sealed class LayerVisible
{
    /// <summary>
    /// Given an entity, check if it is on a visible layer without 
    /// regard to the visibility of the layer itself.
    /// </summary>
    /// 
    /// <param name="entity"> Incoming entity </param>
    /// <param name="viewport"> Viewport from which to obtain layer visibility information </param>
    /// 
    /// <returns> true - on visible layer, false not visible </returns>
    public static bool IsEntityOnVisibleLayer(Entity entity, Viewport viewport)
    {
        // A null entity or viewport counts as not visible.
        if ((null == entity) || (null == viewport))
            return false;

        // Is the entity's layer id usable?
        ObjectId layerIndex = entity.LayerId;
        // A layer that is not resident cannot be opened here, so it is treated as hidden.
        if (!layerIndex.IsValid || layerIndex.IsErased || !layerIndex.IsResident)
            return false;

        using (Transaction vpLayerTransaction = entity.Database.TransactionManager.StartTransaction())
        {
            LayerTableRecord layerRecord = vpLayerTransaction.GetObject(layerIndex, OpenMode.ForRead) as LayerTableRecord;
            if (layerRecord == null)
            {
                // Every early exit commits the read-only transaction before returning.
                vpLayerTransaction.Commit();
                return false;
            }

            // Is it on a dependent xRef'd layer? 
            if (layerRecord.IsDependent)
            {
                vpLayerTransaction.Commit();
                return false;
            }

            // Is the layer off or frozen?
            if (layerRecord.IsOff || layerRecord.IsFrozen)
            {
                vpLayerTransaction.Commit();
                return false;
            }

            // The viewport checks below use only the viewport and the layer id, so they run after
            // this transaction has closed.
            vpLayerTransaction.Commit();
        }

        // Is it on a layer which is frozen in the current viewport
        if (viewport.IsLayerFrozenInViewport(layerIndex))
            return false;

        // Is this entity exclusive to model viewport
        if (AcInternalSvc.IsModelDocView(viewport) &&
            !AcInternalSvc.IsExclusiveToModelDocView(entity, viewport))
            return false;

        // Global off/frozen state, per-viewport freeze, and the model doc view rule must all pass.
        return true;
    }

    /// <summary>
    /// Given a collection of entities, create a new collection of only those
    /// entities found to be on visible layers ignoring all else.
    /// </summary>
    /// <param name="entIdCollection"> Incoming collection of entities </param>
    /// <param name="viewportId"> Id of viewport from which to obtain layer visibility infromation </param>
    /// 
    /// <returns> Collection of entities completely on visible layers </returns>
    public static ObjectIdCollection EntitiesOnVisibleLayer(ObjectIdCollection entIdCollection,
                                                            ObjectId viewportId)
    {
        // The result keeps the input order; a missing or non-viewport id returns an empty
        // collection.
        ObjectIdCollection retColl = new ObjectIdCollection();

        using (Transaction vpEntTransaction = viewportId.Database.TransactionManager.StartTransaction())
        {
            Viewport viewport = vpEntTransaction.GetObject(viewportId, OpenMode.ForRead) as Viewport;
            if (viewport == null)
            {
                vpEntTransaction.Commit();
                return retColl;
            }

            // Loop thru the entities
            foreach (ObjectId id in entIdCollection)
            {
                // Ids that are not entities are silently left out.
                Entity entity = vpEntTransaction.GetObject(id, OpenMode.ForRead) as Entity;
                if (entity == null)
                    continue;

                if (IsEntityOnVisibleLayer(entity, viewport))
                {
                    // Yippee, we have a winner
                    retColl.Add(id);
                }
            }   // End looping thru entities

            vpEntTransaction.Commit();
        }

        return retColl;
    }
}
