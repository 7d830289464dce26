/*
 * Applies a source layout viewport's per-viewport layer settings (viewport freeze, color,
 * lineweight, linetype and plot style overrides) to a block reference held in a different
 * database. ApplyLVPToBlockReference first sets the reference's own properties. It then scans its
 * block definition read-only through BlockRefContentsAffectedByLVP. Only when something inside is
 * affected does it deep-clone the definition into a new block record, repoint the reference at it,
 * and have AssignLVPWithinBlockDef erase frozen entities, write overrides and explode affected
 * nested references in the copy. A stack of BlockRefProperties2 snapshots mirrors the chain of
 * enclosing references, so ByBlock properties and layer-0 entities resolve against their
 * containers. Each entity check opens its own short transaction on the source database, while
 * _dstTrans serves the destination database for the whole call.
 */
using System.Collections.Generic;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.Internal;

namespace Autodesk.AutoCAD.ExportLayout
{
  /// <summary>
  /// Keeps per-call state in fields, so an instance handles one block reference at a time, and
  /// CreatedAnonymousBlock reports on the latest call.
  /// </summary>
  sealed class PerLayerVpPropertiesForBlockRef
  {
    /// <summary>
    /// Index 0 is the top-level reference and the innermost enclosing reference is last; every push
    /// during a descent is paired with a pop.
    /// </summary>
    List<BlockRefProperties2> _blockRefStack;
    /// <summary>
    /// Started in ApplyLVPToBlockReference on the block reference's database and disposed in its
    /// finally, so the helper methods are only valid during that call.
    /// </summary>
    Transaction _dstTrans; 
    /// <summary>
    /// Its Database is the source database; every layer and override lookup goes through it.
    /// </summary>
    ObjectId _srcViewportId;
    bool _createdAnonymousBlock;

    public PerLayerVpPropertiesForBlockRef() 
    { 
      _blockRefStack = new List<BlockRefProperties2>();
      _dstTrans = null;
      _srcViewportId = ObjectId.Null;
      _createdAnonymousBlock = false;
    }

    public void ApplyLVPToBlockReference(BlockReference blockRef, ObjectId srcVpId)
    {
      // Verify failing leaves everything untouched.
      if (!(DebugUtil.Verify(blockRef != null && !srcVpId.IsNull)))
        return;

      // Layers are matched by name in the source layer table, so the reference has to come from a
      // different database than the viewport.
      if (!(DebugUtil.Verify(blockRef.Database != srcVpId.Database)))
        return;

      // Set default property state for top-level entity.
      PerVpLayerProps.SetLayerPerVpProps(blockRef, blockRef.Layer, srcVpId);

      // Ensure block-ref entity stack is empty.
      if (!(DebugUtil.Verify(_blockRefStack.Count == 0)))
        _blockRefStack.Clear();

      // Add top-level block-ref entity to stack.
      BlockRefProperties2 blockRefProps = new BlockRefProperties2(blockRef);
      // Entry 0 lets ByBlock and layer-0 entities one level down fall back to the top-level
      // reference's values.
      _blockRefStack.Add(blockRefProps);

      // Start transaction with which to access destination-database entities.
      _dstTrans = blockRef.Database.TransactionManager.StartTransaction();
  
      // Each early return below skips Commit, so disposal discards whatever this transaction did;
      // only the full path keeps the new block record.
      try
      {
        // Initialize block-reference processing state.
        _srcViewportId = srcVpId;
        _createdAnonymousBlock = false;

        // A read-only scan; when nothing inside needs changing, the shared definition is left
        // alone and no copy is made.
        if (!BlockRefContentsAffectedByLVP(blockRef))
          return;

        // Write access is needed because the reference's BlockTableRecord is reassigned below.
        if (!(DebugUtil.Verify(blockRef.IsWriteEnabled)))
          return;

        BlockTableRecord newBtr = null;

        using (IdMapping idMap = new IdMapping())
        {
          // Clone block table record.
          BlockTableRecord origBtr =
            _dstTrans.GetObject(blockRef.BlockTableRecord, OpenMode.ForRead) as
            BlockTableRecord;

          if (origBtr == null)
            return;

          BlockTable dstBt =
            _dstTrans.GetObject(
              blockRef.Database.BlockTableId, OpenMode.ForWrite) as
                BlockTable;

          if (dstBt == null)
            return;

          // Duplicate block's content.
          newBtr = new BlockTableRecord();
          newBtr.Name = "*E";

          // An invalid id is raised as DuplicateKey; the finally still disposes the transaction,
          // discarding the new record.
          ObjectId newBtrId = dstBt.Add(newBtr);

          if (!newBtrId.IsValid)
            throw new Autodesk.AutoCAD.Runtime.Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.DuplicateKey);

          // Registering the record ties it to _dstTrans, so it is kept on Commit or dropped on
          // disposal together with the clones.
          _dstTrans.AddNewlyCreatedDBObject(newBtr, true);
          newBtr.Annotative = origBtr.Annotative;
          newBtr.Origin = origBtr.Origin;

          ObjectIdCollection entsToClone = new ObjectIdCollection();
          foreach (ObjectId entId in origBtr)
            entsToClone.Add(entId);

          // Clones every entity of the original definition with the new record as owner; the
          // original definition keeps its content, so other references to it are unaffected.
          blockRef.Database.DeepCloneObjects(entsToClone, newBtrId, idMap, false);

          // Replace original content with its duplicate.
          blockRef.BlockTableRecord = newBtr.Id;
          // Only this reference now points at the copy; the flag lets callers know a new block
          // record was added.
          _createdAnonymousBlock = true;
        }

        if (newBtr != null)
          AssignLVPWithinBlockDef(newBtr);

        _dstTrans.Commit();
      }
      finally
      {
        _dstTrans?.Dispose();
      }
    }

    /// <summary>
    /// Reset to false inside the try, so a call that stops at the initial Verify checks leaves the
    /// previous call's value.
    /// </summary>
    public bool CreatedAnonymousBlock
    {
      get { return _createdAnonymousBlock; }
    }

    /// <summary>
    /// Works in passes: the first covers every entity of the copied definition, and each later pass
    /// covers only the pieces produced by explosions in the previous one. Example: a reference
    /// exploded in pass one that contained another affected reference gets that inner reference
    /// examined and exploded in pass two. The loop ends when a pass explodes nothing.
    /// </summary>
    void AssignLVPWithinBlockDef(BlockTableRecord newBtr)
    {
      ObjectIdCollection entIds = new ObjectIdCollection();
      foreach (ObjectId entId in newBtr)
        entIds.Add(entId);

      do
      {
        ObjectIdCollection entIdsToErase = new ObjectIdCollection();
        foreach (ObjectId entId in entIds)
        {
          // Opened for write even on locked layers, because the override values are written
          // straight into the entity.
          Entity ent =
            _dstTrans.GetObject(entId, OpenMode.ForWrite, false, true) as Entity;

          if (ent == null)
            continue;
        
          bool isVpFrozen = false;
          EntityAffectedByLVP(ent, true, ref isVpFrozen);

          // An entity frozen in the viewport would not show there, so it is removed from the copy.
          if (isVpFrozen)
          {
            ent.Erase();
            continue;
          }

          BlockReference nestedBlkRef = ent as BlockReference;

          if (nestedBlkRef != null &&
              DatabaseUtilities.IsTrueBlockReference(nestedBlkRef))
          {
            // Pushed after its own overrides were applied above, so its contents resolve ByBlock
            // values against the updated reference.
            BlockRefProperties2 nestedBlkRefProps =
              new BlockRefProperties2(nestedBlkRef);
            _blockRefStack.Add(nestedBlkRefProps);

            if (BlockRefContentsAffectedByLVP(nestedBlkRef))
            {
              // It is safe for us to just explode the nested Block reference.  If it
              // contained an entity that was hidden in the viewport this would
              // already have been determined and we would not have reached this
              // point
              SmartExploder exploder = new SmartExploder();
              exploder.ExplodeAndAppend(nestedBlkRef, 0.0, true, true, true, false);

              // The original reference is erased only when the explosion succeeded; otherwise it
              // stays as it is.
              if (exploder.Exploded)
              {            
                // Queued for the next pass so each piece gets its own overrides applied.
                foreach (ObjectId id in exploder.ExplodeResultIds)
                  entIdsToErase.Add(id);

                nestedBlkRef.Erase();
              }
            }

            // Pops the entry so the stack again matches the definition being walked.
            _blockRefStack.RemoveAt(_blockRefStack.Count - 1);
          }
        }
        entIds = entIdsToErase;
      }
      while (entIds.Count > 0);
    }

    /// <summary>
    /// Read-only, depth-first search that returns true at the first entity that is frozen or would
    /// change. Nested true block references are pushed before recursing and popped before the
    /// result is checked, so the stack stays balanced even on an early return.
    /// </summary>
    bool BlockRefContentsAffectedByLVP(BlockReference blockRef)
    {
      BlockTableRecord btr =
        _dstTrans.GetObject(blockRef.BlockTableRecord, OpenMode.ForRead) as
        BlockTableRecord;

      if (btr == null)
        return false;

      foreach (ObjectId entId in btr)
      {
        Entity ent =
          _dstTrans.GetObject(entId, OpenMode.ForRead, false, true) as Entity;

        if (ent == null)
          continue;

        bool isVpFrozen = false;
        if (EntityAffectedByLVP(ent, false, ref isVpFrozen))
          return true;

        if (!DatabaseUtilities.IsTrueBlockReference(ent))
          continue;

        BlockReference nestedBlkRef = ent as BlockReference;
        if (nestedBlkRef == null)
          continue;

        BlockRefProperties2 nestedBlkRefProps =
          new BlockRefProperties2(nestedBlkRef);
        _blockRefStack.Add(nestedBlkRefProps);

        bool nestedEntsAffected =
          BlockRefContentsAffectedByLVP(nestedBlkRef);

        _blockRefStack.RemoveAt(_blockRefStack.Count - 1);

        if (nestedEntsAffected)
          return true;
      }

      return false;
    }

    /// <summary>
    /// Each call opens and commits its own source-database transaction; nothing is written to the
    /// source, so Commit only closes it.
    /// </summary>
    bool EntityAffectedByLVP(Entity ent, bool apply, ref bool isVpFrozen)
    {
      bool LVPaffectsEntity = false;

      // Start transaction with which to access source-database entities.
      using (Transaction srcTrans = _srcViewportId.Database.TransactionManager.StartTransaction())
      {
        LVPaffectsEntity =
          EntityAffectedByLVP_trans(srcTrans, ent, apply, ref isVpFrozen);

        // View objects only ... nothing written ... therefore, commit
        // is preferred vs. abort.
        srcTrans.Commit();
      }
      
      return LVPaffectsEntity;
    }

    /// <summary>
    /// With apply false, it returns true as soon as any override would change the entity. With
    /// apply true, it writes the values and returns true only for a viewport-frozen layer.
    /// </summary>
    bool EntityAffectedByLVP_trans(Transaction srcTrans,
                                   Entity ent, bool apply,
                                   ref bool isVpFrozen)
    {
      // Defaults.
      isVpFrozen = false;

      // Obtain this entity's effective layer.

      string layerName = GetEffectiveEntityLayer(ent);

      // Abort if there is no effective-entity layer.
      if (layerName.Length < 1)
        return false;

      // Obtain this entity's layer table record from the source database.

      Database srcDb = _srcViewportId.Database;

      LayerTable srcLt =
        srcTrans.GetObject(srcDb.LayerTableId, OpenMode.ForRead) as LayerTable;

      // Destination layers with no namesake in the source layer table get no overrides.
      if (srcLt == null || !srcLt.Has(layerName))
        return false;

      // Get 'isVpFrozen'.

      Viewport viewport =
        srcTrans.GetObject(_srcViewportId,
                           OpenMode.ForRead, false, true) as Viewport;

      if (viewport != null &&
          srcLt.Has(layerName) &&
          viewport.IsLayerFrozenInViewport(srcLt[layerName]))
      {
        isVpFrozen = true;
        return true;
      }

      LayerTableRecord ltr =
        srcTrans.GetObject(srcLt[layerName], OpenMode.ForRead) as LayerTableRecord;

      // Direct overrides replace only properties set ByLayer; explicit entity values are kept.
      if (ltr != null && ltr.HasViewportOverrides(_srcViewportId))
      {
        LayerViewportProperties props = ltr.GetViewportOverrides(_srcViewportId);
        if (ent.Color.IsByLayer && props.IsColorOverridden)
        {
          if (apply)
            ent.Color = props.Color;
          else
            return true;
        }
        if (ent.LineWeight == LineWeight.ByLayer && props.IsLineWeightOverridden)
        {
          if (apply)
            ent.LineWeight = props.LineWeight;
          else
            return true;
        }
        if (ent.LinetypeId == ent.Database.ByLayerLinetype && props.IsLinetypeOverridden)
        {
          if (apply)
          {
            LinetypeTableRecord newLtr =
              srcTrans.GetObject(props.LinetypeObjectId, OpenMode.ForRead) as LinetypeTableRecord;
            if (newLtr != null)
              ent.Linetype = newLtr.Name;
          }
          else
            return true;
        }
        // Plot style names matter only in named-plot-style drawings, where PlotStyleMode is false.
        if (!ent.Database.PlotStyleMode)
        {
          if (ent.PlotStyleNameId.Type == PlotStyleNameType.PlotStyleNameByLayer &&
              props.IsPlotStyleOverridden)
          {
            if (apply)
              ent.PlotStyleName = props.PlotStyleName;
            else
              return true;
          }
        }
      }
      // Walks outward from the innermost reference. A ByLayer reference uses its own layer's color
      // override, a ByBlock one passes on to the next outer reference, and any explicit color
      // stops the walk. Example: an entity inside reference B (ByBlock) inside reference A
      // (ByLayer, layer "L") takes L's viewport color.
      if (ent.Color.IsByBlock)
      {
        for (int i = _blockRefStack.Count - 1; i >= 0; i--)
        {
          if (_blockRefStack[i].EntColor.IsByLayer)
          {
            string blockLayerName = _blockRefStack[i].LayerName;
            if (!srcLt.Has(blockLayerName)) break;
            LayerTableRecord blockLtr =
              srcTrans.GetObject(srcLt[blockLayerName], OpenMode.ForRead) as
              LayerTableRecord;
            if (blockLtr == null) break;
            LayerViewportProperties props = blockLtr.GetViewportOverrides(_srcViewportId);
            if (props == null || !props.IsColorOverridden) break;
            if (apply)
              ent.Color = props.Color;
            else
              return true;
            break;
          }
          if (_blockRefStack[i].EntColor.IsByBlock) continue;
          break;
        }
      }
      // Same outward walk as for color, applied to lineweight.
      if (ent.LineWeight == LineWeight.ByBlock)
      {
        for (int i = _blockRefStack.Count - 1; i >= 0; i--)
        {
          if (_blockRefStack[i].Linewt == LineWeight.ByLayer)
          {
            string blockLayerName = _blockRefStack[i].LayerName;
            if (!srcLt.Has(blockLayerName)) break;
            LayerTableRecord blockLtr =
              srcTrans.GetObject(srcLt[blockLayerName], OpenMode.ForRead) as
              LayerTableRecord;
            if (blockLtr == null) break;
            LayerViewportProperties props = blockLtr.GetViewportOverrides(_srcViewportId);
            if (props == null || !props.IsLineWeightOverridden) break;
            if (apply)
              ent.LineWeight = props.LineWeight;
            else
              return true;
            break;
          }
          if (_blockRefStack[i].Linewt == LineWeight.ByBlock) continue;
          break;
        }
      }
      // Same outward walk, matching linetype by the destination database's ByLayer and ByBlock
      // linetype ids.
      if (ent.LinetypeId == ent.Database.ByBlockLinetype)
      {
        for (int i = _blockRefStack.Count - 1; i >= 0; i--)
        {
          if (_blockRefStack[i].LinetypeIsByLayer)
          {
            string blockLayerName = _blockRefStack[i].LayerName;
            if (!srcLt.Has(blockLayerName)) break;
            LayerTableRecord blockLtr =
              srcTrans.GetObject(srcLt[blockLayerName], OpenMode.ForRead) as
              LayerTableRecord;
            if (blockLtr == null) break;
            LayerViewportProperties props = blockLtr.GetViewportOverrides(_srcViewportId);
            if (props == null || !props.IsLinetypeOverridden) break;
            if (apply)
            {
              LinetypeTableRecord newLtr =
                srcTrans.GetObject(props.LinetypeObjectId, OpenMode.ForRead) as 
                LinetypeTableRecord;
              // A missing source linetype record ends the walk without changing the entity.
              if (newLtr == null) break;
              ent.Linetype = newLtr.Name;
            }
            else
              return true;
            break;
          }
          if (_blockRefStack[i].LinetypeIsByBlock) continue;
          break;
        }
      }
      // Same outward walk for ByBlock plot styles, limited to named-plot-style drawings.
      if (!ent.Database.PlotStyleMode)
      {
        if (ent.PlotStyleNameId.Type == PlotStyleNameType.PlotStyleNameByBlock)
        {
          for (int i = _blockRefStack.Count - 1; i >= 0; i--)
          {
            if (_blockRefStack[i].PlotStyleIsByLayer)
            {
              string blockLayerName = _blockRefStack[i].LayerName;
              if (!srcLt.Has(blockLayerName)) break;
              LayerTableRecord blockLtr =
                srcTrans.GetObject(srcLt[blockLayerName], OpenMode.ForRead) as
                LayerTableRecord;
              if (blockLtr == null) break;
              LayerViewportProperties props = blockLtr.GetViewportOverrides(_srcViewportId);
              if (props == null || !props.IsPlotStyleOverridden) break;
              if (apply)
                ent.PlotStyleName = props.PlotStyleName;
              else
                return true;
              break;
            }
            if (_blockRefStack[i].PlotStyleIsByBlock) continue;
            break;
          }
        }
      }
      return false;
    }

    /// <summary>
    /// An entity on layer 0 inside a block takes the layer of the nearest enclosing reference that
    /// is not on layer 0. Example: an entity on "0" in a reference on "0" in a reference on "Walls"
    /// resolves to "Walls". When every reference is on layer 0, the name stays as the entity's own.
    /// </summary>
    string GetEffectiveEntityLayer(Entity ent)
    {
      string entLayerName = ent.Layer;
      ObjectId layer0Id = ent.Database.LayerZero;
      if (ent.LayerId == layer0Id)
      {
        for (int i = _blockRefStack.Count - 1; i >= 0; i--)
        {
          if (_blockRefStack[i].LayerId != layer0Id)
          {
            entLayerName = _blockRefStack[i].LayerName;
            break;
          }
        }
      }
      return (entLayerName);
    }
  }

  /// <summary>
  /// Snapshot of one reference's properties taken at construction, so later edits to the reference
  /// are not reflected.
  /// </summary>
  sealed class BlockRefProperties2
  {
    internal string LayerName;
    internal ObjectId LayerId;
    internal Color EntColor;
    internal LineWeight Linewt;
    internal string LinetypeName;
    internal bool LinetypeIsByLayer;
    internal bool LinetypeIsByBlock;
    internal string PlotStyleName;
    internal bool PlotStyleIsByLayer;
    internal bool PlotStyleIsByBlock;

    internal BlockRefProperties2(BlockReference blockRef)
    {
      LayerName = blockRef.Layer;
      LayerId = blockRef.LayerId;
      EntColor = blockRef.Color;
      Linewt = blockRef.LineWeight;
      LinetypeName = blockRef.Linetype;
      // Each flag compares the reference's ids with the database's ByLayer and ByBlock markers, so
      // both are false for an explicit value.
      LinetypeIsByLayer = (blockRef.LinetypeId == blockRef.Database.ByLayerLinetype);
      LinetypeIsByBlock = (blockRef.LinetypeId == blockRef.Database.ByBlockLinetype);
      PlotStyleName = blockRef.PlotStyleName;
      PlotStyleIsByLayer = (blockRef.PlotStyleNameId.Type == PlotStyleNameType.PlotStyleNameByLayer);
      PlotStyleIsByBlock = (blockRef.PlotStyleNameId.Type == PlotStyleNameType.PlotStyleNameByBlock);
    }
  }
}
