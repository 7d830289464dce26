using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.DatabaseServices.Filters;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.ExportLayout.Wrappers;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;

namespace Autodesk.AutoCAD.ExportLayout;

internal sealed class HatchScale
{
    /// <summary>
    /// Scales hatch objects so that they appear to be correct scale when printed.
    /// </summary>
    /// 
    /// <param name="viewportId"> Viewport from which to export objects. </param>
    /// <param name="idMap"> Maps old id entries to duplicate clone id entries. </param>
    /// <param name="sourceObjIds"> Collection of source objects to be exported. </param>
    public void HatchScaleObjects(ObjectId viewportId, 
                                    IdMapping idMap,
                                    ObjectIdCollection sourceObjIds)
    {
        // Scale the hatch entities in the chosen viewport
        foreach (ObjectId id in sourceObjIds)
        {
            // Sources that were not cloned have no pair in the map and are skipped.
            if (idMap.Contains(id))
            {
                IdPair idPair = idMap[id];

                // A separate transaction is used for each object.
                using (Transaction vpInputTrans = viewportId.Database.TransactionManager.StartTransaction())
                {
                    // The viewport is reopened for each object, so its CustomScale is read fresh
                    // every time.
                    Viewport vpObj = vpInputTrans.GetObject(viewportId, OpenMode.ForRead, false) as Viewport;

                    // Only the clone (the pair's value) is scaled; the source hatch is left
                    // untouched.
                    HatchScaleObject(idPair.Value, vpObj.CustomScale);

                    vpInputTrans.Commit();
                }
            }
        }
    }

    /// <summary>
    /// Scale the given hatch object by the custom scale value of the viewport.
    /// </summary>
    /// 
    /// <param name="targetObjId"> A target hatch object </param>
    /// <param name="customScale"> Current viewport custom scale value </param>
    private void HatchScaleObject(ObjectId targetObjId, 
                                    double customScale)
    {
        // Null or invalid ids and erased clones are skipped before any transaction is started.
        if (!targetObjId.IsValid)
            return;
        if (targetObjId.IsErased || targetObjId.IsEffectivelyErased)
            return;

        using (Transaction vpSetTransaction = targetObjId.Database.TransactionManager.StartTransaction())
        {
            DBObject dBObj = vpSetTransaction.GetObject(targetObjId, OpenMode.ForRead, false);
            // Returning here disposes the transaction without a commit, which aborts it; nothing
            // was modified.
            if (!IsAHatchObject(dBObj))
                return;

            Hatch hatch = dBObj as Hatch;

            // Hatch that is SolidFill don't need or can not be scaled.
            if (hatch.IsSolidFill)
                return;

            // Solid fills have returned already, so only patterned hatches are opened for write.
            hatch.UpgradeOpen();
                
            // ISO patterntype, adjust scale (which is interpreted as the 
            // space between the ISO lines).
            // Predefined type, adjust scale (which is interpreted as a multipler). 
            if (hatch.PatternType == HatchPatternType.PreDefined ||
                hatch.PatternType == HatchPatternType.ISO)
                hatch.PatternScale /= customScale;

            // UserDefined patterntype, adjust pattern space value.
            if (hatch.PatternType == HatchPatternType.UserDefined)
            {
                // Dividing by the scale makes the printed spacing match the model, e.g. spacing 1
                // in a viewport at 0.5 becomes 2. A CustomScale of zero would produce an infinite
                // value.
                hatch.PatternSpace /= customScale;
            }

            // If the pattern type matches none of the branches, the commit still runs with no
            // change made.
            vpSetTransaction.Commit();
        }
    }

    /// <summary>
    /// Check if the given object is of type hatch.
    /// </summary>
    /// 
    /// <param name="obj"> Input DBObject. </param>
    /// 
    /// <returns> True if a hatch object, false if not. </returns>
    private bool IsAHatchObject(DBObject obj)
    {
        bool retVal = false;

        // If we can cast the obj as a hatch object, it is a hatch object.
        if (obj as Hatch != null)
        {
            retVal = true;
        }

        return retVal;
    }

    /// <summary>
    /// Regenerate hatch boundaries on for selective hatch objects.
    /// </summary>
    /// 
    /// <param name="hatchObjIds"> Collection of selective hatch objects. </param>
    /// <param name="hatchScales"> Collection of hatch scales for selective hatch objects. </param>
    public void UpdateHatchBoundaries(ObjectIdCollection hatchObjIds,
                                        DoubleCollection hatchScales)
    {
        // The ids and scales are parallel lists, with the scale at index i belonging to the hatch
        // at index i.
        int cnt = hatchObjIds.Count;

        // no hatch to update, or the numbers doesn't match
        if ((cnt == 0) || (hatchScales.Count != cnt))
            return;

        bool HasUpdatedHatch = false;
        // A single transaction covers every hatch, so all boundary updates are kept together or
        // discarded together.
        Transaction hatchBoundsTransaction = hatchObjIds[0].Database.TransactionManager.StartTransaction();
        {
            try
            {
                for (int i = 0; i < cnt; i++)
                {
                    ObjectId hatchId = hatchObjIds[i];
                    double hatchScale = hatchScales[i];

                    // safe check
                    if (hatchId.IsNull || hatchId.IsErased)
                        continue;

                    // Erased entries are also opened, so a hatch erased in the meantime still gets
                    // past this call; a non-hatch id gives null.
                    Hatch hatchObj = hatchBoundsTransaction.GetObject(hatchId, OpenMode.ForWrite, false, true) as Hatch;
                    // safe check
                    if (hatchObj == null)
                        continue;

                    // invalidate the existing associated boundaries (if any) and then
                    // re-create boundaries with inflation (deflation).
                    if (HatchHelper.UpdateHatchBoundaries(hatchObj, hatchScale))
                        HasUpdatedHatch = true;
                }

                // uproot the hatch reactor from each hatch object.
                foreach (ObjectId hatchId in hatchObjIds)
                {
                    // safe check
                    if (hatchId.IsNull || hatchId.IsErased)
                        continue;

                    // The reactor is removed for every listed hatch that is not erased, even when
                    // its boundary was not updated.
                    AcInternalSvc.uprootHatchReactor(hatchId);
                }

                // The commit happens only when at least one boundary changed; otherwise the
                // transaction is aborted.
                if (HasUpdatedHatch)
                    hatchBoundsTransaction.Commit();
                else
                    hatchBoundsTransaction.Abort();
            }
            finally { hatchBoundsTransaction?.Dispose(); }
        }
    }
}
