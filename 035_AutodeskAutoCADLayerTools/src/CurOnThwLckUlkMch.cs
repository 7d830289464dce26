/*
 * Implements four layer commands on the active drawing. They move selected entities onto the
 * current layer, turn on or thaw every layer, lock or unlock the layer of one picked entity, and
 * move selected entities onto a layer chosen by picking, by typing or from a dialog. The
 * constructor binds the command kind, the editor and the regen settings. Each public entry point
 * then prompts, opens its own transaction and writes a localized result message. Layers whose
 * state changes are gathered in a shared list, which is handed to the core regen routine and then
 * cleared; the match path passes its selection and chosen name to a private helper that reassigns
 * the entities.
 */
namespace Autodesk.AutoCAD.LayerTools;

using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using System;
using System.Collections;
using System.Collections.Specialized;

public class CurOnThwLckUlkMch
{
    /// <summary>
    /// Selection from the last CURSelecEntity prompt; it is set to null on None, Cancel or Error,
    /// but a keyword result leaves the previous value in place.
    /// </summary>
    SelectionSet m_sset;
    Editor m_ed;
    /// <summary>
    /// regenPending is read once from the core layer utilities at construction and regenRequired is
    /// fixed at 1; both are passed unchanged to every RegenLayers call.
    /// </summary>
    int m_regenPending, m_regenRequired;
    /// <summary>
    /// ObjectIds of layers whose on, frozen or locked state was changed, gathered for the regen
    /// call and cleared after it.
    /// </summary>
    ArrayList m_modifiedLayers = new System.Collections.ArrayList();
    /// <summary>
    /// Chooses the branch taken in ON_THWEntity and LCK_ULKEntity; a value matching neither branch
    /// changes no layers there.
    /// </summary>
    LayerCommand m_command;
    ObjectId m_ObjId;
    /// <summary>
    /// Only ever cleared, when the first match selection is cancelled.
    /// </summary>
    ArrayList m_arrLayerOffList = new System.Collections.ArrayList();
    LayerToolsUtils util;

    //-------------------------------------------------------------------------------------------
    public CurOnThwLckUlkMch(LayerCommand command)
    {
        m_command = command;
        // The editor is captured once here, while the database and CLAYER are read again inside
        // each method when it runs.
        m_ed = ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor;
        m_regenPending = Internal.CoreLayerUtilities.RegenPending;
        m_regenRequired = 1;
        util = new LayerToolsUtils(command);
    }

    //-------------------------------------------------------------------------------------------
    public bool CURSelecEntity()
    {
        PromptSelectionOptions promptSelectionOpts = new PromptSelectionOptions();
        promptSelectionOpts.MessageForAdding = "\n" + LocalResources.GetString("IDS_CUR_MAIN_PROMPT");
        // Together these options keep picks to objects in the current space that are not on locked
        // layers, and leave out paper-space viewports.
        promptSelectionOpts.RejectObjectsFromNonCurrentSpace = true;
        promptSelectionOpts.RejectObjectsOnLockedLayers = true;
        promptSelectionOpts.RejectPaperspaceViewport = true;
        PromptSelectionResult promptSelectionRes = null;
        try
        {
            promptSelectionRes = m_ed.GetSelection(promptSelectionOpts);
        }
        catch
        {
            m_ed.WriteMessage("\n" + LocalResources.GetString("IDS_LAYERTOOLS_NOTHING_SELECTED"));
        }
        if (promptSelectionRes.Status == PromptStatus.OK)
        {
            m_sset = promptSelectionRes.Value;
            // CLAYER is read once before the loop, so every entity gets the same layer name, which
            // the messages also report.
            string layerActiv = ApplicationServices.Core.Application.GetSystemVariable("CLAYER").ToString();
            ObjectId[] idArray;
            idArray = m_sset.GetObjectIds();
            TransactionManager Txm = ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database.TransactionManager;
            using (Transaction tr = Txm.StartTransaction())
            {
                try
                {
                    int iBlock;
                    iBlock = 0;
                    foreach (ObjectId id in idArray)
                    {
                        Entity ent;
                        // Opened read-only through the transaction manager with openErased true,
                        // and upgraded only when it will actually change.
                        ent = (Entity)Txm.GetObject(id, OpenMode.ForRead, true);
                        // The layer record is opened for write although only IsHidden is read from
                        // it.
                        var layerRec = (LayerTableRecord)tr.GetObject(ent.LayerId, OpenMode.ForWrite, false);
                        // Entities on hidden layers keep their layer and are counted in iBlock
                        // instead.
                        if (!layerRec.IsHidden)                            
                        {
                            ent.UpgradeOpen();
                            ent.Layer = layerActiv;
                        }
                        else
                        {
                            iBlock = iBlock + 1;
                        }
                    }
                    // The commit comes before any message, so the reported counts describe changes
                    // already kept.
                    tr.Commit();
                    if (iBlock > 0)
                    {
                        m_ed.WriteMessage("\n" + LocalResources.GetString("IDS_CUR_HIDDEN_REMOVED"), iBlock);
                    }
                    // Counts subtract skipped entities: with 5 selected and 2 on hidden layers,
                    // the first message reports 2 removed and the plural message reports 3 moved.
                    // Exactly one moved uses the singular form, and zero moved prints nothing
                    // more.
                    if ((m_sset.Count - iBlock) > 1)
                    {
                        m_ed.WriteMessage("\n" + LocalResources.GetString("IDS_CUR_LAST_PROMPT1"), m_sset.Count - iBlock, layerActiv);
                    }
                    else if ((m_sset.Count - iBlock) == 1)
                    {
                        m_ed.WriteMessage("\n" + LocalResources.GetString("IDS_CUR_LAST_PROMPT2"), layerActiv);
                    }
                }
                catch
                {
                    // An exception here leaves the transaction uncommitted when it is disposed, so
                    // no reassignment is kept.
                    m_ed.WriteMessage("\n" + LocalResources.GetString("IDS_LAYERTOOLS_ERROR_IN_COMMAND"));
                }
            }
            // True is returned whenever the selection succeeded, even if the transaction failed.
            return true;
        }
        else if (promptSelectionRes.Status == PromptStatus.None)
        {
            m_sset = null;
            return false;
        }
        else if (promptSelectionRes.Status == PromptStatus.Cancel)
        {
            m_sset = null;
            return false;
        }
        else if (promptSelectionRes.Status == PromptStatus.Keyword)
        {
            // A keyword ends the command with false but keeps the earlier selection in m_sset.
            return false;
        }
        else if (promptSelectionRes.Status == PromptStatus.Error)
        {
            m_sset = null;
            return false;
        }
        return false;
    }

    //------------------------------------------------------------------------
    public bool ON_THWEntity()
    {
        Editor edAOn = ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor;
        Database dbAOn = ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database;
        using (Transaction tr = dbAOn.TransactionManager.StartTransaction())
        {
            try
            {
                LayerTable layerTable;
                layerTable = (LayerTable)tr.GetObject(dbAOn.LayerTableId, OpenMode.ForRead, false);
                // LAYON turns on every layer in the table, including layers already on; only those
                // that were off are recorded for regen.
                if (m_command == LayerCommand.LAYON)
                {
                    foreach (ObjectId layRecId in layerTable)
                    {
                        var layerRec = (LayerTableRecord)tr.GetObject(layRecId, OpenMode.ForWrite, false);
                        if (layerRec.IsOff == true)
                        {
                            m_modifiedLayers.Add(layRecId);
                        }
                        layerRec.IsOff = false;
                        // Frozen layers are turned on but stay invisible, so each one is named in
                        // a warning.
                        if (layerRec.IsFrozen == true)
                        {
                            m_ed.WriteMessage("\n" + LocalResources.GetString("IDS_OFF_WILLNOTDISPLAY"), layerRec.Name);
                        }
                    }
                    edAOn.WriteMessage("\n" + LocalResources.GetString("IDS_ON_ALL_TURNED_ON"));
                }
                else if (m_command == LayerCommand.LAYTHW)
                {
                    foreach (ObjectId layRecId in layerTable)
                    {
                        var layerRec = (LayerTableRecord)tr.GetObject(layRecId, OpenMode.ForWrite, false);
                        // LAYTHW leaves the current layer alone, comparing names ordinally, and
                        // CLAYER is read again for each record. For example, with CLAYER "0",
                        // layer "0" is not touched.
                        if ((string.Compare(ApplicationServices.Core.Application.GetSystemVariable("CLAYER").ToString(), layerRec.Name, StringComparison.Ordinal) != 0))
                        {
                            if (layerRec.IsFrozen == true)
                            {
                                m_modifiedLayers.Add(layRecId);
                            }
                            layerRec.IsFrozen = false;
                        }
                    }
                    edAOn.WriteMessage("\n" + LocalResources.GetString("IDS_THW_ALL_THAWED"));
                }
                // Regen is requested only when something changed, and before the commit; the list
                // is cleared either way.
                if (m_modifiedLayers.Count > 0)
                {
                    Internal.CoreLayerUtilities.RegenLayers((ObjectId[])m_modifiedLayers.ToArray(typeof(ObjectId)), m_regenPending, m_regenRequired);
                }
                m_modifiedLayers.Clear();
                tr.Commit();
                return true;
            }
            catch
            {
                // On any exception the transaction is disposed without a commit, so this call's
                // layer changes are discarded.
                edAOn.WriteMessage("\n" + LocalResources.GetString("IDS_LAYERTOOLS_ERROR_IN_COMMAND"));
                return false;
            }
        }
    }

    //------------------------------------------------------------------------
    public bool LCK_ULKEntity()
    {
        PromptEntityResult per = null;
        string promptString;
        if (m_command == LayerCommand.LAYLCK)
        {
            promptString = "\n" + LocalResources.GetString("IDS_LCK_PROMPT");
        }
        else
        {
            promptString = "\n" + LocalResources.GetString("IDS_ULK_PROMPT");
        }
        PromptEntityOptions peo = new PromptEntityOptions(promptString);
        // Picks on locked layers are allowed, because unlocking needs an entity on a locked layer.
        // AllowNone lets Enter return None instead of an error.
        peo.AllowObjectOnLockedLayer = true;
        peo.AllowNone = true;
        // Repeats after an exception or an empty pick. An OK pick ends with true, and any other
        // status breaks out with false.
        while (true)
        {
            try
            {
                per = m_ed.GetEntity(peo);
            }
            catch
            {
                m_ed.WriteMessage("\n" + LocalResources.GetString("IDS_LAYERTOOLS_NOTHING_SELECTED"));
                continue;
            }
            if (per.Status == PromptStatus.OK)
            {
                m_ObjId = per.ObjectId;
                Database Db = ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database;
                TransactionManager Txm = Db.TransactionManager;
                using (Transaction tr = Txm.StartTransaction())
                {
                    // Opened read-only through the manager with openErased true; only its layer
                    // name is used.
                    Entity layerEnt = (Entity)Txm.GetObject(m_ObjId, OpenMode.ForRead, true);
                    LayerTable layerTable = (LayerTable)tr.GetObject(Db.LayerTableId, OpenMode.ForRead, false);
                    // Finds the layer by walking every record and ordinally comparing its name
                    // with the entity's Layer string, opening each record for write.
                    foreach (ObjectId layRecId in layerTable)
                    {
                        var layerRec = (LayerTableRecord)tr.GetObject(layRecId, OpenMode.ForWrite, false);
                        if (string.Compare(layerEnt.Layer, layerRec.Name, StringComparison.Ordinal) == 0)
                        {
                            if (m_command == LayerCommand.LAYLCK)
                            {
                                // A layer already in the wanted state is only reported; nothing is
                                // recorded, so no regen follows.
                                if (layerRec.IsLocked == true)
                                {
                                    m_ed.WriteMessage("\n" + LocalResources.GetString("IDS_LCK_ALREADY_LOCKED"), layerRec.Name);
                                }
                                else
                                {
                                    m_modifiedLayers.Add(layRecId);
                                    layerRec.IsLocked = true;
                                    m_ed.WriteMessage("\n" + LocalResources.GetString("IDS_LCK_RETURN_PROMPT"), layerRec.Name);
                                }
                            }
                            else if (m_command == LayerCommand.LAYULK)
                            {
                                if (layerRec.IsLocked == false)
                                {
                                    m_ed.WriteMessage("\n" + LocalResources.GetString("IDS_ULK_ALREADY_UNLOCKED"), layerRec.Name);
                                }
                                else
                                {
                                    m_modifiedLayers.Add(layRecId);
                                    layerRec.IsLocked = false;
                                    m_ed.WriteMessage("\n" + LocalResources.GetString("IDS_ULK_RETURN_PROMPT"), layerRec.Name);

                                }
                            }
                        }
                    }
                    // Regen and clearing here happen only when a lock change was recorded.
                    if (m_modifiedLayers.Count > 0)
                    {
                        Internal.CoreLayerUtilities.RegenLayers((ObjectId[])m_modifiedLayers.ToArray(typeof(ObjectId)), m_regenPending, m_regenRequired);
                        m_modifiedLayers.Clear();
                    }
                    tr.Commit();
                }
                return true;
            }
            else if (per.Status == PromptStatus.None)
            {
                m_ed.WriteMessage("\n" + LocalResources.GetString("IDS_LAYERTOOLS_NOTHING_SELECTED"));
            }
            else
            {
                break;
            }
        }
        return false;
    }

    //------------------------------------------------------------------------
    public bool MCH_SelectEntity(bool bDialogVersion)
    {
        // Works in two stages: first the objects to change, then the destination layer.
        m_ed.WriteMessage("\n" + LocalResources.GetString("IDS_MCH_MESSAGE"));
        PromptSelectionOptions promptSelectionOpts = new PromptSelectionOptions();
        promptSelectionOpts.RejectObjectsOnLockedLayers = true;
        promptSelectionOpts.RejectObjectsFromNonCurrentSpace = true;
        promptSelectionOpts.RejectPaperspaceViewport = true;
        PromptSelectionResult promptSelectionRes = null;
        try
        {
            promptSelectionRes = m_ed.GetSelection((promptSelectionOpts));
        }
        catch
        {
            m_ed.WriteMessage("\n" + LocalResources.GetString("IDS_LAYERTOOLS_NOTHING_SELECTED"));
        }
        if (promptSelectionRes.Status == PromptStatus.OK)
        {
            ObjectId[] idArray;
            idArray = promptSelectionRes.Value.GetObjectIds();
            TransactionManager Txm = ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database.TransactionManager;
            PromptEntityResult per = null;
            string promptString = "\n" + string.Format(LocalResources.GetString("IDS_MCH_PROMPT"));
            // "Type-it Name" is the keyword list; its enumerator and the word "Type-it" are handed
            // to the utility's hidePrompt before prompting.
            PromptEntityOptions peo = new PromptEntityOptions(promptString, "Type-it Name");
            peo.AllowNone = true;
            peo.AllowObjectOnLockedLayer = true;
            IEnumerator ienum = peo.Keywords.GetEnumerator();
            util.hidePrompt(ienum, "Type-it");
            // The loop returns false after an exception and re-prompts after a hidden-layer pick.
            // After an empty pick it re-prompts unless the user accepts the current layer.
            // Keywords always return, and any other status returns false.
            while (true)
            {
                try
                {
                    per = m_ed.GetEntity(peo);
                }
                catch
                {
                    m_ed.WriteMessage("\n" + LocalResources.GetString("IDS_LAYERTOOLS_NOTHING_SELECTED"));
                    return false;
                }
                if (per.Status == PromptStatus.OK)
                {
                    ObjectId firstId;
                    bool bHidden;
                    firstId = per.ObjectId;
                    bHidden = false;
                    using (Transaction tr = Txm.StartTransaction())
                    {
                        try
                        {
                            Entity entFirst;
                            // Both the destination entity and its layer are only read here.
                            entFirst = (Entity)tr.GetObject(firstId, OpenMode.ForRead);
                            LayerTableRecord layerRec;
                            layerRec = (LayerTableRecord)tr.GetObject(entFirst.LayerId, OpenMode.ForRead);
                            // Picking an entity on a hidden layer reports it and sets bHidden, so
                            // the loop asks again.
                            if (layerRec.IsHidden == true)
                            {
                                m_ed.WriteMessage("\n" + LocalResources.GetString("IDS_LAYERTOOLS_HIDDEN_SELECTED"));
                                bHidden = true;
                            }
                            else
                            {
                                string layerEntName;
                                layerEntName = entFirst.Layer;
                                // mchLayer opens its own transaction while this one is still open.
                                mchLayer(idArray, layerEntName);
                            }
                        }
                        catch
                        {
                            m_ed.WriteMessage("\n" + LocalResources.GetString("IDS_LAYERTOOLS_ERROR_IN_COMMAND"));
                        }
                        // Committed even after a caught exception, since this transaction only
                        // read objects.
                        tr.Commit();
                    }
                    if (bHidden)
                    {
                        continue;
                    }
                    // Returns true after a non-hidden pick, whether or not the reassignment
                    // succeeded.
                    return true;
                }
                else if (per.Status == PromptStatus.None)
                {
                    m_ed.WriteMessage("\n" + LocalResources.GetString("IDS_LAYERTOOLS_NOTHING_SELECTED"));
                    string messageCur;
                    messageCur = "\n" + string.Format(LocalResources.GetString("IDS_MCH_USE_CURRENT_RES"));
                    // If getUserResponse returns true, the selection goes to the current layer;
                    // otherwise the loop prompts for an entity again.
                    if (util.getUserResponse(messageCur, 1))
                    {
                        string layerName;
                        layerName = ApplicationServices.Core.Application.GetSystemVariable("CLAYER").ToString();
                        mchLayer(idArray, layerName);
                        return true;
                    }
                }
                else if (per.Status == PromptStatus.Keyword)
                {
                    // Both keyword names take the same path. The command line is used when
                    // bDialogVersion is false or GetCommandVersion is at most 1; otherwise the
                    // dialog's first returned name is used, and an empty collection ends with
                    // false.
                    if ((string.Compare(per.StringResult, "Name", StringComparison.Ordinal) == 0) || (string.Compare(per.StringResult, "Type-it", StringComparison.Ordinal) == 0))
                    {
                        string layerName = null;
                        if (!bDialogVersion || m_ed.GetCommandVersion() <= 1)
                        {
                            layerName = mchCmdLine();
                        }
                        else
                        {
                            StringCollection coll;
                            coll = util.mch_delDialog();
                            if (coll.Count > 0)
                            {
                                layerName = coll[0];
                            }
                            else
                            {
                                return false;
                            }
                        }
                        // An empty or null name means the user made no choice, so no entity
                        // changes and false is returned.
                        if (!string.IsNullOrEmpty(layerName))
                        {
                            mchLayer(idArray, layerName);
                            return true;
                        }
                        else
                        {
                            return false;
                        }
                    }
                    // Any other keyword returns true without touching the entities.
                    return true;
                }
                else
                {
                    return false;
                }
            }
        }
        else if (promptSelectionRes.Status == PromptStatus.Cancel)
        {
            // Cancel clears the off-list; None or Error at this stage just return false.
            m_arrLayerOffList.Clear();
            return false;
        }
        return false;
    }

    //--------------------------------------------------------------------------------
    private void mchLayer(ObjectId[] ObjIds, string layName)
    {
        using (Transaction tr = ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction())
        {
            try
            {
                int iBlock;
                iBlock = 0;
                // Every id is opened for write and reassigned, with no hidden-layer check like the
                // one in CURSelecEntity.
                foreach (ObjectId id in ObjIds)
                {
                    Entity ent = (Entity)tr.GetObject(id, OpenMode.ForWrite);
                    ent.Layer = layName;
                    // iBlock counts each reassigned entity, so after a full loop it equals
                    // ObjIds.Length.
                    iBlock = iBlock + 1;
                }
                tr.Commit();
                string layerActiv;
                layerActiv = ApplicationServices.Core.Application.GetSystemVariable("CLAYER").ToString();
                string resultMessage = "\n";
                // For example, 3 entities moved to "Walls" give the plural message with 3 and
                // "Walls". The current-layer suffix is appended only when the name equals CLAYER
                // exactly, with case-sensitive ordinal comparison.
                if (iBlock == 1)
                {
                    resultMessage = resultMessage + string.Format(LocalResources.GetString("IDS_MCH_RESULT_ONE"), layName);
                }
                else
                {
                    resultMessage = resultMessage + string.Format(LocalResources.GetString("IDS_MCH_RESULT"), iBlock, layName);
                }
                if (string.Compare(layName, layerActiv, StringComparison.Ordinal) == 0)
                {
                    resultMessage = resultMessage + " " + LocalResources.GetString("IDS_MCH_RESULT_CURRENT");
                }
                m_ed.WriteMessage(resultMessage);
            }
            catch
            {
                // An exception leaves the transaction uncommitted, so none of the reassignments
                // remain.
                m_ed.WriteMessage("\n" + LocalResources.GetString("IDS_LAYERTOOLS_ERROR_IN_COMMAND"));
            }
        }
    }

    //---------------------------------------------------------------
    private string mchCmdLine()
    {
        PromptStringOptions pso = new PromptStringOptions("\n" + LocalResources.GetString("IDS_MCH_DES_LAYER"));
        pso.AllowSpaces = true;
        try
        {
            PromptResult pr;
            LayerTableRecord layerRec;
            // This new, unattached record checks the typed name, because setting Name throws for
            // an invalid one and the user is asked again. The same record is later added to the
            // table if creation is confirmed.
            layerRec = new LayerTableRecord();
            while (true)
            {
                pr = m_ed.GetString(pso);
                // Empty input returns "" at once, which the caller treats as no choice.
                if (string.Compare(pr.StringResult, "", StringComparison.Ordinal) == 0)
                {
                    return "";
                }
                try
                {
                    layerRec.Name = pr.StringResult;
                    break;
                }
                catch (Exception)
                {
                    m_ed.WriteMessage(LocalResources.GetString("IDS_COPYTOLAYER_INVALIDCHARS"));
                }
            }
            Database Db = ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database;
            using (Transaction tr = Db.TransactionManager.StartTransaction())
            {
                LayerTable layerTable = (LayerTable)tr.GetObject(Db.LayerTableId, OpenMode.ForWrite, false);
                // An existing layer's name is returned as typed; the table was opened for write
                // but nothing is changed on this path.
                if (layerTable.Has(pr.StringResult) == true)
                {
                    tr.Commit();
                    return pr.StringResult;
                }
                else
                {
                    string messageCur = "\n" + string.Format(LocalResources.GetString("IDS_MCH_LAYER_DNEXISTS"));
                    // For a missing name, getUserResponse decides whether the validated record is
                    // added as a new layer; declining returns "" and creates nothing.
                    if (util.getUserResponse(messageCur, 1))
                    {
                        ((tr.GetObject(Db.LayerTableId, OpenMode.ForWrite)) as LayerTable).Add(layerRec);
                        // Registering the new record with the transaction makes the commit keep
                        // it.
                        tr.AddNewlyCreatedDBObject(layerRec, true);
                        tr.Commit();
                        return pr.StringResult;
                    }
                    else
                    {
                        tr.Commit();
                        return "";
                    }
                }
            }
        }
        catch
        {
            // Any other failure also yields "", so the caller leaves the entities unchanged.
            return "";
        }
    }
}
