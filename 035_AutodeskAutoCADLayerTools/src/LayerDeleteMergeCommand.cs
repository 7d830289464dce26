/*
 * Runs an interactive AutoCAD command that either deletes layers or merges them into another
 * layer, depending on the LayerCommand given to the constructor. DoCommand loops over prompts
 * where the user picks an entity or names a layer. Each round opens a new nested transaction and
 * pushes the layer names it added onto a parallel stack, so Undo can drop the latest round from
 * both stacks. In each round, doWork gathers the entities on the new layers, including those
 * inside block definitions and block attributes, then erases them for delete or highlights them
 * for merge. After the loop, a merge asks for a target layer and moves every collected entity onto
 * it, and viewports on the chosen layers get their own confirmation. The nested transactions are
 * then committed innermost first, and a final transaction erases the layer records; a cancel or
 * any exception aborts every open transaction instead.
 */
using System;
using System.Collections;
using System.Collections.Specialized;
using System.Collections.Generic;
using System.Linq;
using ed = Autodesk.AutoCAD.EditorInput;
using db = Autodesk.AutoCAD.DatabaseServices;
using Rtm = Autodesk.AutoCAD.Runtime;
using AcCmApp = Autodesk.AutoCAD.ApplicationServices.Core.Application;
using Internal = Autodesk.AutoCAD.Internal;

namespace Autodesk.AutoCAD.LayerTools
{
    /// <summary>
    /// Keeps the running state of one delete or merge session across the prompt rounds of
    /// DoCommand; m_command decides at each branch whether entities are erased or only highlighted
    /// and later moved.
    /// </summary>
    public class LayerDeleteMergeCommand
    {
        /// <summary>
        /// LAYDEL or LAYMRG; every message, prompt and erase-versus-highlight choice branches on
        /// this value.
        /// </summary>
        LayerCommand m_command;
        /// <summary>
        /// Number of viewports on the selected layers, filled in through the ref argument of the
        /// viewport helper called from delViewportRef.
        /// </summary>
        int m_vpToBeChanged;
        /// <summary>
        /// Running union of entity ids collected over all rounds, kept free of duplicates by
        /// doWork; a merge moves each of these onto the target layer.
        /// </summary>
        ArrayList m_changeEntIds;
        /// <summary>
        /// Layer ids touched during the final merge pass, gathered so their graphics can be
        /// regenerated in one call.
        /// </summary>
        ArrayList m_modifiedLayers;
        /// <summary>
        /// Entity ids found for the most recent round only; doWork clears it first so it never
        /// carries ids from earlier rounds.
        /// </summary>
        ArrayList m_lastAffectedEntities;
        /// <summary>
        /// Distinct names of the layers chosen so far, in the order they were accepted by addLayer.
        /// </summary>
        StringCollection m_layersSelected;
        /// <summary>
        /// Names of block definitions that contain entities on the chosen layers, without
        /// duplicates; they are reported to the user before and after the operation.
        /// </summary>
        StringCollection m_blkToBeRedefined;
        /// <summary>
        /// Destination layer for a merge; stays empty for a delete.
        /// </summary>
        string m_mergeLayer;
        /// <summary>
        /// Helper that supplies block definitions, the layer dialog, viewport lookups and yes/no
        /// prompts.
        /// </summary>
        LayerToolsUtils m_layerUtil;
        ed.Editor m_ed;
        /// <summary>
        /// Set when the dialog route was used; it ends the prompt loop after that round and skips
        /// the first confirmation block.
        /// </summary>
        bool m_bUsePicker;
        db.Database m_db;
        db.TransactionManager m_tm;
        /// <summary>
        /// One transaction per prompt round, each started while the earlier ones are still open, so
        /// they nest and must be ended from the top down.
        /// </summary>
        Stack m_transStack;
        /// <summary>
        /// One StringCollection per round, pushed and popped together with m_transStack so both
        /// stacks always have the same depth.
        /// </summary>
        Stack m_layerStack;

        /// <summary>
        /// Captures the editor, database and transaction manager of the document that is active at
        /// construction time, so the whole session works on that one document.
        /// </summary>
        public LayerDeleteMergeCommand(LayerCommand command)
        {
            m_command = command;//either delete or merge
            m_ed = AcCmApp.DocumentManager.MdiActiveDocument.Editor;
            m_layerUtil = new LayerToolsUtils(command);
            m_bUsePicker = false;
            m_transStack = new Stack();
            m_layerStack = new Stack();
            
            m_db = AcCmApp.DocumentManager.MdiActiveDocument.Database;
            m_tm = m_db.TransactionManager;

            m_blkToBeRedefined = new StringCollection();
            m_vpToBeChanged = 0;
            m_layersSelected = new StringCollection();
            m_changeEntIds = new ArrayList();
            m_lastAffectedEntities = new ArrayList();
            m_modifiedLayers = new ArrayList();
            m_mergeLayer = "";
        }
        
        /// <summary>
        /// Returns true only when the layers were actually erased; every cancel, failed
        /// confirmation or exception aborts the open transactions and returns false.
        /// </summary>
        public bool DoCommand(bool bDialogVersion)
        {
            try
            {
                // Drives which prompt is shown: the opening prompt offers no Undo keyword, and
                // later prompts do; it is set back to true when Undo empties the stack.
                bool bFirstTime = true;
                ed.PromptEntityOptions peo = new ed.PromptEntityOptions("");
                // Entities on locked layers may still be picked, and a bare Enter is reported as
                // PromptStatus.None, which ends the selection loop.
                peo.AllowObjectOnLockedLayer = true;
                peo.AllowNone = true;                
                while (true)
                {
                    //Prompt user to either select entity or type-in layer name
                    if (m_command == LayerCommand.LAYDEL)
                    {
                        if (bFirstTime)
                        {
                            peo.SetMessageAndKeywords("\n" + LocalResources.GetString("IDS_DEL_FULL_PROMPT1"), "Type-it Name");
                            bFirstTime = false;
                        }
                        else
                            peo.SetMessageAndKeywords("\n" + LocalResources.GetString("IDS_DEL_FULL_PROMPT"), "Name Type-it Undo");
                    }
                    else if (m_command == LayerCommand.LAYMRG)
                    {
                        if (bFirstTime)
                        {
                            peo.SetMessageAndKeywords("\n" + LocalResources.GetString("IDS_MRG_FULL_PROMPT1"), "Type-it Name");
                            bFirstTime = false;
                        }
                        else
                            peo.SetMessageAndKeywords("\n" + LocalResources.GetString("IDS_MRG_FULL_PROMPT"), "Name Type-it Undo");
                    }

                    // The keyword list is passed to hidePrompt together with "Type-it"; both
                    // "Name" and "Type-it" still lead to the same case below.
                    IEnumerator myEnumerator = peo.Keywords.GetEnumerator();
                    m_layerUtil.hidePrompt(myEnumerator, "Type-it");
                    
                    // Cleared on every round so that only a dialog choice made in this round can
                    // end the loop.
                    m_bUsePicker = false;
                    ed.PromptEntityResult per = m_ed.GetEntity(peo);

                    // Start a transaction
                    db.Transaction tr = m_tm.StartTransaction();
                    // The transaction and its empty layer list are pushed before the result is
                    // examined, so every early exit below either pops both or leaves both for the
                    // abort or commit at the end.
                    m_transStack.Push(tr);
                    StringCollection slm = new StringCollection();
                    m_layerStack.Push(slm);
                    
                    //user typed-in a layer name if PromptStatus.Keyword 
                    if (per.Status == ed.PromptStatus.Keyword)
                    {
                        string selection = per.StringResult;
                        bool bValidAddLayer = false;
                        StringCollection layerAddedFromDialog = null;
                        switch (selection)
                        {
                            case "Name":
                            case "Type-it":
                                //now decide whether to get layer name by user-type-in/dialog                       
                                if(bDialogVersion == false)
                                {
                                    string layerTemp = "";
                                    // Command-line route: GetLayer_cl keeps asking until it finds
                                    // an existing layer name, or until the user presses Escape or
                                    // Enter.
                                    ed.PromptStatus istat = GetLayer_cl(ref layerTemp); //user-type-in
                                    //user pressed escape
                                    if (istat == ed.PromptStatus.Cancel)
                                    {
                                        abortCurrentTransactions();
                                        return false;
                                    }
                                    //user pressed Enter without a layer name
                                    else if (istat == ed.PromptStatus.None)
                                    {
                                        // Ends this round without popping, so the transaction just
                                        // started stays on the stack with an empty layer list.
                                        break;
                                    }

                                    // A rejected layer (locked, current, "0", hidden, or already
                                    // chosen) discards this round's transaction and layer list and
                                    // shows the prompt again.
                                    if (addLayer(layerTemp, true, tr) == false)
                                    {
                                        tr.Dispose();
                                        m_transStack.Pop();
                                        m_layerStack.Pop();
                                        continue;
                                    }
                                    layerAddedFromDialog = new StringCollection();
                                    layerAddedFromDialog.Add(layerTemp);
                                    bValidAddLayer = true;
                                }
                                else      //use the dialog
                                {

                                    // The dialog is opened only if at least one layer could be
                                    // chosen; otherwise an alert is shown and the whole command is
                                    // aborted.
                                    if (anyValidLayersToList())
                                    {
                                        layerAddedFromDialog = m_layerUtil.mch_delDialog(tr);
                                        foreach (string layer in layerAddedFromDialog)
                                        {
                                            // Each name returned by the dialog goes through the
                                            // same checks; the round counts as valid if at least
                                            // one of them is accepted.
                                            if (addLayer(layer, false, tr) == true)
                                            {
                                                bValidAddLayer = true;
                                            }
                                        }
                                        displaySelectedLayersPrompt();
                                        if (m_command == LayerCommand.LAYDEL)
                                        {
                                            // In the delete command, a dialog choice finishes
                                            // selection after this round and skips the first
                                            // confirmation block.
                                            m_bUsePicker = true;
                                        }
                                    }
                                    else
                                    {
                                        AcCmApp.ShowAlertDialog(LocalResources.GetString("IDS_DEL_NO_LAYERS_FOUND"));
                                        abortCurrentTransactions();
                                        return false;
                                    }
                                }                                
                                
                                // If nothing new was accepted, this round leaves no trace on
                                // either stack.
                                if (bValidAddLayer == false || layerAddedFromDialog == null)
                                {
                                    tr.Dispose();
                                    m_transStack.Pop();
                                    m_layerStack.Pop();
                                    continue;
                                }

                                // Records every name from this round in the round's entry on
                                // m_layerStack, so a later Undo knows which names to remove.
                                foreach (string layer in layerAddedFromDialog)
                                {
                                    slm.Add(layer);
                                }

                                // doWork returns false when the new layers hold no entities; the
                                // round is kept either way, because the layers themselves are
                                // still erased at the end.
                                if (doWork(layerAddedFromDialog, tr) == false)
                                    break;
                                m_tm.QueueForGraphicsFlush();
                                break;
                            case "Undo":
                                // Two transactions come off the stack: the one opened for this
                                // Undo prompt and the one for the previous round. Disposing them
                                // without a commit discards their erases or highlights. For
                                // example, after two picks the Undo prompt makes the count 3, and
                                // popping two leaves 1.
                                if (m_transStack.Count >= 2)
                                {

                                    for (int i = 0; i < 2; i++)
                                    {
                                        ((db.Transaction)m_transStack.Pop()).Dispose();
                                    }
                                    m_tm.QueueForGraphicsFlush();

                                    // The first pop is this Undo round's empty list; the second is
                                    // the previous round's list, whose names are then removed from
                                    // the selection.
                                    m_layerStack.Pop();
                                    StringCollection slmStringCollection = m_layerStack.Pop() as StringCollection;

                                    foreach (string itemToBeRemove in slmStringCollection)
                                    {
                                        m_layersSelected.Remove(itemToBeRemove);
                                    }

                                    // The entities collected for the undone layers leave the
                                    // running total as well.
                                    if (slmStringCollection.Count > 0)
                                    {
                                        StringCollection undoneBlocks = new StringCollection();
                                        ArrayList undoneIds = new ArrayList();
                                        // The entities on the undone layers are collected again so
                                        // they can be removed from the running id list; block
                                        // names gathered here are thrown away.
                                        getEntitiesOnLayers(slmStringCollection, ref undoneBlocks, ref undoneIds);
                                        foreach (db.ObjectId undoneId in undoneIds)
                                        {
                                            m_changeEntIds.Remove(undoneId);
                                        }
                                    }
                                    
                                    //display current list of layers selected for deletion
                                    displaySelectedLayersPrompt();
                                }
                                // Once every round has been undone, the next prompt is the opening
                                // one again, without the Undo keyword.
                                if (m_transStack.Count == 0)      //order user to start from scratch
                                {
                                    m_ed.WriteMessage("\n" + LocalResources.GetString("IDS_OFF_SETTINGS_ALL_UNDONE"));
                                    bFirstTime = true;
                                }
                                break; 
                            default:
                                break;
                        }
                    }//end of PromptStatus.Keyword=per.Status
                    //user picked an entity if PromptStatus.OK
                    else if (per.Status == ed.PromptStatus.OK)
                    {
                        //now it is time to add the layer given user has picked an entity
                        if (addEntityLayer(per.ObjectId, tr) == false)
                        {
                            tr.Dispose();
                            m_transStack.Pop();
                            m_layerStack.Pop();
                            continue;
                        }
                        StringCollection scTemp = new StringCollection();
                        // addEntityLayer only succeeds when it appended a new name, so the last
                        // entry of m_layersSelected is the picked entity's layer.
                        scTemp.Add(m_layersSelected[m_layersSelected.Count-1]);
                        slm.Add(m_layersSelected[m_layersSelected.Count - 1]);
                        doWork(scTemp, tr);
                        m_tm.QueueForGraphicsFlush();
                    }
                    else if (per.Status == ed.PromptStatus.Cancel)
                    {
                        abortCurrentTransactions();
                        return false;
                    }
                    //Enter pressed case - 
                    else if (per.Status == ed.PromptStatus.None)
                    {
                        // Enter ends selection only if some round is still open; with nothing
                        // chosen the command is abandoned.
                        if (m_transStack.Count > 0)
                        {
                            //user entered no more layers to add/delete
                            //decide now whether name entry completed
                            break;
                        }
                        else
                        {
                            abortCurrentTransactions();
                            return false;
                        }
                    }
                    else
                    {
                        abortCurrentTransactions();
                        return false;
                    }

                    // Set only by the dialog route (in the delete command), so a dialog selection
                    // ends the loop after one round.
                    if (m_bUsePicker == true)
                        break;
                }//end of while

                if (m_transStack.Count <= 0)
                {
                    abortCurrentTransactions();
                    return false;
                }

                //any merge specific processing
                if (m_command == LayerCommand.LAYMRG && m_layersSelected.Count > 0)
                {
                    bool bValidMerge = false;
                    // Asks again until the destination is not one of the source layers; any status
                    // other than OK from GetLayer aborts the command.
                    while (bValidMerge == false)
                    {
                        ed.PromptStatus istat = GetLayer(ref m_mergeLayer, bDialogVersion);

                        if (istat != ed.PromptStatus.OK)
                        {
                            abortCurrentTransactions();
                            return false;
                        }

                        //Check for the special case when user selects 'To-be-merged' layer as Dest
                        if (m_layersSelected.Contains(m_mergeLayer))
                        {
                            m_ed.WriteMessage("\n" + LocalResources.GetString("IDS_MRG_CANOT_ITSELF") + "\n", m_mergeLayer);
                        }
                        else
                        {
                            bValidMerge = true;
                        }
                    }
                }
                else if (m_layersSelected.Count == 0)    //user hit the Enter without
                {
                    abortCurrentTransactions();
                    return false;
                }

                //Do the final transaction queuing and handling now
                db.Transaction tmp = m_transStack.Peek() as db.Transaction;


                //change the experimental entities' layer to m_mergeLayer in the case of mergeLayer
                if (m_command == LayerCommand.LAYMRG && m_layersSelected.Count != 0 && String.Compare(m_mergeLayer, "", StringComparison.Ordinal) != 0)
                {
                    // Moves every collected entity, including block contents and attributes, onto
                    // the destination layer and removes the highlight added during selection.
                    foreach (db.ObjectId id in m_changeEntIds)
                    {
                        db.Entity ent = (db.Entity)tmp.GetObject(id, db.OpenMode.ForWrite);
                        ent.Unhighlight();
                        ent.Layer = m_mergeLayer;      // could throw here                        
                        // Each entity now sits on m_mergeLayer, so this list ends up holding just
                        // that one layer id, which is then regenerated.
                        if (m_modifiedLayers.Contains(ent.LayerId) == false)
                            m_modifiedLayers.Add(ent.LayerId);
                    }

                    Internal.CoreLayerUtilities.RegenLayers((db.ObjectId[])m_modifiedLayers.ToArray(typeof(db.ObjectId)), Internal.CoreLayerUtilities.RegenPending, 1);

                    m_modifiedLayers.Clear();
                    // Each block reference is given back its own layer id. Its layer does not
                    // change, but the reference is opened for write and marked modified, so
                    // reference graphics reflect the reassigned block contents.
                    ArrayList blockDef = m_layerUtil.getBlockDefs(tmp);
                    foreach (db.BlockTableRecord btr in blockDef)
                    {
                        db.ObjectIdCollection brefIds = btr.GetBlockReferenceIds(true, false);
                        foreach (db.ObjectId id in brefIds)
                        {
                            db.BlockReference bref = (db.BlockReference)tmp.GetObject(id, db.OpenMode.ForWrite, false, true);
                            bref.LayerId = bref.LayerId;
                        }
                    }
                }//end of m_changeEntIds update/erase                

                // First confirmation, skipped after a dialog selection. It warns about affected
                // blocks and lists the layers, then asks yes/no; a "no" aborts everything.
                if (m_bUsePicker == false)
                {
                    m_ed.WriteMessage("\n" + LocalResources.GetString("IDS_DEL_WARNING"));
                    bool bResetScreen = false;

                    // Block warnings switch to the text screen, and bResetScreen records that the
                    // graphics screen must be restored afterwards, whichever answer is given.
                    if (m_blkToBeRedefined.Count > 0)
                    {
                        Internal.CoreUtils.TextScr();
                        bResetScreen = true;
                        if (m_command == LayerCommand.LAYDEL)
                            m_ed.WriteMessage("\n\n" + LocalResources.GetString("IDS_DEL_DELETE_BLOCK_SINGLE"), m_blkToBeRedefined.Count);
                        else
                            m_ed.WriteMessage("\n\n" + LocalResources.GetString("IDS_MRG_DELETE_BLOCK_SINGLE"), m_blkToBeRedefined.Count, m_mergeLayer);
                    }

                    //there is some difference in the warning prompt when deleting one or multiple layer
                    //however, there is no difference for merge                    
                    if (m_layersSelected.Count == 1)
                    {
                        if (m_command == LayerCommand.LAYDEL)
                            m_ed.WriteMessage("\n\n" + LocalResources.GetString("IDS_DEL_DELETING_MESSAGE1"), m_layersSelected[0]);
                        else
                            m_ed.WriteMessage("\n\n" + LocalResources.GetString("IDS_MRG_DELETING_MESSAGE1"), m_layersSelected[0], m_mergeLayer);
                    }
                    else
                    {
                        if (m_command == LayerCommand.LAYDEL)
                        {
                            m_ed.WriteMessage("\n" + LocalResources.GetString("IDS_DEL_DELETING_MESSAGE2"));
                            foreach (string layer in m_layersSelected)
                            {
                                m_ed.WriteMessage("\n" + layer);
                            }
                        }
                        else
                        {
                            m_ed.WriteMessage("\n" + LocalResources.GetString("IDS_MRG_DELETING_MESSAGE2"), m_layersSelected.Count, m_mergeLayer);
                        }
                    }

                    if (m_layerUtil.getUserResponse("\n" + LocalResources.GetString("IDS_DEL_USER_CONF"), 0) == false)
                    {
                        abortCurrentTransactions();
                        m_ed.WriteMessage("\n" + LocalResources.GetString("IDS_OPERATION_ABORTED"));
                        //hide the text screen if just opened
                        if (bResetScreen == true)
                        {
                            Internal.CoreUtils.GraphScr();
                        }
                        return false;
                    }


                    //hide the text screen if just opened
                    if (bResetScreen == true)
                    {
                        Internal.CoreUtils.GraphScr();
                    }


                }//end of m_bUsePicker==false case                

                // Collects the viewports that sit on a chosen layer; m_vpToBeChanged comes back
                // through the ref argument and controls whether the second confirmation appears.
                ArrayList vpRefed = delViewportRef(m_layersSelected, ref m_vpToBeChanged);
                if (m_vpToBeChanged > 0)
                {

                    foreach (db.ObjectId id in vpRefed)
                    {
                        // For a delete the viewport is erased, for a merge it is only highlighted.
                        // Both use the innermost transaction, so a "no" below still rolls them
                        // back.
                        if (id.IsErased == false)
                        {
                            db.Viewport vp = (db.Viewport)tmp.GetObject(id, db.OpenMode.ForWrite, true);

                            db.LayerTableRecord ltr = (db.LayerTableRecord)tmp.GetObject(vp.LayerId, db.OpenMode.ForRead, false);
                            if (m_layersSelected.Contains(ltr.Name))
                            {
                                if (m_command == LayerCommand.LAYDEL)
                                {
                                    vp.Erase();
                                    vp.RecordGraphicsModified(true);
                                }
                                else if (m_command == LayerCommand.LAYMRG)
                                {
                                    vp.Highlight();
                                }
                            }
                        }
                    }
                    if (m_command == LayerCommand.LAYDEL)
                    {
                        m_ed.WriteMessage("\n\n" + LocalResources.GetString("IDS_DEL_WARNING_LAYOUT"), m_vpToBeChanged);
                    }
                    else
                    {
                        m_ed.WriteMessage("\n\n" + LocalResources.GetString("IDS_MRG_WARNING_LAYOUT"), m_vpToBeChanged);
                    }
                    if (m_command == LayerCommand.LAYDEL)
                    {
                        m_ed.WriteMessage("\n\n" + LocalResources.GetString("IDS_DEL_DELETE_LAYOUT"), m_vpToBeChanged);
                    }

                    // Second confirmation, shown only when viewports are affected; a "no" aborts
                    // all open transactions, including the viewport changes just made.
                    if (m_layerUtil.getUserResponse("\n" + LocalResources.GetString("IDS_DEL_USER_CONF"), 0) == false)
                    {
                        abortCurrentTransactions();
                        m_ed.WriteMessage("\n" + LocalResources.GetString("IDS_OPERATION_ABORTED"));
                        return false;
                    }
                }
                // Stack order ends the innermost transaction first, which nested transactions
                // require; the outermost commit is what makes all the rounds' changes permanent.
                while (m_transStack.Count > 0)
                {
                    db.Transaction t = (db.Transaction)m_transStack.Pop();
                    t.Commit();
                    t.Dispose();
                }

                //now remove the selected layers themselves
                using (db.Transaction layerTrans = m_tm.StartTransaction())
                {
                    db.LayerTable layerTbl = (db.LayerTable)layerTrans.GetObject(m_db.LayerTableId, db.OpenMode.ForRead, false);
                    foreach (db.ObjectId layerId in layerTbl)
                    {
                        // Layers already erased are skipped; names are compared exactly as stored,
                        // and every matching record is opened for write only when it will be
                        // erased.
                        if (layerId.IsErased == false)
                        {
                            db.LayerTableRecord layerRec = (db.LayerTableRecord)layerTrans.GetObject(layerId, db.OpenMode.ForRead, false);
                            if (m_layersSelected.Contains(layerRec.Name))
                            {
                                layerRec.UpgradeOpen();
                                layerRec.Erase(true);
                            }
                        }
                    }
                    layerTrans.Commit();
                }

                foreach (string blockName in m_blkToBeRedefined)
                {
                    m_ed.WriteMessage("\n" + LocalResources.GetString("IDS_DEL_BLOCK_DEREF"), blockName);
                }
                foreach (string deletedLayer in m_layersSelected)
                {
                    m_ed.WriteMessage("\n\n" + LocalResources.GetString("IDS_DEL_DELETING"), deletedLayer);
                }
                // The final count message has a singular form for one layer and a plural form for
                // any other count.
                if (m_layersSelected.Count == 1)
                    m_ed.WriteMessage("\n" + LocalResources.GetString("IDS_DEL_DELETED_ONE"), m_layersSelected.Count);
                else
                    m_ed.WriteMessage("\n" + LocalResources.GetString("IDS_DEL_DELETED"), m_layersSelected.Count);
                return true;
            }
            catch
            {
                abortCurrentTransactions();
                return false;
            }
        }
        /// <summary>
        /// Runs one round's work for the given layers: it collects their entities, merges the
        /// results into the session totals, then erases or highlights the entities. Returns false
        /// when nothing was found, and in that case changes no entity.
        /// </summary>
        private bool doWork(StringCollection layers, db.Transaction activeTrans)
        {   
            StringCollection blockNames = new StringCollection();
            // Only this round's ids are held here, so delOrHighlightEnt never touches entities
            // from earlier rounds again.
            m_lastAffectedEntities.Clear();     //clear representative Id each time for enough efficiency
            bool bEntitySelected = getEntitiesOnLayers(layers, 
                                                                      ref blockNames,
                                                                      ref m_lastAffectedEntities);
            //skip duplicates in m_blkToBeRedefined
            foreach (string name in blockNames)
            {
                if (m_blkToBeRedefined.Contains(name) == false)
                    m_blkToBeRedefined.Add(name);
            }

            //replace duplicates in changedEntityIds
            foreach (db.ObjectId id in m_lastAffectedEntities)
            {
                if (m_changeEntIds.Contains(id) == false)
                    m_changeEntIds.Add(id);
            }

            if (bEntitySelected == false)
                return false;

            if (m_lastAffectedEntities.Count == 0)
            {
                return false;
            }

            // Erase or highlight happens in the caller's round transaction, so an Undo of this
            // round discards it.
            delOrHighlightEnt(m_lastAffectedEntities, layers, activeTrans);
            ArrayList btrs = m_layerUtil.getBlockDefs(activeTrans);
            foreach (db.BlockTableRecord btr in btrs)
            {

                // Only references to blocks that hold affected entities are marked for redraw,
                // including references on locked layers (the final GetObject argument).
                if (blockNames.Contains(btr.Name))
                {
                    db.ObjectIdCollection bRefIds = btr.GetBlockReferenceIds(false, true);

                    foreach (db.ObjectId id in bRefIds)
                    {
                        db.BlockReference bref = (db.BlockReference)activeTrans.GetObject(id, db.OpenMode.ForWrite, true, true);
                        bref.RecordGraphicsModified(true);
                    }
                }
            }
            m_tm.QueueForGraphicsFlush();
            return true;
        }

        #region get dialog
        /// <summary>
        /// Set from outside this class. It receives the layers already chosen and returns the merge
        /// destination name; when it is unset, the dialog route yields an empty name.
        /// </summary>
        public static Func<StringCollection, string> DialogCallback { get; set; }

        /// <summary>
        /// An empty result is treated by GetLayer as a failure, which makes the merge abort.
        /// </summary>
        private string GetLayer_dlg()
        {
            if (DialogCallback == null)
                return "";

            return DialogCallback(m_layersSelected);
        }
        #endregion

        #region get GetSting
        /// <summary>
        /// Asks for a layer name on the command line until it resolves. "?" lists the layers and
        /// asks again, Enter returns None, and a cancel or any other non-OK status is passed
        /// straight back. An exception is reported as Cancel.
        /// </summary>
        private ed.PromptStatus GetLayer_cl(ref string layers)
        {
            try
            {
                ed.PromptStringOptions pso = new ed.PromptStringOptions("\n" + LocalResources.GetString("IDS_DEL_COMMAND_PROMPT"));
                pso.AllowSpaces = true;             //just for symmetrical purpose
                ed.PromptResult pr;
                while (true)
                {
                    pr = m_ed.GetString(pso);
                    //Exit from the command if cancelled by user of Returned nothing
                    if (pr.Status == ed.PromptStatus.OK)
                    {
                        //see if the user seeks to list the layers.
                        if (String.Compare(pr.StringResult, "?", StringComparison.Ordinal) == 0)
                        {
                            LayerToolsUtils.ListLayersToTextScreen();
                            continue;
                        }
                        //clicking Enter button
                        else if (String.Compare(pr.StringResult, "", StringComparison.Ordinal) == 0)
                        {
                            return ed.PromptStatus.None;
                        }
                        // A short read-only transaction, separate from the round transactions,
                        // used only to look up the name.
                        using (db.Transaction myT = m_tm.StartTransaction())
                        {

                            db.LayerTable layerTable =
                                myT.GetObject(m_db.LayerTableId,
                                              db.OpenMode.ForRead) as db.LayerTable;
                            //take all actual layers into account for validity
                            //not those w/ listing names like n0|n1|n2
                            foreach (db.ObjectId ltrId in layerTable)
                            {
                                db.LayerTableRecord ltr = myT.GetObject(ltrId,
                                                            db.OpenMode.ForRead) as db.LayerTableRecord;
                                // The match ignores case and skips names containing '|', so typing
                                // "walls" selects an existing "Walls" and hands back the table's
                                // own spelling, "Walls".
                                if (String.Compare(pr.StringResult, ltr.Name, StringComparison.OrdinalIgnoreCase) == 0 && 
                                                   ltr.Name.IndexOf('|') == -1)
                                {
                                    layers = ltr.Name;
                                    return ed.PromptStatus.OK;
                                }
                            }
                        }
                        // The name did not match any eligible layer; the message is shown and the
                        // loop asks again.
                        m_ed.WriteMessage("\n" + LocalResources.GetString("IDS_DEL_INVALID_LAYER_NAME"));
                    }
                    else
                        return pr.Status;

                }//end of while
            }
            catch
            {
                return ed.PromptStatus.Cancel;
            }
        }

        /// <summary>
        /// Asks for the merge destination, either by picking an entity (its layer becomes the
        /// target) or through the Name keyword. Anything that does not yield a name returns a
        /// non-OK status, which makes DoCommand abort.
        /// </summary>
        private ed.PromptStatus GetLayer(ref string mergeLayer, bool bDialogVersion)
        {
            db.LayerTableRecord ltr = new db.LayerTableRecord();            
            ed.PromptEntityOptions peo = new ed.PromptEntityOptions("");
            peo.AllowObjectOnLockedLayer = true;
            peo.AllowNone = true;
            try
            {
                // Offers the same two keywords as the source prompt, but no Undo.
                peo.SetMessageAndKeywords("\n" + LocalResources.GetString("IDS_MRG_2ND_PROMPT"), "Type-it Name");
                IEnumerator myEnumerator = peo.Keywords.GetEnumerator();
                m_layerUtil.hidePrompt(myEnumerator, "Type-it");
                ed.PromptEntityResult per = m_ed.GetEntity(peo);
                if (per.Status == ed.PromptStatus.Keyword)
                {
                    if (String.Compare(per.StringResult, "Name", StringComparison.Ordinal) == 0 ||
                        String.Compare(per.StringResult, "Type-it", StringComparison.Ordinal) == 0)
                    {
                        //now decide whether to get layer name by user-type-in/dialog
                        if (bDialogVersion == false)
                        {
                            if (GetLayer_cl(ref mergeLayer) != ed.PromptStatus.OK)
                            {
                                return ed.PromptStatus.Error;
                            }
                        }
                        else      //use the dialog
                        {
                            mergeLayer = GetLayer_dlg();
                            // Using the dialog for the destination also skips DoCommand's first
                            // confirmation block.
                            m_bUsePicker = true;
                        }
                        //Exit from the command if cancelled by user
                        if (String.Compare(mergeLayer, "", StringComparison.Ordinal) != 0)
                            return ed.PromptStatus.OK;
                        else
                            return ed.PromptStatus.Error;
                    }
                }
                else if (per.Status == ed.PromptStatus.OK)
                {
                    // The picked entity's layer name is used as it is; DoCommand then refuses it
                    // if it is one of the source layers.
                    using (db.Transaction myT = m_tm.StartTransaction())
                    {
                        db.Entity ent = (db.Entity)myT.GetObject(per.ObjectId,
                                                                 db.OpenMode.ForRead);
                        db.LayerTableRecord ltr1 = (db.LayerTableRecord)myT.GetObject(ent.LayerId,
                                                                                      db.OpenMode.ForRead);
                        mergeLayer = ltr1.Name;
                    }
                }
                // For a keyword other than Name or Type-it, the status is still Keyword, and the
                // caller treats that as an abort.
                return per.Status;
            }
            catch
            {
                return ed.PromptStatus.Error;
            }

        }//end of GetLayer()
        #endregion

        #region shared between delete/merge routines
        /// <summary>
        /// Checks one character against the twelve characters that this class escapes in layer-name
        /// filters, backquote included.
        /// </summary>
        private bool IsAutoCADWildCardCharacter(char ch)
        {
            List<char> wildCardChars = new List<char>
                                           { '#', '@', '.', '*', '%', '?', '~', '[', ']', '-', '`', ',' }; 

           for (int i = 0; i < wildCardChars.Count; i++)
            {
                if (wildCardChars[i] == ch)
                    return true;
            }

            return false;
        }

        /// <summary>
        /// Stops at the first wildcard character; a string without any returns false.
        /// </summary>
        private bool HasAutoCADWildcardCharacters(string str)
        {
            bool hasAutoCADWildCardChars = false;

            for (int i = 0; i < str.Length; i++)
            {
                char ch = str[i];
                hasAutoCADWildCardChars = IsAutoCADWildCardCharacter(ch);
                if (hasAutoCADWildCardChars == true)
                    break;
            }

            return hasAutoCADWildCardChars;
        }

        /// <summary>
        /// Puts a backquote before every wildcard character, so "A-1" becomes "A`-1" and the
        /// selection filter matches the literal name. The caller ignores the return value.
        /// </summary>
        private bool EscapeAutoCADWildcardCharacters(ref string str)
        {
            string escapedString = "";
           
            for (int i = 0; i < str.Length; i++)
            {
                // Check if the current characters is a wildcard character
                if(IsAutoCADWildCardCharacter(str[i]))
                {
                    // if so, escape it
					escapedString += "`";
				}                       

				// Copy the current character in the string
				escapedString += str[i];				
			}

			// Update the string if escaping has modified it
			if (escapedString.Length > 0)
			   str = escapedString;


			return (escapedString.Length > 0);
        }

        /// <summary>
        /// Builds an OR selection filter over the chosen layer names and selects every matching
        /// entity in the drawing. It then adds the matches found inside block definitions and their
        /// attributes. The result is appended to the ref lists, never cleared. It always returns
        /// true.
        /// </summary>
        private bool getEntitiesOnLayers(StringCollection layersSelected,
                                         ref StringCollection blkToBeRedefined,
                                         ref ArrayList changeEntIds)
        {            
            // Two extra slots hold the "<or" and "or>" markers; for layers A and B the filter is
            // [<or, A, B, or>], four entries.
            db.TypedValue[] vla = new db.TypedValue[layersSelected.Count + 2];
            vla[0] = new db.TypedValue((int)db.DxfCode.Operator, "<or");
            int n = 1;
            foreach (string layer in layersSelected)
            {
                string layerToAdd = layer;
                if(HasAutoCADWildcardCharacters(layerToAdd))
                {
                    EscapeAutoCADWildcardCharacters(ref layerToAdd);
                }

                vla[n] = new db.TypedValue((int)db.DxfCode.LayerName, layerToAdd);
                ++n;
            }

            vla[n] = new db.TypedValue((int)db.DxfCode.Operator, "or>");
            ed.SelectionFilter sf = new ed.SelectionFilter(vla);
            ed.PromptSelectionResult psr = m_ed.SelectAll(sf);
            // A status other than OK (for instance when nothing matches) adds nothing here; the
            // block scan below still runs.
            if (psr.Status == ed.PromptStatus.OK)
            {
                foreach (db.ObjectId id in psr.Value.GetObjectIds())
                    changeEntIds.Add(id);
            }

            foreach (string name in getEntitiesInBlocks(layersSelected, ref changeEntIds))
            {
                blkToBeRedefined.Add(name);
            }
            return true;
        }

        /// <summary>
        /// Uses its own transaction to scan every block definition from getBlockDefs. An entity on
        /// a chosen layer adds its id to the list and the block's name to the result (once per
        /// block). Attributes attached to each block reference are checked the same way.
        /// </summary>
        private StringCollection getEntitiesInBlocks(StringCollection layersSelected,
                                                         ref ArrayList changeEntIds)
        {
            using (db.Transaction t = m_tm.StartTransaction())
            {
                ArrayList blkDefs = m_layerUtil.getBlockDefs(t);
                StringCollection blkToBeRedefined = new StringCollection();
                if (blkDefs.Count > 0)
                {
                    foreach (db.BlockTableRecord blkDef in blkDefs)
                    {

                        foreach (db.ObjectId id in blkDef)
                        {
                            // Erased entities are opened as well (third argument), so ids of
                            // erased block members can still appear in the list.
                            db.Entity ent = (db.Entity)t.GetObject(id, db.OpenMode.ForRead, true);
                            db.LayerTableRecord ltr = (db.LayerTableRecord)t.GetObject(ent.LayerId, db.OpenMode.ForRead, false);
                            if (layersSelected.Contains(ltr.Name))
                            {
                                changeEntIds.Add(id);
                                if (blkToBeRedefined.Contains(blkDef.Name) == false)
                                    blkToBeRedefined.Add(blkDef.Name);
                            }
                        }
                        
                        //The above loop only takes into account attributes belonging to AttributeDefintions. 
                        //However if attributes have been appended to an existing block, then, these attributes will become the child of the BlockReference, 
                        //while the AttributeDefintions only contain a single constant attribute.
                        //This is why we also have to loop on the AttributeCollection to also catch all BlockReference attributes belonging to the current layer.
                        //Also, the AttributeCollection for AttributeDefintions will always be empty, hence the need for the above loop also
                        db.ObjectIdCollection bRefIds = blkDef.GetBlockReferenceIds(true, false);

                        foreach (db.ObjectId id in bRefIds)
                        {
                            // Each reference is opened for write, even on a locked layer, so it
                            // can be marked modified when one of its attributes is on a chosen
                            // layer.
                            db.Entity theEntity = (db.Entity)t.GetObject(id, db.OpenMode.ForWrite, true, true);
                            db.BlockReference bref = (db.BlockReference)theEntity;

                            foreach (db.ObjectId aid in bref.AttributeCollection)
                            {
                                if (aid.IsErased == false)
                                {
                                    db.Entity ent = (db.Entity)t.GetObject(aid, db.OpenMode.ForRead, true);
                                    db.LayerTableRecord ltr = (db.LayerTableRecord)t.GetObject(ent.LayerId, db.OpenMode.ForRead, false);
                                    if (layersSelected.Contains(ltr.Name))
                                    {
                                        changeEntIds.Add(aid);

                                        // Reassigning the reference's own layer changes nothing,
                                        // but it marks the reference modified because its
                                        // attribute is affected.
                                        theEntity.LayerId = theEntity.LayerId;
                                    }
                                }
                            }
                        }
                    }
                }

                return blkToBeRedefined;
            }

        }

        /// <summary>
        /// Returns the ids of the viewports whose own layer is a chosen layer, read from the second
        /// element of the helper's result inside a short read-only transaction. The viewport count
        /// comes back through vpToBeChanged.
        /// </summary>
        private ArrayList delViewportRef(StringCollection layersSelected, ref int vpToBeChanged)
        {
            using (db.Transaction t = m_tm.StartTransaction())
            {
                ArrayList vpList = (ArrayList)(m_layerUtil.getBlockDef_ViewportList(t, layersSelected, ref vpToBeChanged)[1]);
                int i = 0;
                ArrayList vpRefed = new ArrayList();

                if (vpList.Count > 0)
                {
                    foreach (db.ObjectId id in vpList)
                    {
                        db.Viewport vp = (db.Viewport)t.GetObject(id, db.OpenMode.ForRead, true);
                        db.ObjectId vpLayerId = vp.LayerId;
                        db.LayerTableRecord ltr = (db.LayerTableRecord)t.GetObject(vpLayerId, db.OpenMode.ForRead,
                                                                                   false);
                        //make sure this viewport is referencing one of those layers targeted for deletion
                        if (layersSelected.Contains(ltr.Name))
                        {
                            ++i;
                            vpRefed.Add(id);
                        }
                    }
                }
                return vpRefed;
            }
        }

        /// <summary>
        /// Called once per round with that round's ids. For a delete it erases each live entity
        /// that is still on a chosen layer; for a merge it highlights it. A delete then asks for a
        /// pending regen of the chosen layers.
        /// </summary>
        private void delOrHighlightEnt(ArrayList changeEntIds,
                                       StringCollection layersSelected,
                                       db.Transaction t)
        {
            foreach (db.ObjectId id in changeEntIds)
            {
                //check not to process an entity again which was the result from previous processing 
                //such as getEntitiesOnLayers
                //e.g. an entity on a block got erased resulting in erasure of block 'Direction' which was on its own layer
                //when we call getEntitiesOnLayer for 'Direction' it will be definitely returned in the form of erased object
                if (id.IsErased == false)
                {
                    // An entity whose layer is no longer a chosen one is left alone; this lookup
                    // is repeated for every id.
                    db.Entity ent = (db.Entity)t.GetObject(id, db.OpenMode.ForWrite, true);
                    db.LayerTableRecord ltr = (db.LayerTableRecord)t.GetObject(ent.LayerId, db.OpenMode.ForRead, false);
                    if (layersSelected.Contains(ltr.Name))
                    {
                        if (m_command == LayerCommand.LAYDEL)
                        {
                            ent.Erase();
                            ent.RecordGraphicsModified(true);
                        }
                        else if (m_command == LayerCommand.LAYMRG)
                        {
                            // The same-value layer assignment and the graphics flush make the
                            // transaction manager update the entity before it is opened again and
                            // highlighted.
                            ent.LayerId = ent.LayerId;
                            //A highlighted entity cannot be erased. 
                            //Thus forcing a database update and obtain a clean version of the entity
                            ent = null;
                            m_tm.QueueForGraphicsFlush();
                            //Now get the clean entity again
                            ent = (db.Entity)t.GetObject(id, db.OpenMode.ForWrite, true);
                            ent.Highlight();
                        }
                    }
                }
            }

            if (m_command == LayerCommand.LAYDEL)
            {
                //This function must be applied whenever layers are erased. If not, the Regen Command must be performed after the deletion operation.
                db.LayerTable lt = (db.LayerTable)t.GetObject(m_db.LayerTableId, db.OpenMode.ForRead);
                // Layer ids are looked up by name in the layer table, in the same order as
                // layersSelected.
                db.ObjectId[] layerIds = new db.ObjectId[layersSelected.Count];
                for (int i = 0; i < layersSelected.Count; i++)
                {
                    layerIds[i] = lt[layersSelected[i]];
                }
                Internal.CoreLayerUtilities.RegenLayers( layerIds, Internal.CoreLayerUtilities.RegenPending, 1);
            }
        }

        /// <summary>
        /// Aborts and disposes every open round transaction, innermost first, then drops both the
        /// stack and the selection list.
        /// </summary>
        private void abortCurrentTransactions()
        {
            while (m_transStack.Count > 0)
            {
                db.Transaction t = (db.Transaction)m_transStack.Pop();
                t.Abort();
                t.Dispose();
            }
            m_transStack = null;
            m_layersSelected = null;
        }

        /// <summary>
        /// Resolves a layer name through the layer table and applies the checks of the ObjectId
        /// overload; a null name is rejected at once.
        /// </summary>
        private bool addLayer(string layerName, bool displaySlectedLayersPrompt, db.Transaction t)
        {
            if (layerName == null)
                return false;

            db.LayerTable layerTable =
                                t.GetObject(m_db.LayerTableId,
                                              db.OpenMode.ForRead) as db.LayerTable;
            return addLayer(layerTable[layerName], displaySlectedLayersPrompt, t);
        }

        /// <summary>
        /// Uses the layer of the picked entity; a null id returns false without opening anything.
        /// </summary>
        private bool addEntityLayer(db.ObjectId entId, db.Transaction t)
        {
            if (entId == db.ObjectId.Null)
                return false;
            db.Entity ent = (db.Entity)t.GetObject(entId,
                                                 db.OpenMode.ForRead);

            return addLayer(ent.LayerId, true, t);
        }

        /// <summary>
        /// Accepts a layer only if it is unlocked, not the current layer (CLAYER), not "0", not
        /// "0-RefEdit0", not hidden, and not already chosen. Every rejection except a duplicate
        /// prints a reason. The return value is true only when a new name was appended.
        /// </summary>
        private bool addLayer(db.ObjectId layerId, bool displaySlectedLayersPrompt, db.Transaction t)
        {
            if (layerId == db.ObjectId.Null)
                return false;

            bool bValidAdd = false;
            db.LayerTableRecord ltr = (db.LayerTableRecord)t.GetObject(layerId,
                                                                       db.OpenMode.ForRead, true);
            bool bLocked = ltr.IsLocked;
            string layerName = ltr.Name;
            if (bLocked == false)
            {
                // The current layer is compared with the case-sensitive form of its name, as
                // stored in CLAYER.
                if (String.Compare(AcCmApp.GetSystemVariable("CLAYER").ToString(), layerName, StringComparison.Ordinal) == 0)
                {
                    if (m_command == LayerCommand.LAYDEL)
                        m_ed.WriteMessage("\n" + LocalResources.GetString("IDS_DEL_CANOT_CURRENT"));
                    else if (m_command == LayerCommand.LAYMRG)
                        m_ed.WriteMessage("\n" + LocalResources.GetString("IDS_MRG_CANOT_CURRENT"));
                }
                else if (String.Compare(layerName, "0", StringComparison.Ordinal) == 0)
                {
                    if (m_command == LayerCommand.LAYDEL)
                        m_ed.WriteMessage("\n" + LocalResources.GetString("IDS_DEL_CANOT_0"));
                    else if (m_command == LayerCommand.LAYMRG)
                        m_ed.WriteMessage("\n" + LocalResources.GetString("IDS_MRG_CANOT_0"));
                }
                //add the special case for '0-RefEdit0 but THERE is little way of creating/naming such a special layer otherwise
                else if (String.Compare(layerName, "0-RefEdit0", StringComparison.Ordinal) == 0)
                {
                    if (m_command == LayerCommand.LAYDEL)
                        m_ed.WriteMessage("\n" + LocalResources.GetString("IDS_DEL_CANOT_REFEDIT"));
                    else if (m_command == LayerCommand.LAYMRG)
                        m_ed.WriteMessage("\n" + LocalResources.GetString("IDS_MRG_CANOT_REFEDIT"));
                }
                else if (ltr.IsHidden)
                {
                    if (m_command == LayerCommand.LAYDEL)
                        m_ed.WriteMessage("\n" + LocalResources.GetString("IDS_DEL_CANOT_HIDDEN"));
                    else if (m_command == LayerCommand.LAYMRG)
                        m_ed.WriteMessage("\n" + LocalResources.GetString("IDS_MRG_CANOT_HIDDEN"));
                }
                else
                {
                    // Both branches append only a name that is not yet present; a duplicate
                    // returns false without any message.
                    if (m_layersSelected.Count == 0)
                    {
                        m_layersSelected.Add(layerName);
                        bValidAdd = true;
                    }
                    else
                    {
                        if (m_layersSelected.Contains(layerName) == false)
                        {
                            m_layersSelected.Add(layerName);
                            bValidAdd = true;
                        }
                    }                    
                }
            }
            else
            {
                if (m_command == LayerCommand.LAYDEL)
                    m_ed.WriteMessage("\n" + LocalResources.GetString("IDS_DEL_LOCKED"), layerName);
                else if (m_command == LayerCommand.LAYMRG)
                    m_ed.WriteMessage("\n" + LocalResources.GetString("IDS_MRG_LOCKED"), layerName);
            }
            // The running list is printed whether or not this layer was accepted.
            if (displaySlectedLayersPrompt == true)
                displaySelectedLayersPrompt();
            return bValidAdd;
        }

        //display list of layers selected so far for deletion
        private void displaySelectedLayersPrompt()
        {

            if (m_layersSelected.Count == 0)
                return;
            else if (m_layersSelected.Count == 1)
            {
                m_ed.WriteMessage("\n" + LocalResources.GetString("IDS_DEL_LAYER_SELECTED"), m_layersSelected[0]);
                return;
            }

            string listOfLayers = "";
            foreach (string str in m_layersSelected)
            {
                if (String.Compare(listOfLayers, "", StringComparison.Ordinal) == 0)
                    listOfLayers += str;
                else
                    listOfLayers += ("," + str);
            }
            m_ed.WriteMessage("\n" + LocalResources.GetString("IDS_DEL_LAYER_SELECTED"), listOfLayers);
        }

        /// <summary>
        /// Returns true at the first layer that could be offered in the dialog: one whose name has
        /// no '|', which is not "0" or the current layer, and which is unlocked. Hidden layers are
        /// not checked here.
        /// </summary>
        private bool anyValidLayersToList()
        {
            using (db.Transaction myT = m_tm.StartTransaction())
            {
                db.LayerTable layerTable =
                         myT.GetObject(m_db.LayerTableId,
                                          db.OpenMode.ForRead) as db.LayerTable;

                foreach (db.ObjectId ltrId in layerTable)
                {
                    db.LayerTableRecord ltr =
                        myT.GetObject(ltrId,
                                      db.OpenMode.ForRead) as db.LayerTableRecord;
                    //do not add a name like "n0|n1|n2"
                    if (ltr.Name.IndexOf('|') == -1)
                    {
                        // CLAYER is read again for each layer that passes the '|' test, and
                        // compared case-sensitively.
                        string currentLayerName = AcCmApp.GetSystemVariable("CLAYER").ToString();
                        if (String.Compare(ltr.Name, "0", StringComparison.Ordinal) != 0 &&
                            String.Compare(ltr.Name, currentLayerName, StringComparison.Ordinal) != 0 &&
                            ltr.IsLocked == false)
                        {
                            return true;
                        }
                    }
                }
                return false;
            }
        }
        #endregion
    }
}
