using System;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.ExportLayout;

internal sealed class PerVpLayerProps
{
    /// <summary>
    /// Applies the layer's per-viewport overrides to a cloned entity for printing purpose.
    /// 
    /// this is done to properly handle the following vps properties on layer: Color, Linetype,
    /// Lineweight, Plotting style.
    /// </summary>
    /// <param name="clonedEnt"> a cloned entity </param>
    /// <param name="layerName"> layer to process layer specific overrides </param>
    /// <param name="srcViewportId"> view port contains view-locked settings </param>
    /// <returns> a result value </returns>
    public static RetValSt SetLayerPerVpProps(Entity clonedEnt,
                                                string layerName,
                                                ObjectId srcViewportId)
    {
        // safe check
        Database srcDb = srcViewportId.Database;
        // The clone must live in a different database from the source viewport; the same database
        // is treated as an error.
        if (srcDb == clonedEnt.Database)
            return RetValSt.ErrorsOccur;

        using (Transaction layerTrans = srcDb.TransactionManager.StartTransaction())
        {
            // The layer is looked up by name in the source database, because the overrides are
            // stored on the source layer record.
            LayerTable recTable = layerTrans.GetObject(srcDb.LayerTableId, OpenMode.ForRead) as LayerTable;
            if ((recTable == null) || (!recTable.Has(layerName)))
            {
                layerTrans.Commit();
                return RetValSt.ErrorsOccur;
            }

            // info obtained from viewport layer table original color linetype lineweight plotstyle
            ObjectId idLay = recTable[layerName];
            if (!idLay.IsValid || idLay.IsErased)
            {
                layerTrans.Commit();
                return RetValSt.ErrorsOccur;
            }

            LayerTableRecord endTabRec = layerTrans.GetObject(idLay, OpenMode.ForRead) as LayerTableRecord;
            if (endTabRec == null)
            {
                layerTrans.Commit();
                return RetValSt.ErrorsOccur;
            }

            // are per vp properties overridden?
            if (!endTabRec.HasViewportOverrides(srcViewportId))
            {
                layerTrans.Commit();
                return RetValSt.NoLVPOverridden;
            }

            // The caller must have the clone open for write; this is checked only after the
            // override lookup has run.
            if (!clonedEnt.IsWriteEnabled)
            {
                layerTrans.Commit();
                return RetValSt.NoWritable;
            }
            else
            {
                // only overridden props set accordingly
                LayerViewportProperties properties = endTabRec.GetViewportOverrides(srcViewportId);
                if (properties != null)
                {
                    // color
                    if (clonedEnt.Color.IsByLayer &&
                        properties.IsColorOverridden)
                    {
                        clonedEnt.Color = properties.Color;
                    }

                    // linetype
                    if (clonedEnt.LinetypeId == clonedEnt.Database.ByLayerLinetype &&
                        properties.IsLinetypeOverridden)
                    {
                        ObjectId loId = properties.LinetypeObjectId;
                        // The linetype is opened by its id in the source transaction, while only
                        // its name is assigned. This assumes a linetype with the same name exists
                        // in the clone's database.
                        using (SymbolTableRecord targetLTTRec = layerTrans.GetObject(loId, OpenMode.ForRead) as SymbolTableRecord)
                        {
                            if (targetLTTRec != null)
                            {
                                clonedEnt.Linetype = targetLTTRec.Name;
                            }
                        }
                    }

                    // lineweight
                    if ((clonedEnt.LineWeight == LineWeight.ByLayer) &&
                        properties.IsLineWeightOverridden)
                    {
                        clonedEnt.LineWeight = properties.LineWeight;
                    }

                    // plotstyle - if database default PlotStyleMode is false we will get here.
                    // If database defaults to PlotStyleMode, PlotStyleNameId will be null
                    // and cannot be set.
                    if (!srcDb.PlotStyleMode)
                    {
                        // only set those that are ByLayer.
                        if (string.Equals(clonedEnt.PlotStyleName, "ByLayer", StringComparison.OrdinalIgnoreCase) &&
                            properties.IsPlotStyleOverridden)
                        {
                            clonedEnt.PlotStyleName = properties.PlotStyleName;
                        }
                    }
                }
            }

            layerTrans.Commit();
        }

        return RetValSt.Success;
    }

    /// <summary>
    /// Applies the per-viewport overrides of the cloned entity's own layer.
    /// </summary>
    /// <param name="clonedEnt"> a cloned entity  </param>
    /// <param name="srcViewportId"> the view port </param>
    /// <returns> result value </returns>
    public static RetValSt SimpleEntityPerVpProps(Entity clonedEnt,
                                                    ObjectId srcViewportId)
    {
        // safe check
        Database srcDb = srcViewportId.Database;
        // The layer belongs to the clone's database, so this transaction runs there rather than in
        // the source.
        Database cpyDb = clonedEnt.Database;
        if (srcDb == cpyDb)
            return RetValSt.ErrorsOccur;

        using (Transaction layerTrans = cpyDb.TransactionManager.StartTransaction())
        {
            // info obtained from clonedEnt hence the layer wil be in the
            // database of the cloned entity.
            ObjectId idLay = clonedEnt.LayerId;

            if (!idLay.IsValid || idLay.IsErased)
            {
                layerTrans.Commit();
                return RetValSt.ErrorsOccur;
            }

            // Layer 0 gets special handling because entities inside blocks on layer 0 take the
            // layer of the insert.
            if (SymbolUtilityServices.GetLayerZeroId(clonedEnt.Database) == idLay)
            {
                // Entities on layer 0 owned by a block table record that is
                // not a layout are reported as layer zero.
                ObjectId ownerId = clonedEnt.OwnerId;
                DBObject tmpOwner = layerTrans.GetObject(ownerId, OpenMode.ForRead, false, true);
                // This return and the LayerZero return leave without a commit, so the transaction
                // is disposed and aborted; it was read-only.
                if (null == tmpOwner)
                    return RetValSt.ErrorsOccur;

                BlockTableRecord ownerBlock = tmpOwner as BlockTableRecord;

                // layer 0 return
                if (null != ownerBlock && false == ownerBlock.IsLayout)
                    return RetValSt.LayerZero;
            }

            // A layer-0 entity owned by a layout falls through, and its overrides are applied like
            // any other layer.
            layerTrans.Commit();
        }

        // Layer of the cloned entity.
        string curlayer = clonedEnt.Layer;

        // per viewport processing
        return SetLayerPerVpProps(clonedEnt, curlayer, srcViewportId);
    }
}
