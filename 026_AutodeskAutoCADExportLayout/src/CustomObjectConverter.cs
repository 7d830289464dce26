/*
 * Turns the custom objects of the current layout into ordinary geometry and returns a wblocked
 * copy of the database that holds that geometry in their place. Convert first scans model space,
 * every block definition reached from it and, for a paper layout, paper space. It sorts entities
 * into native objects, custom objects and block references whose definitions hold custom objects.
 * Each custom object is drawn once per viewport into new blocks on a layer made for that viewport,
 * and each viewport then freezes the layers of all the others. Ids recorded before xrefs are bound
 * are translated through the bind's deep-clone id map, the originals are erased, the database is
 * wblocked, and custom objects that still reach the copy are erased from it.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;

using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.GraphicsInterface;
using Viewport = Autodesk.AutoCAD.DatabaseServices.Viewport;
using Autodesk.AutoCAD.DatabaseServices.Filters;
using Autodesk.AutoCAD.Internal;
using Autodesk.AutoCAD.ExportLayout.Wrappers;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.Colors;

using PolylineVertex2d = Autodesk.AutoCAD.DatabaseServices.PolylineVertex2d;
using Autodesk.AutoCAD.Runtime;

namespace Autodesk.AutoCAD.ExportLayout
{
    /// <summary>
    /// An instance carries one conversion's state: the collection dictionaries, the id lists filled
    /// before the xref bind and translated while it runs, and the overrule bookkeeping that
    /// RemoveOverrule undoes.
    /// </summary>
    public sealed class CustomObjectConverter
    {
        private Database _sourceDb;
        private Database _intermediateDb;
        /// <summary>
        /// Set only when binding xrefs is refused or vetoed; on every other path it keeps its
        /// default value.
        /// </summary>
        private ErrorStatus _errorStatus;

        private ObjectId _sourceLayoutId = ObjectId.Null;
        private ObjectId _intermediateLayoutId = ObjectId.Null;

        /// <summary>
        /// Static, so every instance registers the same overrule object; it is added per runtime
        /// class listed in _rxClassCollection and removed again in RemoveOverrule.
        /// </summary>
        private static ExportLayoutOverrule _overrule = new ExportLayoutOverrule();
        /// <summary>
        /// Null means Overrule.Overruling was never touched; otherwise it holds the value seen
        /// before RemoveCustomObjectsAndDanglingBlockReferences forced overruling on.
        /// </summary>
        private bool? _originalOverruleState = null;

        /// <summary>
        /// Keyed by block table record id: the model space record plus every definition reached
        /// through a true block reference. The paper-space dictionary below is keyed the same way,
        /// starting from the layout's block.
        /// </summary>
        private Dictionary<ObjectId, BlockTableRecordData> _msBtrDataDictionary = new Dictionary<ObjectId, BlockTableRecordData>();
        private Dictionary<ObjectId, BlockTableRecordData> _psBtrDataDictionary = new Dictionary<ObjectId, BlockTableRecordData>();
        /// <summary>
        /// Maps a source viewport (or viewport table record) id to the layer created for the
        /// geometry drawn for it; a viewport gets an entry only if something was drawn for it.
        /// </summary>
        private Dictionary<ObjectId, ObjectId> _layerInViewportDictionary = new Dictionary<ObjectId, ObjectId>();

        /// <summary>
        /// Ids to erase from the source database after binding; ids in _toBeRemovedIdsInXref are
        /// translated into this list during the bind.
        /// </summary>
        private ObjectIdCollection _toBeRemovedIdsInHost = new ObjectIdCollection();
        private ObjectIdCollection _toBeRemovedIdsInXref = new ObjectIdCollection();
        /// <summary>
        /// Entity id to the source linetype id it uses; it is handed to every
        /// DrawnGeometryCollector, and after binding each source linetype is swapped for its bound
        /// id through _linetypeIdMap.
        /// </summary>
        private Dictionary<ObjectId, ObjectId> _entIdToLinetypeIdMap = new Dictionary<ObjectId, ObjectId>();
        private Dictionary<ObjectId, ObjectId> _linetypeIdMap = new Dictionary<ObjectId, ObjectId>();
        /// <summary>
        /// Ids in the wblocked copy, filled by intermediateDb_BeginDeepCloneTranslation and erased
        /// by PurgeDb.
        /// </summary>
        private ObjectIdCollection _customObjectsLeftInIntermediateDb = new ObjectIdCollection();
        /// <summary>
        /// New references to xref-dependent definitions; their definition ids are repointed after
        /// binding.
        /// </summary>
        private List<BlockReferenceToBlockTableRecordMap> _brToBtrIds = new List<BlockReferenceToBlockTableRecordMap>();
        /// <summary>
        /// Runtime classes whose objects threw on a plain Erase and therefore got the overrule.
        /// </summary>
        private Collection<RXClass> _rxClassCollection = new Collection<RXClass>();

        public CustomObjectConverter()
        {
        }

        /// <summary>
        /// Returns the wblocked copy, or null when binding xrefs fails; in that case
        /// ConverterErrorStatus tells which failure occurred. A failed check on the database or
        /// layout throws instead.
        /// </summary>
        public Database Convert(Database database)
        {
            try
            {
                _sourceDb = database;
                // _sourceDb is already assigned when this check runs; the later steps all read it
                // rather than the parameter.
                if (!DebugUtil.Verify(database != null))
                {
                    throw new Autodesk.AutoCAD.Runtime.Exception((Autodesk.AutoCAD.Runtime.ErrorStatus)35);
                }

                // The layout converted is the one LayoutManager reports as current, so the
                // database passed in is expected to be the one that manager works on.
                LayoutManager layoutMgr = LayoutManager.Current;
                string layout = layoutMgr.CurrentLayout;
                _sourceLayoutId = layoutMgr.GetLayoutId(layout);

                // Everything done to the source database inside this transaction, including nested
                // transactions committed into it, is rolled back by the Abort calls below.
                using (Transaction trans = _sourceDb.TransactionManager.StartTransaction())
                {
                    Layout dbLayout = trans.GetObject(_sourceLayoutId, OpenMode.ForRead) as Layout;
                    if (!DebugUtil.Verify(dbLayout != null))
                    {
                        throw new Autodesk.AutoCAD.Runtime.Exception((Autodesk.AutoCAD.Runtime.ErrorStatus)600);
                    }

                    // A model layout converts only model space for the active viewport; a paper
                    // layout converts model space per viewport plus the layout's own paper space.
                    if (dbLayout.ModelType)
                    {
                        ConvertCustomObjectsFromModelspace(trans);
                    }
                    else
                    {
                        ConvertCustomObjectsFromPaperspace(trans);
                    }

                    try
                    {
                        // The handler is attached only around the bind, so it sees just the id
                        // maps the bind produces and records translated ids for the later steps.
                        _sourceDb.BeginDeepCloneTranslation += _sourceDb_BeginDeepCloneTranslation;

                        // On the two failure statuses the transaction is aborted and null is
                        // returned; the finally blocks still detach the handler and remove the
                        // overrule.
                        BindXrefStatus bindXrefStatus = DatabaseUtilities.BindXrefs(_sourceDb);
                        if (bindXrefStatus == BindXrefStatus.BindNotAllowed)
                        {
                            _errorStatus = ErrorStatus.FailedCantBindXrefs;
                            trans.Abort();
                            return null;
                        }
                        else if (bindXrefStatus == BindXrefStatus.BindVetoed)
                        {
                            _errorStatus = ErrorStatus.FailedXrefBindVetoed;
                            trans.Abort();
                            return null;
                        }
                    }
                    finally
                    {
                        _sourceDb.BeginDeepCloneTranslation -= _sourceDb_BeginDeepCloneTranslation;
                    }

                    // Must follow the bind: it reads _brToBtrIds and _linetypeIdMap, which the
                    // bind's id-map handler filled.
                    PostBindXrefs();
                    // Erasing after the bind means the xref custom objects are erased through
                    // their bound copies in the host, whose ids the bind handler added to
                    // _toBeRemovedIdsInHost.
                    RemoveCustomObjectsAndDanglingBlockReferences(trans);

                    try
                    {
                        // The UCS reset and the constraint deletion happen before Wblock so the
                        // copy is made from the adjusted database; the DatabaseConstructed hook
                        // must be in place before Wblock creates the new database.
                        PreWblockProcess(_sourceDb);
                        // While attached, any database constructed gets
                        // intermediateDb_BeginDeepCloneTranslation, which is how the copy's
                        // custom-object ids and layout id are captured during Wblock.
                        Database.DatabaseConstructed += Database_DatabaseConstructed;
                        Utils.DeleteDimConstraints(_sourceDb, true);
                        _intermediateDb = _sourceDb.Wblock();
                        PostWblockProcess(_sourceDb, _intermediateDb);
                    }
                    finally
                    {
                        // Detaching both handlers here keeps later database creation and cloning
                        // from reaching this instance.
                        Database.DatabaseConstructed -= Database_DatabaseConstructed;
                        if (_intermediateDb != null)
                        {
                            _intermediateDb.BeginDeepCloneTranslation -= intermediateDb_BeginDeepCloneTranslation;
                        }
                    }

                    // Aborting after Wblock keeps the converted state in the copy while the source
                    // database drops the layers, blocks, drawn geometry and erasures made through
                    // this transaction.
                    trans.Abort();
                }
            }
            finally
            {
                // Runs on every exit path, including the early null returns and exceptions, so the
                // overrule never outlives Convert.
                RemoveOverrule();
            }

            return _intermediateDb;
        }

        /// <summary>
        /// Restores the Overruling flag only when this instance changed it, then unregisters the
        /// shared overrule from each recorded class and empties the list.
        /// </summary>
        private void RemoveOverrule()
        {
            if (_originalOverruleState != null)
            {
                Overrule.Overruling = (bool)_originalOverruleState;
            }

            foreach (var RXClass in _rxClassCollection)
            {
                Overrule.RemoveOverrule(RXClass, _overrule);
            }
            if (_rxClassCollection.Count > 0)
            {
                _rxClassCollection.Clear();
            }
        }

        /// <summary>
        /// Model-space path: drawing happens in the editor's active viewport, and removals are
        /// collected only when the model space record holds custom objects or references to
        /// definitions that do.
        /// </summary>
        private void ConvertCustomObjectsFromModelspace(Transaction trans)
        {
            CollectCustomObjectsInModelSpace(_sourceDb, _msBtrDataDictionary);

            var topBtrData = GetTopBlockTableRecordDataInModelSpace();
            if (topBtrData.CustomObjects.Count != 0
                || topBtrData.BlockReferencesWithCustomObject.Count != 0)
            {
                Editor editor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor;
                // ActiveViewportId is a viewport table record id, which
                // ConvertObjectsInOneViewport handles without switching viewports.
                ConvertObjectsInOneViewport(editor.ActiveViewportId, _msBtrDataDictionary, true);
                CollectCustomObjectsToBeRemovedInModelSpace(_msBtrDataDictionary);
            }
        }

        /// <summary>
        /// Paper-space path: switches to model space, collects both spaces, draws per viewport,
        /// queues removals and then freezes other viewports' layers in each viewport.
        /// </summary>
        private void ConvertCustomObjectsFromPaperspace(Transaction trans)
        {
            try
            {
                // The two tolerated error statuses leave the layout where it is and the conversion
                // goes on; any other error is rethrown.
                AcInternalSvc.SwitchToModelSpace();
            }
            catch (Autodesk.AutoCAD.Runtime.Exception ex)
            {
                //eWrongDocumentToSwitchSpace eInvalidInput
                if ((int)ex.ErrorStatus != (int)eErrorStatus.WrongDocumentToSwitchSpace
                    && ex.ErrorStatus != Autodesk.AutoCAD.Runtime.ErrorStatus.InvalidInput)
                {
                    throw ex;
                }
            }

            // Collect custom objects in modelspace of all datebases such as main modelspace database and xref
            CollectCustomObjectsInModelSpace(_sourceDb, _msBtrDataDictionary);

            // The collection is disposed when the block ends, after the freeze loop has finished
            // with it.
            using (ObjectIdCollection viewports = CollectViewports(_sourceLayoutId))
            {
                // Collect custom objects in paperspace
                CollectCustomObjectsInPaperSpace(_sourceLayoutId, _psBtrDataDictionary);

                var topBtrData = GetTopBlockTableRecordDataInModelSpace();
                var topPsBtrData = GetTopBlockTableRecordDataInPaperSpace(_sourceLayoutId, _psBtrDataDictionary);
                if (topBtrData.CustomObjects.Count != 0
                    || topBtrData.BlockReferencesWithCustomObject.Count != 0
                    || topPsBtrData.CustomObjects.Count != 0
                    || topPsBtrData.BlockReferencesWithCustomObject.Count != 0)
                {
                    // The index shifts by one so the entry at index 0 is handled last, with the
                    // paper-space data and isModelspace false. With three viewports the order is
                    // 1, 2 and then 0; with none the loop does not run.
                    for (int i = 1; i <= viewports.Count; i++)
                    {
                        ObjectId vpId = viewports[i % viewports.Count];
                        if (i == viewports.Count)
                        {
                            ConvertObjectsInOneViewport(vpId, _psBtrDataDictionary, false);
                        }
                        else
                        {
                            ConvertObjectsInOneViewport(vpId, _msBtrDataDictionary, true);
                        }
                    }
                }

                // Paper-space removals are collected whether or not anything was drawn, and all go
                // to the host list.
                CollectCustomObjectsToBeRemovedInPaperSpace(_psBtrDataDictionary);
                CollectCustomObjectsToBeRemovedInModelSpace(_msBtrDataDictionary);

                // Each viewport freezes the layers made for the other viewports. For viewports A,
                // B and C with layers LA and LC (B drew nothing), A freezes LC, B freezes LA and
                // LC, and C freezes LA.
                for (int i = 0; i < viewports.Count; i++)
                {
                    ObjectId viewportId = viewports[i];
                    // The fourth argument opens the viewport even on a locked layer, since
                    // freezing layers needs write access.
                    Viewport viewport = trans.GetObject(viewportId, OpenMode.ForWrite, false, true) as Viewport;
                    ObjectIdCollection layerIdCollection = new ObjectIdCollection();
                    for (int j = 0; j < viewports.Count; j++)
                    {
                        if (j != i)
                        {
                            if (_layerInViewportDictionary.ContainsKey(viewports[j]))
                            {
                                layerIdCollection.Add(_layerInViewportDictionary[viewports[j]]);
                            }
                        }
                    }
                    if (layerIdCollection.Count > 0)
                    {
                        viewport.FreezeLayersInViewport(layerIdCollection.GetEnumerator());
                    }
                    layerIdCollection.Clear();
                }
            }
        }

        /// <summary>
        /// Gets the non-erased Viewport-derived entities of the layout's block in the block's
        /// iteration order; the caller relies on that order for which entry is index 0.
        /// </summary>
        private ObjectIdCollection CollectViewports(ObjectId layoutId)
        {
            ObjectIdCollection viewports = new ObjectIdCollection();
            using (Transaction trans = layoutId.Database.TransactionManager.StartTransaction())
            {
                Layout dbLayout = trans.GetObject(layoutId, OpenMode.ForRead, false) as Layout;
                BlockTableRecord paperBtr = trans.GetObject(dbLayout.BlockTableRecordId, OpenMode.ForRead) as BlockTableRecord;
                RXClass rxclassViewport = RXObject.GetClass(typeof(Viewport));
                foreach (ObjectId entId in paperBtr)
                {
                    // Erased entities still appear while iterating a block table record, so they
                    // are skipped explicitly.
                    if (entId.IsErased || entId.IsEffectivelyErased)
                    {
                        continue;
                    }
                    if (entId.ObjectClass.IsDerivedFrom(rxclassViewport))
                    {
                        viewports.Add(entId);
                    }
                }

                trans.Commit();
            }

            return viewports;
        }

        // For custom objects in all block table records under model space
        private void CollectCustomObjectsInModelSpace(Database database, Dictionary<ObjectId, BlockTableRecordData> btrDataDictionary)
        {
            // The model space record of the given database is the root of the recursive scan into
            // _msBtrDataDictionary.
            using (Transaction trans = database.TransactionManager.StartTransaction())
            {
                BlockTableRecord modelBtr = trans.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(database), OpenMode.ForRead, false) as BlockTableRecord;
                CollectCustomObjectsInBlockTableRecord(modelBtr, btrDataDictionary);
                trans.Commit();
            }
        }

        private void CollectCustomObjectsInPaperSpace(ObjectId layoutId, Dictionary<ObjectId, BlockTableRecordData> btrDataDictionary)
        {
            using (Transaction trans = layoutId.Database.TransactionManager.StartTransaction())
            {
                Layout dbLayout = trans.GetObject(layoutId, OpenMode.ForRead, false) as Layout;
                BlockTableRecord paperBtr = trans.GetObject(dbLayout.BlockTableRecordId, OpenMode.ForRead) as BlockTableRecord;
                CollectCustomObjectsInBlockTableRecord(paperBtr, btrDataDictionary);
                trans.Commit();
            }
        }

        /// <summary>
        /// Wraps the recursive overload in a transaction on _sourceDb, which nests inside the
        /// caller's transaction when one is open.
        /// </summary>
        private void CollectCustomObjectsInBlockTableRecord(BlockTableRecord btr, Dictionary<ObjectId, BlockTableRecordData> btrDataDictionary)
        {
            using (Transaction trans = _sourceDb.TransactionManager.StartTransaction())
            {
                CollectCustomObjectsInBlockTableRecord(btr, btrDataDictionary, trans);
                trans.Commit();
            }
        }

        /// <summary>
        /// Fills the dictionary entry for btr and recurses into each true block definition it
        /// references, so every reachable definition is classified once before its references are.
        /// </summary>
        private void CollectCustomObjectsInBlockTableRecord(BlockTableRecord btr, Dictionary<ObjectId, BlockTableRecordData> btrDataDictionary, Transaction trans)
        {
            // Adding the entry before scanning marks the definition as visited, so a definition
            // referenced many times is scanned only once.
            if (!btrDataDictionary.ContainsKey(btr.Id))
            {
                btrDataDictionary.Add(btr.Id, new BlockTableRecordData(btr.Id));
            }

            foreach (ObjectId entId in btr)
            {
                if (entId.IsErased || entId.IsEffectivelyErased)
                {
                    continue;
                }

                // Ids that open as non-entities are passed over, as are the skippable and
                // explodable entities checked next; none of them lands in any list.
                Entity entity = trans.GetObject(entId, OpenMode.ForRead) as Entity;
                if (entity == null)
                {
                    continue;
                }

                //Skip camera and sunlights for modelspacejig export to PDF
                // though these two type entities are clonable by my ObjectIdXferCloneEngine
                if (CloneClassifier.IsSkipable(entity))
                {
                    continue;
                }

                //Skip Explodable, the reason is Explode API could break the proxy object
                if (CloneClassifier.IsExplodable(entity))
                {
                    continue;
                }

                if (entity is BlockReference)
                {
                    BlockReference blkRef = entity as BlockReference;
                    // Table derives from BlockReference, so it is tested first and kept as a
                    // native object instead of being traced into its block.
                    if (entity is Table)
                    {
                        // true table not table inside block reference, because block reference is explored.
                        btrDataDictionary[btr.Id].NativeObjects.Add(entity.Id);
                    }
                    else if (DatabaseUtilities.IsTrueBlockReference(entity))
                    {
                        BlockTableRecord blockTableRecordDef = trans.GetObject(blkRef.BlockTableRecord, OpenMode.ForRead) as BlockTableRecord;
                        // Recursion only for unseen definitions; afterwards the entry exists
                        // either way, so the indexer below cannot miss.
                        if (!btrDataDictionary.ContainsKey(blockTableRecordDef.Id))
                        {
                            CollectCustomObjectsInBlockTableRecord(blockTableRecordDef, btrDataDictionary, trans);
                        }
                        // A reference counts as carrying custom objects only through its
                        // definition's flag, so nesting depth does not matter.
                        if (btrDataDictionary[blockTableRecordDef.Id].HasCustomObjects)
                        {
                            btrDataDictionary[btr.Id].BlockReferencesWithCustomObject.Add(entity.Id);
                        }
                        else
                        {
                            btrDataDictionary[btr.Id].NativeObjects.Add(entity.Id);
                        }
                    }
                    else //Other block reference types are not assigned with custom objects
                    {
                        // Block references that are not true block references go into the
                        // custom-object list and are drawn like any custom entity.
                        btrDataDictionary[btr.Id].CustomObjects.Add(entity.Id);
                    }
                }
                else if (CloneClassifier.IsClonable(entity, trans))
                {
                    // Entities neither clonable nor drawable fall through every branch and are not
                    // recorded.
                    btrDataDictionary[btr.Id].NativeObjects.Add(entity.Id);
                }
                else if (CloneClassifier.IsDrawable(entity))
                {
                    btrDataDictionary[btr.Id].CustomObjects.Add(entity.Id);
                }
            }
        }

        /// <summary>
        /// Opens the viewport or viewport table record and draws the custom objects for it inside
        /// its own transaction, which commits into the caller's.
        /// </summary>
        private void ConvertObjectsInOneViewport(ObjectId viewportId, Dictionary<ObjectId, BlockTableRecordData> btrDataDictionary, bool isModelspace)
        {
            using (Transaction trans = _sourceDb.TransactionManager.StartTransaction())
            {
                // The fourth argument lets the object open even when its layer is locked.
                DBObject dbObj = trans.GetObject(viewportId, OpenMode.ForRead, false, true);
                ViewportDataCache vpCache = new ViewportDataCache(dbObj.Id);

                if (dbObj is Viewport)
                {
                    Viewport viewport = dbObj as Viewport;

                    // ignore off viewports
                    if (viewport.On)
                    {
                        // The viewport is made current by its number before drawing; viewports
                        // that are off get no layer and no drawn geometry.
                        AcInternalSvc.SetCurrentViewport(viewport.Number);
                        DrawCustomObjectsInOneViewport(vpCache, btrDataDictionary, isModelspace, trans);
                    }
                }
                else if (dbObj is ViewportTableRecord)
                {
                    // A viewport table record comes from the model-space path and is drawn without
                    // changing the current viewport.
                    DrawCustomObjectsInOneViewport(vpCache, btrDataDictionary, isModelspace, trans);
                }

                trans.Commit();
            }
        }

        /// <summary>
        /// Picks the top record of the space being converted, creates a uniquely named layer for
        /// this viewport, draws the top-level custom objects into one new block, then wraps each
        /// reference that carries custom objects.
        /// </summary>
        private void DrawCustomObjectsInOneViewport(ViewportDataCache sourceVpCache, Dictionary<ObjectId, BlockTableRecordData> btrDataDictionary, bool isModelspace, Transaction trans)
        {
            BlockTableRecordData btrData = null;
            if (isModelspace)
            {
                btrData = GetTopBlockTableRecordDataInModelSpace();
            }
            else
            {
                btrData = GetTopBlockTableRecordDataInPaperSpace(_sourceLayoutId, btrDataDictionary);
            }
            // Returning early creates no layer and no _layerInViewportDictionary entry, so the
            // freeze loop has nothing from this viewport to freeze.
            if (btrData.CustomObjects.Count == 0 && btrData.BlockReferencesWithCustomObject.Count == 0)
            {
                return;
            }

            LayerTable layerTable = trans.GetObject(_sourceDb.LayerTableId, OpenMode.ForWrite) as LayerTable;
            LayerTableRecord layer = new LayerTableRecord();
            // For window number 2 the prefix is "Viewport2ForCustomObjects_", and the helper's
            // result becomes the layer name.
            layer.Name = DatabaseUtilities.CreateUniqueNameForSymbolTableRecord("Viewport" + sourceVpCache.WindowNumber.ToString() + "ForCustomObjects_", layerTable);
            layer.IsFrozen = false;
            layer.IsOff = false;
            ObjectId layerId = layerTable.Add(layer);
            trans.AddNewlyCreatedDBObject(layer, true);
            // Dictionary.Add throws on a repeated key, so each viewport id may pass through here
            // only once per conversion.
            _layerInViewportDictionary.Add(sourceVpCache.SourceDbViewportId, layerId);

            BlockTableRecord ownerBtr = trans.GetObject(btrData.BlockTableRecordId, OpenMode.ForWrite, false) as BlockTableRecord;
            DrawAndBlockCustomObjects(btrData.CustomObjects, ownerBtr, null, sourceVpCache, trans);

            foreach (ObjectId brId in btrData.BlockReferencesWithCustomObject)
            {
                DrawAndBlockCustomObjectsWithinBlockTableRecord(brId, btrDataDictionary, sourceVpCache);
            }
        }

        /// <summary>
        /// Builds a wrapper block holding the drawn custom objects of the referenced definition
        /// plus a reference to the original definition, and inserts it next to the original
        /// reference, recursing for nested references.
        /// </summary>
        private void DrawAndBlockCustomObjectsWithinBlockTableRecord(ObjectId brId, Dictionary<ObjectId, BlockTableRecordData> btrDataDictionary, ViewportDataCache sourceVpCache)
        {
            try
            {
                // The redirected reference id stays on RegenBlockRefIdStack while this level and
                // its nested levels are drawn; the finally pop keeps the stack balanced on the
                // early returns too.
                RegenBlockRefIdStack.Push(brId.ConvertToRedirectedId());
                using (Transaction trans = _sourceDb.TransactionManager.StartTransaction())
                {
                    BlockReference br = trans.GetObject(brId, OpenMode.ForWrite, false, true) as BlockReference;
                    if (!DebugUtil.Verify(br != null))
                    {
                        return;
                    }

                    BlockTableRecord origBtr = trans.GetObject(br.BlockTableRecord, OpenMode.ForWrite) as BlockTableRecord;
                    // The entry exists because the collection pass recorded every definition
                    // reached through a true block reference.
                    BlockTableRecordData origBtrData = btrDataDictionary[origBtr.Id];
                    if (!DebugUtil.Verify(origBtrData != null))
                    {
                        return;
                    }

                    BlockTable blockTable = trans.GetObject(_sourceDb.BlockTableId, OpenMode.ForWrite) as BlockTable;
                    BlockTableRecord customObjBtr = new BlockTableRecord();
                    string btrName = "";
                    // Anonymous definitions contribute "A" to the name, so an anonymous block in
                    // window 3 gets the prefix "A_InVP3_" and a block named Door gets
                    // "Door_InVP3_".
                    if (origBtr.IsAnonymous)
                    {
                        btrName = "A";
                    }
                    else
                    {
                        btrName = origBtr.Name;
                    }
                    customObjBtr.Name = DatabaseUtilities.CreateUniqueNameForSymbolTableRecord(btrName + "_InVP" + sourceVpCache.WindowNumber.ToString() + "_", blockTable);
                    blockTable.Add(customObjBtr);
                    trans.AddNewlyCreatedDBObject(customObjBtr, true);

                    // The drawn geometry becomes its own block reference inside the wrapper, given
                    // the original reference's placement and properties.
                    DrawAndBlockCustomObjects(origBtrData.CustomObjects, customObjBtr, br, sourceVpCache, trans);

                    if (origBtrData.BlockReferencesWithCustomObject.Count > 0)
                    {
                        foreach (ObjectId brId2 in origBtrData.BlockReferencesWithCustomObject)
                        {
                            // Nested references live in the original definition, so their wrappers
                            // are appended to that definition rather than to the new one.
                            DrawAndBlockCustomObjectsWithinBlockTableRecord(brId2, btrDataDictionary, sourceVpCache);
                        }
                    }

                    // The wrapper reference sits at the origin with no transform because the
                    // references inside it already carry the original placement.
                    BlockReference newBr = new BlockReference(new Point3d(), customObjBtr.Id);
                    BlockTableRecord ownerBtr = trans.GetObject(br.BlockId, OpenMode.ForWrite) as BlockTableRecord;
                    ownerBtr.AppendEntity(newBr);
                    trans.AddNewlyCreatedDBObject(newBr, true);

                    // This inner reference reproduces the original one, so the wrapper shows both
                    // the drawn geometry and the definition's other content.
                    BlockReference newBr2 = new BlockReference(new Point3d(), origBtr.Id);
                    customObjBtr.AppendEntity(newBr2);
                    MatchBlockReferenceProperties(newBr2, br);
                    trans.AddNewlyCreatedDBObject(newBr2, true);

                    // References into xref-dependent definitions are recorded so
                    // ResetBtrIdForBlockReference can repoint them once the bind has given the
                    // definition a new id.
                    if (origBtr.IsDependent)
                    {
                        _brToBtrIds.Add(new BlockReferenceToBlockTableRecordMap(newBr2.Id, origBtr.Id));
                    }

                    trans.Commit();
                }
            }
            finally
            {
                RegenBlockRefIdStack.Pop();
            }
        }

        /// <summary>
        /// Draws the given custom objects into one new block, inserts a reference to it into
        /// ownerBtr, copies ownerBr's placement when there is one and puts the reference on the
        /// viewport's layer.
        /// </summary>
        private void DrawAndBlockCustomObjects(ObjectIdCollection customObjects, BlockTableRecord ownerBtr, BlockReference ownerBr, ViewportDataCache sourceVpCache, Transaction trans)
        {
            // With no custom objects no empty block or reference is created.
            if (customObjects.Count == 0)
            {
                return;
            }

            BlockTable blockTable = trans.GetObject(_sourceDb.BlockTableId, OpenMode.ForWrite) as BlockTable;
            BlockTableRecord customObjBtr = new BlockTableRecord();
            customObjBtr.Name = DatabaseUtilities.CreateUniqueNameForSymbolTableRecord("CustomObjectsInViewport" + sourceVpCache.WindowNumber.ToString() + "_", blockTable);
            blockTable.Add(customObjBtr);
            trans.AddNewlyCreatedDBObject(customObjBtr, true);

            DrawCustomObjects(customObjects, sourceVpCache, customObjBtr, trans);

            // Created at the origin; with a null ownerBr it keeps the identity placement, which
            // fits top-level space.
            BlockReference customObjBr = new BlockReference(new Point3d(), customObjBtr.Id);
            ownerBtr.AppendEntity(customObjBr);
            trans.AddNewlyCreatedDBObject(customObjBr, true);

            if (ownerBr != null)
            {
                MatchBlockReferenceProperties(customObjBr, ownerBr);
            }

            // The entry exists when called from DrawCustomObjectsInOneViewport, which adds it
            // before drawing; the check guards other callers.
            if (_layerInViewportDictionary.ContainsKey(sourceVpCache.SourceDbViewportId))
            {
                customObjBr.LayerId = _layerInViewportDictionary[sourceVpCache.SourceDbViewportId];
            }
        }

        /// <summary>
        /// Each remaining entity is handed to its own DrawnGeometryCollector, which appends the
        /// generated geometry to owner and shares _entIdToLinetypeIdMap.
        /// </summary>
        private void DrawCustomObjects(ObjectIdCollection ids, ViewportDataCache sourceVpCache, BlockTableRecord owner, Transaction trans)
        {
            foreach (ObjectId id in ids)
            {
                Entity ent = trans.GetObject(id, OpenMode.ForRead) as Entity;

                //Do not draw fully transparent entities
                Transparency transparency = ent.Transparency;
                if (transparency.IsByAlpha && (transparency.Alpha == 0))
                {
                    continue;
                }

                // Cameras are passed over here as well as during collection.
                if (ent is Camera)
                {
                    continue;
                }

                DrawnGeometryCollector drawingHelper = new DrawnGeometryCollector(ent, sourceVpCache, _sourceDb, owner, _entIdToLinetypeIdMap);
                drawingHelper.GenerateAndAppend();
            }
        }

        /// <summary>
        /// Copies general entity properties first, then the geometric ones, then any xclip
        /// boundary.
        /// </summary>
        private void MatchBlockReferenceProperties(BlockReference destBr, BlockReference srcBr)
        {
            MatchProperties.Match(destBr, srcBr);

            destBr.ScaleFactors = srcBr.ScaleFactors;
            destBr.Normal = srcBr.Normal;
            // BlockTransform carries position, rotation and scale together, so a reference created
            // at the origin ends up exactly where the source reference is.
            destBr.BlockTransform = srcBr.BlockTransform;
            destBr.BlockUnit = srcBr.BlockUnit;

            TryMatchXClipDataForBlockReference(destBr, srcBr);
        }

        /// <summary>
        /// Copies the source reference's spatial filter into the target's extension dictionary
        /// under ACAD_FILTER and SPATIAL; it does nothing when the source has no such filter.
        /// </summary>
        private void TryMatchXClipDataForBlockReference(BlockReference targetEnt, BlockReference origEnt)
        {
            //AutoCAD does not copy FILTER in ACAD_XREF_INFO to destDb, as a result, its index in destDb doesn't change.
            //For xref associated with xclip, we copy XCLIP data from origEnt to targetEnt
            if (origEnt.ExtensionDictionary.IsNull)
            {
                return;
            }

            // The copy is only attempted when both references belong to the same database.
            if (!DebugUtil.Verify(origEnt.Database == targetEnt.Database))
            {
                return;
            }

            using (Transaction trans = origEnt.Database.TransactionManager.StartTransaction())
            {
                DBDictionary origDict = trans.GetObject(origEnt.ExtensionDictionary, OpenMode.ForRead) as DBDictionary;
                if (origDict == null
                        || !origDict.Contains("ACAD_FILTER"))
                {
                    return;
                }

                DBDictionary origFilter = trans.GetObject(origDict.GetAt("ACAD_FILTER"), OpenMode.ForRead) as DBDictionary;
                if (origFilter == null
                        || !origFilter.Contains("SPATIAL"))
                {
                    return;
                }

                SpatialFilter origSpatialFilter = trans.GetObject(origFilter.GetAt("SPATIAL"), OpenMode.ForRead) as SpatialFilter;
                if (origSpatialFilter == null)
                {
                    return;
                }

                SpatialFilter clonedSpatialFilter = new SpatialFilter();
                // The clone is a new object filled from the original, so the original filter stays
                // with the source reference.
                clonedSpatialFilter.CopyFrom(origSpatialFilter);

                //below code is slightly different from DatabaseUtilities.SetXClipInfo in that ACAD_FILTER might not be empty at this time
                if (targetEnt.ExtensionDictionary.IsNull)
                {
                    targetEnt.CreateExtensionDictionary();
                }

                DBDictionary newDict = trans.GetObject(targetEnt.ExtensionDictionary, OpenMode.ForWrite) as DBDictionary;
                if (newDict == null)
                {
                    return;
                }

                // An existing ACAD_FILTER dictionary on the target is reused; one is created only
                // when it is missing or is not a dictionary.
                bool createDbFilter = true;
                DBDictionary newFilter = null;
                if (newDict.Contains("ACAD_FILTER"))
                {
                    newFilter = trans.GetObject(newDict.GetAt("ACAD_FILTER"), OpenMode.ForWrite) as DBDictionary;
                    if (newFilter != null)
                    {
                        createDbFilter = false;
                    }
                }
                if (createDbFilter)
                {
                    newFilter = new DBDictionary();
                    newDict.SetAt("ACAD_FILTER", newFilter);
                    trans.AddNewlyCreatedDBObject(newFilter, true);
                }

                // SetAt replaces any SPATIAL entry already there with the clone.
                newFilter.SetAt("SPATIAL", clonedSpatialFilter);
                trans.AddNewlyCreatedDBObject(clonedSpatialFilter, true);
                trans.Commit();
            }
        }

        /// <summary>
        /// Returns null when model space was never collected into _msBtrDataDictionary.
        /// </summary>
        private BlockTableRecordData GetTopBlockTableRecordDataInModelSpace()
        {
            ObjectId modelSpaceBtrId = SymbolUtilityServices.GetBlockModelSpaceId(_sourceDb);
            if (!_msBtrDataDictionary.ContainsKey(modelSpaceBtrId))
            {
                return null;
            }
            return _msBtrDataDictionary[modelSpaceBtrId];
        }

        /// <summary>
        /// Looks up the entry for the layout's own block; the result is null when that block is not
        /// in the dictionary.
        /// </summary>
        private BlockTableRecordData GetTopBlockTableRecordDataInPaperSpace(ObjectId layoutId, Dictionary<ObjectId, BlockTableRecordData> btrDataDictionary)
        {
            BlockTableRecordData btrData = null;
            using (Transaction trans = layoutId.Database.TransactionManager.StartTransaction())
            {
                Layout dbLayout = trans.GetObject(layoutId, OpenMode.ForRead, false) as Layout;
                if (btrDataDictionary.ContainsKey(dbLayout.BlockTableRecordId))
                {
                    btrData = btrDataDictionary[dbLayout.BlockTableRecordId];
                }
                trans.Commit();
            }

            return btrData;
        }

        /// <summary>
        /// Erases every queued host id; entities whose Erase throws get the shared overrule
        /// registered for their runtime class, with overruling forced on, and are erased a second
        /// time.
        /// </summary>
        private void RemoveCustomObjectsAndDanglingBlockReferences(Transaction trans)
        {
            if (_toBeRemovedIdsInHost.Count == 0)
            {
                return;
            }

            ObjectIdCollection cantBeRemovedIds = new ObjectIdCollection();
            foreach (ObjectId entId in _toBeRemovedIdsInHost)
            {
                // Ids can appear more than once in the list; a second pass over an already erased
                // one is skipped.
                if (entId.IsErased)
                {
                    continue;
                }
                try
                {
                    // The fourth argument opens the object even on a locked layer.
                    DBObject dbObj = trans.GetObject(entId, OpenMode.ForWrite, false, true);
                    Entity ent = dbObj as Entity;
                    if (ent != null)
                    {
                        ent.Erase();
                    }
                }
                catch (Autodesk.AutoCAD.Runtime.Exception)
                {
                    cantBeRemovedIds.Add(entId);
                }
            }

            // Each runtime class is registered once, however many of its objects failed.
            if (cantBeRemovedIds.Count > 0)
            {
                foreach (ObjectId id in cantBeRemovedIds)
                {
                    RXClass rxClass = id.ObjectClass;
                    if (rxClass != null && !_rxClassCollection.Contains(rxClass))
                    {
                        _rxClassCollection.Add(rxClass);
                    }
                }
                foreach (var RXClass in _rxClassCollection)
                {
                    try
                    {
                        Overrule.AddOverrule(RXClass, _overrule, false);
                    }
                    catch (Autodesk.AutoCAD.Runtime.Exception ex)
                    {
                        string exMsg = "CustomObjectConverter.RemoveCustomObjectsAndDanglingBlockReferences caught unhandled exception ";
                        if (ex.Message != null)
                        {
                            exMsg = exMsg + ex.Message;
                        }
                        exMsg = exMsg + " when we overrule subErase() to erase custom objects.";
                        throw new Autodesk.AutoCAD.Runtime.Exception((Autodesk.AutoCAD.Runtime.ErrorStatus)105, exMsg);
                    }
                }
                // The prior flag is saved before it is changed, so RemoveOverrule can restore it.
                _originalOverruleState = Overrule.Overruling;
                if (!Overrule.Overruling)
                {
                    Overrule.Overruling = true;
                }

                // No catch here: an exception on this second attempt leaves Convert, and the
                // finally there still removes the overrule.
                foreach (ObjectId id in cantBeRemovedIds)
                {
                    DBObject dbObj = trans.GetObject(id, OpenMode.ForWrite, false, true);
                    Entity ent = dbObj as Entity;
                    if (ent != null)
                    {
                        ent.Erase();
                    }
                }
            }
        }

        // Due to ObjectIdConvert recursion, trying to erase custom entity within dependent xref is going to result FatalError
        // So we have to defer removal until bindxref
        private void CollectCustomObjectsToBeRemovedInPaperSpace(Dictionary<ObjectId, BlockTableRecordData> psBtrDataDictionary)
        {
            // Paper-space ids always belong to the source database, so all go to the host list:
            // custom objects first, then references that carry them.
            foreach (BlockTableRecordData btrData in psBtrDataDictionary.Values)
            {
                foreach (ObjectId entId in btrData.CustomObjects)
                {
                    _toBeRemovedIdsInHost.Add(entId);
                }
            }
            foreach (BlockTableRecordData btrData in psBtrDataDictionary.Values)
            {
                foreach (ObjectId brId in btrData.BlockReferencesWithCustomObject)
                {
                    _toBeRemovedIdsInHost.Add(brId);
                }
            }
        }

        /// <summary>
        /// Host ids can be erased directly; ids from xref databases wait until the bind maps them
        /// to host ids.
        /// </summary>
        private void CollectCustomObjectsToBeRemovedInModelSpace(Dictionary<ObjectId, BlockTableRecordData> msBtrDataDictionary)
        {
            foreach (BlockTableRecordData btrData in msBtrDataDictionary.Values)
            {
                foreach (ObjectId entId in btrData.CustomObjects)
                {
                    if (entId.Database == _sourceDb)
                    {
                        _toBeRemovedIdsInHost.Add(entId);
                    }
                    else
                    {
                        _toBeRemovedIdsInXref.Add(entId);
                    }
                }
            }
            foreach (BlockTableRecordData btrData in msBtrDataDictionary.Values)
            {
                foreach (ObjectId brId in btrData.BlockReferencesWithCustomObject)
                {
                    if (brId.Database == _sourceDb)
                    {
                        _toBeRemovedIdsInHost.Add(brId);
                    }
                    else
                    {
                        _toBeRemovedIdsInXref.Add(brId);
                    }
                }
            }
        }

        private void PreWblockProcess(Database sourceDb)
        {
            //Why we move ScreenUCS
            //The purpose of moving screen UCS is such that we can render ok the custom object "point cloud"
            //Long story short, a cloned point cloud clone in modelspacejig doing renderViewport, as a result the point cloud data doesn't get displayed:
            //Currently we believe that point cloud data is drawn from samples done on ScreenUCS for efficiency purpose,
            //in implantation of world draw for point cloud, AcDbPointCloudEx::query() calls samplers' result() function, which in turn find max bounding box and other stuffs using
            //ScreenUCS, In modelspacejig, we scan entities from modelspace, so by the time we create point cloud clone, ScreenUCS isn't available.
            //The fix we did is we convert all the custom objects B4 Wblock, by so doing ScreenUCS is available here.
            //We move scrrenUCX to let us go through the settings.
            Editor ed = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor;
            // The UCS is written only when it is not already the identity matrix.
            if (ed.CurrentUserCoordinateSystem != Matrix3d.Identity)
            {
                ed.CurrentUserCoordinateSystem = Matrix3d.Identity;
            }
        }

        /// <summary>
        /// Copies the document summary information to the copy and then erases the custom objects
        /// that were cloned into it.
        /// </summary>
        private void PostWblockProcess(Database sourceDb, Database destDb)
        {
            try
            {
                destDb.SummaryInfo = sourceDb.SummaryInfo;
            }
            catch (Autodesk.AutoCAD.Runtime.Exception ex)
            {
                // Only one error status is tolerated when copying summary information; any other
                // is rethrown.
                if (ex.ErrorStatus != (Autodesk.AutoCAD.Runtime.ErrorStatus)33)
                {
                    throw ex;
                }
            }
            PurgeDb(destDb);
        }

        /// <summary>
        /// Both steps read maps filled by the bind handler, so they must run after BindXrefs.
        /// </summary>
        private void PostBindXrefs()
        {
            ResetBtrIdForBlockReference();
            ResetLineTypeId();
        }

        /// <summary>
        /// Points each recorded wrapper reference at the bound definition whose id the bind handler
        /// stored in the map.
        /// </summary>
        private void ResetBtrIdForBlockReference()
        {
            using (Transaction trans = _sourceDb.TransactionManager.StartTransaction())
            {
                foreach (BlockReferenceToBlockTableRecordMap map in _brToBtrIds)
                {
                    BlockReference br = trans.GetObject(map.BlockReferenceId, OpenMode.ForWrite, false, true) as BlockReference;
                    br.BlockTableRecord = map.NewBlockTableRecordId;
                }
                trans.Commit();
            }
        }

        /// <summary>
        /// Gives each entity recorded in _entIdToLinetypeIdMap the bound counterpart of its source
        /// linetype; every recorded linetype must have an entry in _linetypeIdMap, or the lookup
        /// throws.
        /// </summary>
        private void ResetLineTypeId()
        {
            using (Transaction trans = _sourceDb.TransactionManager.StartTransaction())
            {
                foreach (ObjectId oldEntId in _entIdToLinetypeIdMap.Keys)
                {
                    Entity ent = trans.GetObject(oldEntId, OpenMode.ForWrite, false, true) as Entity;
                    ObjectId oldLinetypeId = _entIdToLinetypeIdMap[oldEntId];
                    ent.LinetypeId = _linetypeIdMap[oldLinetypeId];
                }
                trans.Commit();
            }
        }

        //erase custom objects left in the intermediate database, called post Wblock
        private void PurgeDb(Database database)
        {
            // Failures on single ids are swallowed so one bad id does not stop the rest, and the
            // count is cleared in any case.
            using (Transaction trans = database.TransactionManager.StartTransaction())
            {
                foreach (ObjectId id in _customObjectsLeftInIntermediateDb)
                {
                    try
                    {
                        if (id.IsErased || id.IsEffectivelyErased)
                        {
                            continue;
                        }
                        DBObject obj = trans.GetObject(id, OpenMode.ForWrite, false, true);
                        obj.Erase();
                    }
                    catch (System.Exception)
                    {
                    }
                }
                DatabaseHelper.ClearCustomObjectsDbInstanceCount(database);
                trans.Commit();
            }
        }

        /// <summary>
        /// Runs during each xref bind: translates queued xref ids into host ids, records the bound
        /// linetype ids and stores the new definition ids for dependent references.
        /// </summary>
        private void _sourceDb_BeginDeepCloneTranslation(object sender, IdMappingEventArgs e)
        {
            IdMapping idMap = e.IdMapping;
            foreach (ObjectId id in _toBeRemovedIdsInXref)
            {
                // Ids that this bind's map does not contain belong to another xref and are picked
                // up by that xref's bind.
                if (idMap.Contains(id))
                {
                    IdPair idPair = idMap.Lookup(id);
                    _toBeRemovedIdsInHost.Add(idPair.Value);
                }
            }

            // Linetype ids are deduplicated first because _linetypeIdMap.Add throws on a key it
            // already holds.
            ObjectIdCollection uniqueSourceLineTypeIds = new ObjectIdCollection();
            foreach (ObjectId id in _entIdToLinetypeIdMap.Values)
            {
                if (!uniqueSourceLineTypeIds.Contains(id))
                {
                    uniqueSourceLineTypeIds.Add(id); 
                }
            }
            foreach (ObjectId id in uniqueSourceLineTypeIds)
            {
                if (idMap.Contains(id))
                {
                    IdPair idPair = idMap.Lookup(id);
                    _linetypeIdMap.Add(id, idPair.Value);
                }
            }

            foreach (BlockReferenceToBlockTableRecordMap map in _brToBtrIds)
            {
                // Each xref's bind maps only its own definitions, so the others are skipped here.
                if (!idMap.Contains(map.OldBlockTableRecordId))
                {
                    continue;
                }
                IdPair btrIdPair = idMap.Lookup(map.OldBlockTableRecordId);
                map.NewBlockTableRecordId = btrIdPair.Value;
            }
        }

        /// <summary>
        /// Hooks the copy's deep-clone event as soon as Wblock constructs it; Convert detaches the
        /// hook again afterwards.
        /// </summary>
        private void Database_DatabaseConstructed(object sender, EventArgs e)
        {
            (sender as Database).BeginDeepCloneTranslation += intermediateDb_BeginDeepCloneTranslation;
        }

        /// <summary>
        /// Records the copy's ids of custom objects that were live when cloned, and the copy's id
        /// for the converted layout.
        /// </summary>
        private void intermediateDb_BeginDeepCloneTranslation(object sender, IdMappingEventArgs e)
        {
            foreach (IdPair pair in e.IdMapping)
            {
                ObjectId id = pair.Key;
                if (DatabaseHelper.IsCustomObject(id))
                {
                    // Custom objects already erased in the source are not recorded, so PurgeDb
                    // erases only the ones that carried over.
                    if (!id.IsErased && !id.IsEffectivelyErased)
                    {
                        _customObjectsLeftInIntermediateDb.Add(pair.Value);
                    }
                }
            }

            try
            {
                // If the layout is not in the map the lookup throws, the exception is swallowed
                // and IntermediateLayoutId stays ObjectId.Null.
                IdPair layoutId = e.IdMapping.Lookup(_sourceLayoutId);
                _intermediateLayoutId = layoutId.Value;
            }
            catch (System.Exception)
            {
            }
         }

        /// <summary>
        /// Reports why Convert returned null after a bind failure.
        /// </summary>
        public ErrorStatus ConverterErrorStatus
        {
            get
            {
                return _errorStatus;
            }
        }

        /// <summary>
        /// ObjectId.Null until Wblock maps the converted layout into the copy.
        /// </summary>
        internal ObjectId IntermediateLayoutId
        {
            get
            {
                return _intermediateLayoutId;
            }
        }
    }
}
