using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Text;

using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.Internal;

using Exception = Autodesk.AutoCAD.Runtime.Exception;
using Autodesk.AutoCAD.ExportLayout.Wrappers;

namespace Autodesk.AutoCAD.ExportLayout
{
  /// <summary>
  /// Accumulates state while exporting a specified layout.
  /// </summary>
  public sealed class Engine
  {
    private static Engine _engine = null;

    /// <summary>
    /// Singleton pattern instance accessor.
    /// </summary>
    public static Engine Instance() { if (_engine == null) _engine = new Engine(); return _engine; }

    private Dictionary<ObjectId, ExportedViewportData> _viewportDataDictionary = null;
    private Database _sourceDb = null;
    private Database _targetDb = null;
    private ObjectId _layoutId = ObjectId.Null;
    private ObjectId _paperspaceViewportId = ObjectId.Null;
    private string _progressBarDesc = null;
    private ErrorStatus _engineStatus = ErrorStatus.Succeeded;

    private ObjectIdCollection _hatchObjIds = null;
    private DoubleCollection _hatchScales = null;

    /// <summary>
    /// Private constructor because it is a singleton, managed/created by 'Instance()'
    /// </summary>
    private Engine()
    {
    }

    private void Initialize(ObjectId layoutId)
    {
      _engineStatus = ErrorStatus.Succeeded;

      _layoutId = layoutId;
      _sourceDb = layoutId.Database;
      _targetDb = new Database(true, true);
      _paperspaceViewportId = ObjectId.Null;
      _viewportDataDictionary = null;

      // for hatch scaling.
      _hatchObjIds = new ObjectIdCollection();
      _hatchScales = new DoubleCollection();
    }

    private void Reset()
    {
      _progressBarDesc = null;

      _layoutId = ObjectId.Null;
      _sourceDb = null;
      _targetDb = null;
      _paperspaceViewportId = ObjectId.Null;

      if (_viewportDataDictionary != null)
      {
        foreach (KeyValuePair<ObjectId, ExportedViewportData> kvp in _viewportDataDictionary)
          kvp.Value.Dispose();
        _viewportDataDictionary.Clear();
        _viewportDataDictionary = null;
      }

      // for hatch scaling.
      if (_hatchObjIds != null)
      {
        _hatchObjIds.Clear();
        _hatchObjIds = null;
      }

      if (_hatchScales != null)
      {
        _hatchScales.Clear();
        _hatchScales = null;
      }
    }

    /// <summary>
    /// The output progress bar will display this descriptive string.
    /// </summary>
    public string ProgressBarDescription { set { _progressBarDesc = value; } }

    /// <summary>
    /// The engine status
    /// </summary>
    public ErrorStatus EngineStatus
    {
      get { return _engineStatus; }
      set { _engineStatus = value; }
    }

    private Dictionary<ObjectId, ExportedViewportData> ViewportData { get { return _viewportDataDictionary; } }

    private bool PreProcessDatabase()
    {
      return true;
    }

    private void CacheAllViewportData(ObjectIdCollection viewports)
    {
      // Viewports must be ordered with the paper space viewport at index 0; GatherObjectsForExport
      // adds it first, and this loop marks only index 0 as paper space.
      _viewportDataDictionary = new Dictionary<ObjectId, ExportedViewportData>(viewports.Count);

      for (int i = 0; i < viewports.Count; ++i)
      {
        ObjectId vpId = viewports[i];

        // assert proper vp ordering, paper vp 1st.
        if (i == 0)
          _paperspaceViewportId = vpId;

        // build vp2Data, stores all vp-related data for the lifetime of the application, cleared at Reset()
        ViewportData[vpId] = new ExportedViewportData(i == 0);

        // store selected viewport properties
        CacheViewportViewProperties(vpId);
      }
    }

    /// <summary>
    /// -Adds non-rect viewport clone
    /// -Adds clone of base viewport rect.
    /// -Erase per-layout-vp non-rect clone
    /// 
    /// If the user has entered non-rect viewports, those entities are not accessible when we attempt to draw objects
    /// to the modelspace viewport, which is maximized to the paper size.
    /// This method copies the entities to modelspace only for the drawing of base (rectangular) viewport geometry, then
    /// erases the entities.  This way, the vector polylines in the paper layout that were exported are also available
    /// in modelspace as polylines to maintain the frame border.
    /// </summary>
    /// <param name="viewports"></param>
    private void CreateViewportBoundaries(ObjectIdCollection viewports)
    {
      // Index 0 is always the paper space viewport, so fewer than two entries means there are no
      // floating viewports to frame.
      if (viewports.Count < 2) // 0: paper, 1: the main viewport, 2-N are inners, the ones we care about.
        return; // there are no inner viewports in this layout. 

      using (Transaction targetTrans = _targetDb.TransactionManager.StartTransaction())
      {
        using (Transaction sourceTrans = _sourceDb.TransactionManager.StartTransaction())
        {
          ObjectId targetBlockTableId = SymbolUtilityServices.GetBlockModelSpaceId(_targetDb);

          BlockTableRecord targetMspace = targetTrans.GetObject(targetBlockTableId, OpenMode.ForRead, false) as BlockTableRecord;

          if (!DebugUtil.Verify(targetMspace != null))
            return;

          Viewport srcPaperVp = sourceTrans.GetObject(viewports[0], OpenMode.ForRead, false, true) as Viewport;

          if (srcPaperVp == null)
            return;

          // Starts at 1 to skip the paper space viewport, which gets no boundary.
          for (int index = 1; index < viewports.Count; ++index)
          {
            ObjectId vpId = viewports[index];

            if (!DebugUtil.Verify(ViewportData.ContainsKey(vpId)))
              continue; // should have an entry in the viewport data dictionary for this viewport

            Entity targetVpBoundaryClone = null;
            Viewport srcVp = sourceTrans.GetObject(vpId, OpenMode.ForRead) as Viewport;

            if (srcVp.NonRectClipOn)
            {
              // make a copy of the non-rect-clip boundary in the modelspace.
              ObjectId nonRectBoundaryId = srcVp.NonRectClipEntityId;
              if ((nonRectBoundaryId.IsValid) && (!nonRectBoundaryId.IsErased))
              {
                using (IdMapping entitiesMap = new IdMapping())
                {
                  using (ObjectIdCollection objIds = new ObjectIdCollection())
                  {
                    objIds.Add(nonRectBoundaryId);

                    // The non-rectangular clip entity is cloned into target model space; if the
                    // clone is missing or erased the viewport gets no boundary record and no
                    // invisibility flag at all, because continue skips the rest of the iteration.
                    _targetDb.WblockCloneObjects(objIds, targetBlockTableId, entitiesMap, DuplicateRecordCloning.Ignore, false);

                    if (!entitiesMap.Contains(nonRectBoundaryId))
                      continue;

                    IdPair idPair = entitiesMap.Lookup(nonRectBoundaryId);

                    if (idPair.Value.IsNull || idPair.Value.IsErased)
                      continue;

                    Entity vpBoundaryClone = targetTrans.GetObject(idPair.Value, OpenMode.ForRead, false, true) as Entity;
                    targetVpBoundaryClone = vpBoundaryClone;

                    _viewportDataDictionary[vpId].ClonedVpNonRectClipObjId = idPair.Value;
                  }
                }
              }
            }

            if (srcVp.Visible)
            {
              // Falls back to a polyline built from the viewport when there is no usable clone:
              // none cloned, or the clone is not a planar curve, which the trimmer needs.
              if ((targetVpBoundaryClone == null) || (targetVpBoundaryClone.ObjectId.IsNull) || (!(targetVpBoundaryClone is Curve)) || (!targetVpBoundaryClone.IsPlanar))
              {
                targetVpBoundaryClone = CreatePlineFromVp.CreatePolylineFromViewport(srcVp);

                // A generated rectangle standing in for a non-rectangular clip is only a trim aid,
                // so it is marked for erasure after export.
                _viewportDataDictionary[vpId].TargetVpBoundaryIsTemporary = srcVp.NonRectClipOn;

                // get the bounding region for a non-rect
                targetMspace.UpgradeOpen();
                targetMspace.AppendEntity(targetVpBoundaryClone);
                targetTrans.AddNewlyCreatedDBObject(targetVpBoundaryClone, true);
                targetMspace.DowngradeOpen();

                CreatePlineFromVp.SetPolylineProps(targetVpBoundaryClone as Polyline, srcVp);
              }
            }

            // if the viewport boundary is invisible (could be on an invisible layer or have Visible false)
            if (!srcVp.NonRectClipOn)
            {
              // A rectangular boundary is invisible when its layer is hidden in paper space or the
              // viewport is not Visible; for non-rectangular clips only the clip entity's layer
              // counts.
              if (!LayerVisible.IsEntityOnVisibleLayer(srcVp, srcPaperVp))
                _viewportDataDictionary[vpId].IsBoundaryInvisible = true;
              else if (!srcVp.Visible)
                _viewportDataDictionary[vpId].IsBoundaryInvisible = true;
            }
            else
            {
              Entity boundary = sourceTrans.GetObject(srcVp.NonRectClipEntityId, OpenMode.ForRead, false, true) as Entity;
              if ((boundary != null) && (!LayerVisible.IsEntityOnVisibleLayer(boundary, srcPaperVp)))
                _viewportDataDictionary[vpId].IsBoundaryInvisible = true;
            }

            // TargetVpBoundaryId: a clone of the DRAWABLE entity on the paper, in the same place and at the same size.
            if (targetVpBoundaryClone != null)
            {
              _viewportDataDictionary[vpId].TargetVpBoundaryId = targetVpBoundaryClone.ObjectId;

              PerVpLayerProps.SimpleEntityPerVpProps(targetVpBoundaryClone, _paperspaceViewportId);

              if (!srcVp.NonRectClipOn)
              {
                // nonrect viewports are handled separately.
                targetVpBoundaryClone.LinetypeId = _targetDb.ContinuousLinetype;
              }
            }
          }
        }

        targetTrans.Commit();
      }
    }

    private void EraseViewportExtentPolyline(ObjectIdCollection viewports)
    {
      for (int index = 1; index < viewports.Count; ++index)
      {
        bool eraseVpBoundaryClone = false;
        ObjectId vpId = viewports[index];

        if (_viewportDataDictionary[vpId].TargetVpBoundaryIsTemporary)
          eraseVpBoundaryClone = true;
        else if (_viewportDataDictionary[vpId].IsBoundaryInvisible)
          eraseVpBoundaryClone = true;

        if (eraseVpBoundaryClone)
          if (!_viewportDataDictionary[vpId].TargetVpBoundaryId.IsNull)
            using (Transaction targetTrans = _targetDb.TransactionManager.StartTransaction())
            {
              DBObject vpBoundaryClone = targetTrans.GetObject(_viewportDataDictionary[vpId].TargetVpBoundaryId, OpenMode.ForWrite, false, true);
              if (vpBoundaryClone != null)
                vpBoundaryClone.Erase();

              if (_viewportDataDictionary[vpId].IsBoundaryInvisible)
                if (_viewportDataDictionary[vpId].ClonedVpNonRectClipObjId.IsValid)
                {
                  DBObject ClonedVpNonRectClipObj = targetTrans.GetObject(_viewportDataDictionary[vpId].ClonedVpNonRectClipObjId, OpenMode.ForWrite, false, true);
                  if (ClonedVpNonRectClipObj != null)
                    ClonedVpNonRectClipObj.Erase();
                }
              targetTrans.Commit();
            }
      }
    }

    private void ExportOneViewport(ObjectId viewportId, ObjectIdCollection candidateObjects, bool doTrimming)
    {
      if (!ViewportData.ContainsKey(viewportId))
        return;

      using (Transaction sourceTrans = _sourceDb.TransactionManager.StartTransaction())
      {
        Viewport viewport = sourceTrans.GetObject(viewportId, OpenMode.ForRead, false, true) as Viewport;

        if (viewport == null)
          return;

        // We will not visit 'off' viewports in our export 
        if (!viewport.On)
          return;

        sourceTrans.Commit();
      }

      // Set the target database's currentViewport (used in ExportOneViewport) to the viewport we are working on.
      using (new AnnotativeScaleSetter(viewportId))
      {
        // Do not clone model space, but look at the objects and determine what to do with them.
        if (!FilterObjectSet(viewportId, candidateObjects))
          return;
        // The target's annotation scale is set to this viewport's before cloning so annotative
        // objects take that scale's representation.
        AnnoObjectHandler.SetCurrentAnnotationScale(viewportId, _targetDb, true);

        // Clone the objects into the viewport from the source space origin point.
        CloneAndTrim(viewportId, doTrimming);
        // Pull apart any objects in zero max-x/y/z that didn't make the clone cut.
        ExplodeAndTrim(viewportId, doTrimming);
      }
    }

    private void CloneAndTrim(ObjectId viewportId, bool doTrimming)
    {
      using (IdMapping entitiesMap = new IdMapping())
      {
        using (Transaction targetTrans = _targetDb.TransactionManager.StartTransaction())
        {
          // For all explodable objects, y axis
          //   WBlock clone the objects to modelspace from the origin.
          _targetDb.WblockCloneObjects(ViewportData[viewportId].SourceObjectIdsForClone,
              SymbolUtilityServices.GetBlockModelSpaceId(_targetDb),
              entitiesMap,
              DuplicateRecordCloning.Ignore, false);

          targetTrans.Commit();
        }

        DimensionScale dimScale = new DimensionScale();
        dimScale.DimensionScaleObjects(viewportId,
            entitiesMap,
            ViewportData[viewportId].SourceObjectIdsForClone);

        HatchScale hatchScale = new HatchScale();
        hatchScale.HatchScaleObjects(viewportId,
            entitiesMap,
            ViewportData[viewportId].SourceObjectIdsForClone);

        FieldAjustment.AdjustFieldText(_sourceDb,
            _targetDb,
            entitiesMap,
            ViewportData[viewportId].SourceObjectIdsForClone);

        ViewportDataCache srcVpDataCache = new ViewportDataCache(viewportId);
        ViewportDataCache vpDataCache = new ViewportDataCache(_targetDb.CurrentViewportTableRecordId);

        ObjectIdCollection newObjs = new ObjectIdCollection();

        using (Transaction targetTrans = _targetDb.TransactionManager.StartTransaction())
        {
          ObjectId targetBlockTableId = SymbolUtilityServices.GetBlockModelSpaceId(_targetDb);
          BlockTableRecord targetMspace = targetTrans.GetObject(targetBlockTableId, OpenMode.ForRead, false) as BlockTableRecord;
          if (targetMspace == null)
            return;

          Entity boundaryClone = null;
          if (doTrimming)
          {
            if (!ViewportData[viewportId].TargetVpBoundaryId.IsNull)
              boundaryClone = targetTrans.GetObject(ViewportData[viewportId].TargetVpBoundaryId, OpenMode.ForRead, false, true) as Entity;
          }

          // Reorders SourceObjectIdsForClone so leaders are processed after the objects they may
          // reference.
          PreTrimProcessForLeader(targetTrans, entitiesMap, ViewportData[viewportId]);

          foreach (ObjectId sourceEntity in ViewportData[viewportId].SourceObjectIdsForClone)
          {
            if (entitiesMap.Contains(sourceEntity))
            {
              IdPair entityIdPair = entitiesMap[sourceEntity];

              ObjectId valueClone = entityIdPair.Value;
              if (!valueClone.IsNull && !valueClone.IsErased)
              {
                Entity entity = targetTrans.GetObject(entityIdPair.Value, OpenMode.ForWrite, false, true) as Entity;
                if ((entity != null) && (entity.Database == _targetDb))
                {
                  try
                  {
                    AnnoObjectHandler.ResetAnnoScaleDependentProps(entity);
                    AnnoObjectHandler.MakeNonAnnotative(entity, ViewportData[viewportId].SourceViewportCustomScale);

                    if (!ViewportData[viewportId].IsPaperspace)
                    {
                      BlockReference blkRef = null;
                      if (DatabaseUtilities.IsTrueBlockReference(entity))
                        blkRef = entity as BlockReference;

                      // Recorded before the transform, because the viewport transform can make a
                      // uniformly scaled block non-uniform through rounding; it is then reset to
                      // the uniform Z scale.
                      bool isUnscaled = (blkRef != null) && (blkRef.BlockTransform.IsUniscaledOrtho());

                      // Maps model coordinates to sheet position: view plane, twist, custom scale
                      // about the view centre, then shift to the viewport centre. Paper space
                      // objects already sit there and are not moved.
                      entity.TransformBy(ViewportData[viewportId].ViewportTransform);
                      if (isUnscaled && !blkRef.BlockTransform.IsUniscaledOrtho())
                        blkRef.ScaleFactors = new Scale3d(blkRef.ScaleFactors.Z);
                    }

                    if (entity is Hatch)
                    {
                      // The scale must be set at this point.
                      _hatchObjIds.Add(entity.ObjectId);
                      // The annotation scale is stored per hatch now, while the viewport is known;
                      // boundaries are updated only after all passes.
                      _hatchScales.Add(ViewportData[viewportId].SourceViewportAnnotationScale);
                    }

                    if (entity is Dimension)
                    {
                      Dimension dimension = entity as Dimension;
                      SetupDatabase.AdjustDimensionHeight(sourceEntity, dimension, targetTrans,
                          ViewportData[viewportId].SourceViewportCustomScale);
                      dimension.RecomputeDimensionBlock(true);
                    }

                    if (entity is Leader)
                    {
                      Leader leader = entity as Leader;
                      try
                      {
                        leader.EvaluateLeader();
                      }
                      catch (Exception er)
                      {
                        // NotApplicable and InvalidInput from evaluation leave the leader as it is
                        // instead of failing the whole export.
                        if (er.ErrorStatus != Autodesk.AutoCAD.Runtime.ErrorStatus.NotApplicable && er.ErrorStatus != Autodesk.AutoCAD.Runtime.ErrorStatus.InvalidInput)
                          throw er;
                      }
                    }

                    if (entity is Table)
                    {
                      (entity as Table).RecomputeTableBlock(false);
                    }

                    PerVpLayerProps.SimpleEntityPerVpProps(entity, viewportId);

                    if (DatabaseUtilities.IsTrueBlockReference(entity))
                    {
                      BlockReference blockRef = entity as BlockReference;

                      PerLayerVpPropertiesForBlockRef perLayerVpPropertyForBlockRef = new PerLayerVpPropertiesForBlockRef();
                      perLayerVpPropertyForBlockRef.ApplyLVPToBlockReference(blockRef, viewportId);
                      bool createdAnonymousBlock = perLayerVpPropertyForBlockRef.CreatedAnonymousBlock;

                      // Second, walk annotative block characters, remove all anno behaviors
                      AnnotativeObjectsInBlockRef annotativeObjectsForBlockRef = new AnnotativeObjectsInBlockRef();
                      annotativeObjectsForBlockRef.MakeBlockContentsNonAnnotative(blockRef,
                        ViewportData[viewportId].SourceViewportCustomScale, viewportId,
                        createdAnonymousBlock);
                    }

                    // With PSLTSCALE off, linetypes would otherwise shrink with the viewport
                    // scale. Example: custom scale 0.02 turns linetype scale 50 into 1.
                    if (!ViewportData[viewportId].IsPaperspace && !_sourceDb.Psltscale)
                      entity.LinetypeScale *= ViewportData[viewportId].SourceViewportCustomScale;
                  }
                  catch (Exception er)
                  {
                    // NotApplicable from any fixup is tolerated; the entity is still trimmed and
                    // kept.
                    if (er.ErrorStatus != Autodesk.AutoCAD.Runtime.ErrorStatus.NotApplicable)
                      throw er;
                  }

                  // Without a boundary, as in the paper space pass, entities are kept whole.
                  if (doTrimming && (boundaryClone != null))
                  {
                    // trim and process entity.  This will add only what is within any viewport it belongs to.
                    // this will not add anything to the target db if the entity is completely outside the bounds.
                    GeometryTrimmer geometryTrimmer = new GeometryTrimmer();
                    geometryTrimmer.RecursiveTrim(entity, boundaryClone, vpDataCache, targetTrans, targetMspace,
                        ViewportData[viewportId].SourceViewportCustomScale, true);
                  }

                  // this will check if the entity is either a MText or a Dimension
                  // if it is, if will try to fix the breaking 
                  dimScale.UpdateDimBreak(entity);

                  // this vp entity was not consumed, so it's draw order is important in case it overlaps with
                  // other vp entities.  Add the item to a drawOrderTableCollection, which will rejoin a sorted
                  // draw order table later (and delete this temporary entity).
                  if ((!entity.IsErased) && DatabaseUtilities.IsTrueBlockReference(entity))
                    newObjs.Add(entity.Id);
                }
              }
            }
          }

          targetTrans.Commit();
        }

        using (Transaction targetTrans = _targetDb.TransactionManager.StartTransaction())
        {
          // Fix up any annotative block properties to account for a new spatial position.
          foreach (ObjectId objId in newObjs)
          {
            Entity ent = targetTrans.GetObject(objId, OpenMode.ForWrite, false, true) as Entity;
            if (ent != null && ent.Database == _targetDb)
            {
              // Also, update the registered transform to use it's new position in the target space.
              AnnotativeBlockHandler annotativeBlockHandler = new AnnotativeBlockHandler();
              annotativeBlockHandler.ScaleAnnotativeBlockRefs(ent,
                  ViewportData[viewportId].SourceViewportAnnotationScale);
            }
          }
          targetTrans.Commit();
        }
        newObjs.Dispose();

        // now we have entities in the modelspace.
        using (Transaction targetTrans = _targetDb.TransactionManager.StartTransaction())
        {
          ObjectId targetBlockTableId = SymbolUtilityServices.GetBlockModelSpaceId(_targetDb);

          BlockTableRecord targetMspace =
              targetTrans.GetObject(targetBlockTableId, OpenMode.ForWrite, false) as BlockTableRecord;

          if (DebugUtil.Verify(targetMspace != null))
          {
            ObjectId ownerId;
            if (ViewportData[viewportId].IsPaperspace)
              ownerId = SymbolUtilityServices.GetBlockPaperSpaceId(_sourceDb);
            else
              ownerId = SymbolUtilityServices.GetBlockModelSpaceId(_sourceDb);

            // this modifies the relationship between a space and a viewport.  
            AcInternalSvc.bindSortEntsDict(targetMspace, ownerId, entitiesMap);
          }

          RXClass hatchObj = RXObject.GetClass(typeof(Hatch));
          foreach (IdPair pair in entitiesMap)
          {
            // Hatch reactors are removed on both source and clone so the clone does not follow its
            // source boundary.
            if ((!pair.Value.IsNull) && (!pair.Value.IsErased) && (pair.Value.ObjectClass.IsDerivedFrom(hatchObj)))
            {
              AcInternalSvc.uprootHatchReactor(pair.Key);
              AcInternalSvc.uprootHatchReactor(pair.Value);
            }
          }

          targetTrans.Commit();
        }
      }
    }

    private void ExplodeAndTrim(ObjectId viewportId, bool doTrimming)
    {
    }


    /// <summary>
    /// Gathers all of the model and paperspaces objects for export in one shot.
    /// </summary>
    private void GatherObjectsForExport(ObjectIdCollection viewports, ObjectIdCollection paperspaceObjects, ObjectIdCollection modelSpaceObjects)
    {
      using (Transaction sourceTrans = _sourceDb.TransactionManager.StartTransaction())
      {
        ObjectId sourceBlockTableId = SymbolUtilityServices.GetBlockModelSpaceId(_sourceDb);

        BlockTableRecord sourceMspace = sourceTrans.GetObject(sourceBlockTableId, OpenMode.ForRead, false) as BlockTableRecord;

        foreach (ObjectId objId in sourceMspace)
          if ((!objId.IsErased) && (!objId.IsEffectivelyErased))
            modelSpaceObjects.Add(objId);

        Layout activeLayout = sourceTrans.GetObject(_layoutId, OpenMode.ForRead, false) as Layout;

        BlockTableRecord sourcePspace = sourceTrans.GetObject(activeLayout.BlockTableRecordId, OpenMode.ForRead, false)
                                                as BlockTableRecord;

        RXClass viewportRxClass = RXObject.GetClass(typeof(Viewport));

        ObjectId sourcePspaceVpId = _sourceDb.PaperSpaceVportId;
        if (!sourcePspaceVpId.IsNull)
          viewports.Add(sourcePspaceVpId);

        foreach (ObjectId objId in sourcePspace)
        {
          if ((!objId.IsErased) && (!objId.IsEffectivelyErased))
          {
            if (objId == sourcePspaceVpId)
              continue;

            if (objId.ObjectClass.IsDerivedFrom(viewportRxClass))
              viewports.Add(objId);
            else
              paperspaceObjects.Add(objId);
          }
        }

        sourceTrans.Commit();
      }
    }

    private bool FilterObjectSet(ObjectId viewportId, ObjectIdCollection candidateObjects)
    {
      ObjectIdCollection visibleObjects = null;
      if (!ViewportData.ContainsKey(viewportId))
        return false;

      try
      {
        visibleObjects = candidateObjects;

        // In the paper space pass, every viewport's non-rectangular clip entity is removed so it
        // is not exported as geometry; it is only a clip shape.
        if (ViewportData[viewportId].IsPaperspace)
          foreach (KeyValuePair<ObjectId, ExportedViewportData> kvp in _viewportDataDictionary)
          {
            // in paperspace, remove non-rectangular per-viewport clipping boundaries
            ExportedViewportData data2 = kvp.Value;
            if (data2 != null)
            {
              if (!data2.SourceVpClipObjectId.IsNull)
                if (visibleObjects.Contains(data2.SourceVpClipObjectId))
                  visibleObjects.Remove(data2.SourceVpClipObjectId);
            }
          }

        if (!ViewportData[viewportId].IsPaperspace)
        {
          // prefilter for paperspace and modelspace objects, returns only the visible objects 
          visibleObjects = VisibilityChecker.GetVisibleObjects(visibleObjects, viewportId,
                ViewportData[viewportId].ViewportTransform);
        }

        // Annotative: hide objects on invisible layers. It's OK to do this pre-match filter since the layer information
        // doesn't change even if new vps are create, and been through CBEX already....
        visibleObjects = LayerVisible.EntitiesOnVisibleLayer(visibleObjects, viewportId);

        // Annotative: hide objects who's anno scale does not match the vp's anno scale.
        visibleObjects = AnnotativeObjectVisibility.FilterOutAnnoObjectsNotVisible(visibleObjects, viewportId);

        // We could have ended up with nothing.
        if (visibleObjects.Count == 0)
          return false;

        // Categorize the objects into clonable and filterable sets.
        CloneClassifier cloneClassifier = new CloneClassifier();
        cloneClassifier.Classify(visibleObjects);

        // this model space has nothing worth causing modelset creation. Skip it.
        if ((cloneClassifier.ClonableObjects.Count == 0)
            && (cloneClassifier.DrawableObjects.Count == 0)
            && (cloneClassifier.ExlodableObjects.Count == 0))
          return false;

        // Save the clonable set as an ObjectIdCollection, which will guarantee that we can look them up in the clone mapping later.
        ViewportData[viewportId].SourceObjectIdsForClone = cloneClassifier.ClonableObjects;
        ViewportData[viewportId].SourceObjectIdsForDraw = cloneClassifier.DrawableObjects;
        ViewportData[viewportId].SourceViewportId = viewportId;
      }
      finally
      {
        // visibleObjects may be the caller's candidateObjects or a filter result; either way it is
        // disposed here.
        if (visibleObjects != null)
          visibleObjects.Dispose();
      }
      return true;
    }

    /// <summary>
    /// This function is here to support setting the draw order of all objects that exploded in the target set.
    /// The draw order for objects moved to the target set are not obvious to the user, because we move objects from 
    /// one space to another.
    /// </summary>
    private void CollectDrawOrder(ObjectIdCollection objects)
    {
      using (Transaction targetTrans = _targetDb.TransactionManager.StartTransaction())
      {
        ObjectId targetBlockTableId = SymbolUtilityServices.GetBlockModelSpaceId(_targetDb);

        BlockTableRecord targetMspace = targetTrans.GetObject(targetBlockTableId, OpenMode.ForRead, false) as BlockTableRecord;

        if (targetMspace == null)
        {
          targetTrans.Commit();
          return;
        }

        DrawOrderTable drawtable = targetTrans.GetObject(targetMspace.DrawOrderTableId, OpenMode.ForRead) as DrawOrderTable;
        if (drawtable == null)
        {
          targetTrans.Commit();
          return;
        }

        // Appends only ids not already collected, keeping the position from the first pass each
        // object appeared in.
        foreach (ObjectId id in drawtable.GetFullDrawOrder(0))
          if (!objects.Contains(id))
            objects.Add(id);

        targetTrans.Commit();
      }

    }

    private void SetDrawOrder(ObjectIdCollection objects)
    {
      using (Transaction targetTrans = _targetDb.TransactionManager.StartTransaction())
      {
        ObjectId targetBlockTableId = SymbolUtilityServices.GetBlockModelSpaceId(_targetDb);

        BlockTableRecord targetMspace = targetTrans.GetObject(targetBlockTableId, OpenMode.ForRead, false) as BlockTableRecord;
        if (targetMspace == null)
          return;

        DrawOrderTable drawtable = targetTrans.GetObject(targetMspace.DrawOrderTableId, OpenMode.ForWrite) as DrawOrderTable;
        if (drawtable == null)
          return;

        // Applies the collected order relative to each other; ids not in the list keep their own
        // place.
        drawtable.SetRelativeDrawOrder(objects);
        targetTrans.Commit();
      }
    }


    private void CacheViewportViewProperties(ObjectId viewportId)
    {
      using (Transaction sourceTrans = viewportId.Database.TransactionManager.StartTransaction())
      {
        Viewport viewport = sourceTrans.GetObject(viewportId, OpenMode.ForRead) as Viewport;

        // find the transformation matrix for the plane the viewport uses as it's coordinate placement.
        Matrix3d ecs = Matrix3d.WorldToPlane(new Plane(viewport.ViewTarget, viewport.ViewDirection));

        // apply the viewport twist angle
        ecs = Matrix3d.Rotation(viewport.TwistAngle, new Vector3d(0, 0, 1), new Point3d(0, 0, 0)) * ecs;

        // apply the viewport view scale relative to the viewport view center.
        Point3d viewportCenter = new Point3d(viewport.ViewCenter.X, viewport.ViewCenter.Y, 0);
        // Scaling about the view centre keeps that point fixed, so the following displacement
        // moving view centre to viewport centre is exact.
        ecs = Matrix3d.Scaling(viewport.CustomScale, viewportCenter) * ecs;

        // apply the displacement between the viewports view center and it's wcs location.
        ecs = Matrix3d.Displacement(new Vector3d(viewport.CenterPoint.X - viewport.ViewCenter.X,
                viewport.CenterPoint.Y-viewport.ViewCenter.Y, 0)) * ecs;

        // save in our vp cache

        ViewportData[viewportId].ViewportTransform = ecs;
        ViewportData[viewportId].SourceViewportCustomScale = viewport.CustomScale;
        ViewportData[viewportId].SourceViewportAnnotationScale = viewport.AnnotationScale.Scale;
        ViewportData[viewportId].SourceViewDirection = viewport.ViewDirection;
        ViewportData[viewportId].SourceViewTwistAngle = viewport.TwistAngle;
        if (viewport.NonRectClipOn)
          ViewportData[viewportId].SourceVpClipObjectId = viewport.NonRectClipEntityId;
        else
          ViewportData[viewportId].SourceVpClipObjectId = ObjectId.Null;

      }
    }

    /// <summary>
    /// Moves the cloned leaders to the end of the clone set so that they are evaluated last.
    /// Explode() on a leader is not transaction safe: the dimassoc is invalidated while the
    /// dimension is being created.
    /// </summary>
    private void PreTrimProcessForLeader(Transaction targetTrans, IdMapping idMap, ExportedViewportData exportedViewportData)
    {
      // Leaders are removed and re-added to sit at the end of the set, keeping their relative
      // order.
      ObjectIdCollection leaders = new ObjectIdCollection();
      RXClass leaderClass = RXObject.GetClass(typeof(Leader));

      foreach (ObjectId sourceEntity in exportedViewportData.SourceObjectIdsForClone)
      {
        if (idMap.Contains(sourceEntity))
        {
          IdPair entityIdPair = idMap[sourceEntity];

          if ((!entityIdPair.Value.IsNull) && (!entityIdPair.Value.IsErased) &&
              (entityIdPair.Value.ObjectClass.IsDerivedFrom(leaderClass)))
            leaders.Add(sourceEntity);
        }
      }

      // this just bumps it to the end of the set, meaning it will be evaluated *last*
      //  - of the ones we can control.
      foreach (ObjectId leader in leaders)
        exportedViewportData.SourceObjectIdsForClone.Remove(leader);

      foreach (ObjectId leader in leaders)
        exportedViewportData.SourceObjectIdsForClone.Add(leader);

    }

    /// <summary>
    /// Called after the export process has ended with the source file, the target database handle, and the status of 
    /// the operation.
    /// </summary>
    /// <param name="sourceDb"></param>
    /// <param name="targetDb"></param>
    private void FireExportLayoutEnded(Database sourceDb, Database targetDb)
    {
      if (ExportLayoutEnded != null)
        ExportLayoutEnded(this, new ExportLayoutEventArgs(sourceDb, targetDb));
    }

    /// <summary>
    /// An event fired after the export process has completed.
    /// </summary>
    public event ExportLayoutEventHandler ExportLayoutEnded;


    /// <summary>
    /// Primary engine export function using a default CustomObjectConversionSettings instance.
    /// </summary>
    /// <param name="srcLayoutId"></param>
    public Database ExportLayout(ObjectId srcLayoutId)
    {
      return ExportLayout(srcLayoutId, new CustomObjectConversionSettings());
    }

    internal CustomObjectConversionSettings ConversionSettings { get; set; }

    /// <summary>
    /// Primary engine export function.
    /// </summary>
    public Database ExportLayout(ObjectId srcLayoutId, CustomObjectConversionSettings settings)
    {
      Database targetDb = null;
      ConversionSettings = settings;

      bool didProgressMeter = false;
      Autodesk.AutoCAD.Runtime.ProgressMeter progressMeter = null;

      // if the user has mentioend a progress meter description, which tells us they wish to have one (it's blank by default)
      if (_progressBarDesc != null)
      {
        didProgressMeter = true;
        progressMeter = new Autodesk.AutoCAD.Runtime.ProgressMeter();
        // Initial limit of 5 is a placeholder; it is replaced by viewport count plus 2 once the
        // viewports are known.
        progressMeter.SetLimit(5);
        progressMeter.Start(_progressBarDesc);
      }

      // Create a custom-object converter and convert the source database's custom objects to native AutoCAD Types.
      // from here on in, we will be working on this database and not the original (unless there is an issue)
      CustomObjectConverter converter = new CustomObjectConverter();
      // If conversion fails, the converter's status becomes EngineStatus and null is returned
      // without touching the target database.
      using (Database modifiedDB = converter.Convert(srcLayoutId.Database))
      {
        if (modifiedDB == null)
        {
          EngineStatus = converter.ConverterErrorStatus;
          if (didProgressMeter)
            progressMeter.Stop();
          return null;
        }

        LayoutManager layoutman = LayoutManager.Current;
        string layoutName;
        using (Transaction layoutTrans = srcLayoutId.Database.TransactionManager.StartTransaction())
        {
          Layout srcLayout = layoutTrans.GetObject(srcLayoutId, OpenMode.ForRead, false) as Layout;
          layoutName = srcLayout.LayoutName;
          layoutTrans.Commit();
        }

        // work on the layout that we just created.
        HostApplicationServices.WorkingDatabase = modifiedDB;

        // The layout is found in the converted database by the name of the layout that srcLayoutId
        // refers to.
        ObjectId updatedLayoutId = layoutman.GetLayoutId(layoutName);

        try
        {
          // Setup initial export structures.
          Initialize(updatedLayoutId);
          Utils.DeleteDimConstraints(_sourceDb, true);

          using (Transaction sourceTrans = _sourceDb.TransactionManager.StartTransaction())
          {
            try
            {
              // Call a method for per-database common code.
              if (!PreProcessDatabase())
                return null;

              // Setup the target db by porting over all document-wide records.
              SetupDatabase setupDB = new SetupDatabase();
              setupDB.InitialNewDB(_sourceDb, _layoutId, _targetDb);

              // Copy any custom annotative scales, interlaced with the standard ones
              // since the target db already has a collection of them defined for ACAD_SCALELIST (see initNewDb).
              AnnoObjectHandler.AddCustomScales(_sourceDb, _targetDb);

              // Collect used viewports, so that paperspace objects are drawn in the
              // first viewport (the one closest to paperspace).
              using (ObjectIdCollection viewports = new ObjectIdCollection())
              {
                // Collect paperspace, model and xref'd objects, in our case by working on a source database
                // made up of the converted points (so that the viewports are the decompressed version versus the
                // raw points).
                using (ObjectIdCollection paperspaceObjects = new ObjectIdCollection())
                {
                  using (ObjectIdCollection modelSpaceObjects = new ObjectIdCollection())
                  {

                    GatherObjectsForExport(viewports, paperspaceObjects, modelSpaceObjects);

                    if (didProgressMeter)
                    {
                      // sdk sample does not have this as set limit
                      progressMeter.SetLimit(viewports.Count + 2);
                    }

                    // Must run before CreateViewportBoundaries and any export, since both index
                    // ViewportData by viewport id and expect an entry for each.
                    CacheAllViewportData(viewports);

                    // Before we do any exporting at all, write the border frame into modelspace.
                    // This will prevent the overhead of repainting/rework when trimming clone objects.
                    CreateViewportBoundaries(viewports);

                    if (didProgressMeter)
                    {
                      progressMeter.MeterProgress();
                    }

                    // Keep track of all the draw order tables that we put away from the exploding.
                    ObjectIdCollection drawOrderTableCollection = new ObjectIdCollection();

                    // An export is finished for each viewport on the page layout.
                    for (int index = 1; index <= viewports.Count; index++)
                    {
                      // Index runs 1..Count, so viewports 1..N-1 are exported with model space
                      // objects first and index Count wraps to 0, the paper space viewport, last.
                      // Example: with 3 viewports the order is 1, 2, 0. Paper space objects are
                      // therefore cloned after all model content and draw on top of it.
                      ObjectId viewportId = viewports[index % viewports.Count];

                      // Only the paper space pass skips trimming; its objects are already in sheet
                      // position and need no clip to a viewport border.
                      if (index != viewports.Count)
                        ExportOneViewport(viewportId, modelSpaceObjects, true);
                      else
                        ExportOneViewport(viewportId, paperspaceObjects, false);

                      // Preserve the set order before erasing temp objects in a draw order collection.
                      CollectDrawOrder(drawOrderTableCollection);

                      if (didProgressMeter)
                      {
                        progressMeter.MeterProgress();
                      }
                    }

                    // Restore the draw order after erasing temp objects in a draw order collection.
                    SetDrawOrder(drawOrderTableCollection);
                  }
                }
                // Erase Viewport Clipping Boundary - This is required since we've exported the outer viewport boundary to paper space
                // to create a Zero maximized viewport extent.
                EraseViewportExtentPolyline(viewports);
              }

              // Stack any are per-database functions here. 
              setupDB.FinalizeNewDb(_sourceDb, _targetDb, _paperspaceViewportId);
              setupDB.ResetDimStyleText(_targetDb);

              // apply the source db's dimstyle overrides to all dimension owned by the target db
              setupDB.UpdateAllDimensions(_targetDb);

              AnnoObjectHandler.ResetAnnoDB(_targetDb);

              // remove any last remains of annotative blocks
              AnnotativeBlockHandler.MakeAllBlockTableRecordsNonAnnotative(_targetDb);

              // new hatch pattern scale fix handling per new auto-scale handler.
              HatchScale hatchScale = new HatchScale();
              // Hatch boundaries are updated once, at the end, from the ids and scales recorded in
              // CloneAndTrim; the two collections are parallel, entry i of each belonging
              // together.
              hatchScale.UpdateHatchBoundaries(_hatchObjIds, _hatchScales);

              // Drop to "model" tile space, to hide all the per-viewport geometry that we just cloned to the target db.
              _targetDb.TileMode = true;

              // event for observers - success
              FireExportLayoutEnded(_sourceDb, _targetDb);
            }
            catch (Exception eExport)
            {
              System.Diagnostics.Debug.Print("ExportLayout.Engine caught unhandled exception " + eExport.Message);
              System.Diagnostics.Debug.WriteLine("ExportLayout.Engine caught unhandled exception " + eExport.Message);

              _targetDb.Dispose();
              _targetDb = null;
              throw eExport;
            }
            finally
            {
              if (didProgressMeter)
                progressMeter.Stop();

              // The source transaction is always aborted, so nothing this outer transaction holds
              // is committed back to the converted database.
              sourceTrans.Abort();

              // Reset nulls _targetDb, so the result must be captured first; on the exception path
              // _targetDb is already null and null is what gets returned.
              targetDb = _targetDb; // note: this is nulled out when Reset is called.. be sure to grab a copy of it.
              Reset();
            }
          }
        }
        finally
        {
          // Restores the working database even when the export throws, because the converted
          // database is disposed when the using block ends.
          HostApplicationServices.WorkingDatabase = srcLayoutId.Database;
        }
      }

      return targetDb;
    }

  }
}
