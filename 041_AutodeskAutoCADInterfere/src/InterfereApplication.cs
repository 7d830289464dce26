/*
 * Runs an interference check between drawing entities. The user picks one or two selection sets,
 * each usable entity is compared against the others pair by pair, and every interference object
 * that a compare returns is posted to the database and stored under its index. InterfereCommand
 * drives the run: it loads the saved settings, selects, creates the objects inside one
 * transaction, and recolors them through visual style sets. It then reports on the command line or
 * opens a modal form that calls back into IdentifyInterference, UnHighlightCurrentSet and
 * ZoomToAllInterferingObjectExtents. Entities nested in block references are copied into the
 * drawing and tracked so that rollover highlighting maps back to what the user picked. Dispose
 * must run after the command to restore styles and the viewport and to erase the created objects.
 */
using System;
using System.Linq;
using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.ApplicationServices.Core;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.GraphicsInterface;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Internal;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.Windows;
using Viewport = Autodesk.AutoCAD.DatabaseServices.Viewport;

namespace Autodesk.AutoCAD.Interfere
{
    /// <summary>
    /// Holds the state of one interference run, which InterfereCommand fills and Dispose undoes.
    /// The form and the settings form receive this instance and read or change its properties while
    /// their modal dialogs are open.
    /// </summary>
    class InterfereApplication : System.IDisposable
    {
        /// <summary>
        /// Maps the id of each nested copy this code added to the drawing to the id it came from.
        /// For exploded copies that is the block reference; for Nested picks it is the picked
        /// nested entity. Dispose erases every key.
        /// </summary>
        private Dictionary<ObjectId, ObjectId> nestedIds = null;
        /// <summary>
        /// Maps each added copy to the object the user sees on screen. For exploded copies that is
        /// the block reference; for Nested picks it is the outermost container.
        /// ed_RolloverHighlightFilter reads it so that hovering a copy highlights that object
        /// instead.
        /// </summary>
        private Dictionary<ObjectId, ObjectId> clonedToPickedIdMap = null;
        /// <summary>
        /// Paints every interference object with the drawing's Interferecolor.
        /// SetStylesAndColors(true) creates it; SetStylesAndColors(false) disposes it.
        /// </summary>
        private VisualStyleSet interfereColorStyleSet = null;
        /// <summary>
        /// Created lazily by the first IdentifyInterference call. It gives the interference objects
        /// other than the current one the drawing's Cecolor, and it is disposed together with
        /// interfereColorStyleSet.
        /// </summary>
        private VisualStyleSet currentEntityColorStyleSet = null;
        /// <summary>
        /// Viewport visual style captured before switching to Interferevpvs. It stays Null until
        /// SetStylesAndColors(true) runs, and a Null value means there is nothing to restore.
        /// </summary>
        private ObjectId restoreViewportStyleId = ObjectId.Null;
        /// <summary>
        /// Set when a selection prompt returns Cancel. This lets DoSelection tell a cancelled
        /// second prompt, which aborts the command, apart from an empty one, which falls back to
        /// single-set mode.
        /// </summary>
        private bool cancelForSet = false;
        /// <summary>
        /// True when the current viewport was locked when checked. Dispose then calls
        /// Utils.VpMinCommand and switches back to model space.
        /// </summary>
        private bool viewportLocked = false;
        /// <summary>
        /// True only while DoNestedSelection runs, from its try until its finally. It changes how
        /// ed_RolloverHighlightFilter rewrites the highlighted path.
        /// </summary>
        private bool nestedSelectionMode = false;

        /// <summary>
        /// One interference result: the two compared entities and the object created from their
        /// interference. For nested copies, firstObject and secondObject hold the ids of the
        /// copies, not of the originals.
        /// </summary>
        internal struct InterferingSet
        {
            public ObjectId firstObject;
            public ObjectId secondObject;
            public ObjectId interferenceObject;
        }
        /// <summary>
        /// Keys run 0..Count-1 in creation order, because TryCreateInterferenceObjects adds each
        /// entry under the current Count. Callers can therefore index by position. One entity pair
        /// yields one entry for each object posted.
        /// </summary>
        private Dictionary<int, InterferingSet> interferenceSets = null;

        /// <summary>
        /// Ids exactly as the user selected them, before mesh conversion or block expansion.
        /// Dispose disposes both collections when they are set.
        /// </summary>
        private ObjectIdCollection secondSetIds;
        private ObjectIdCollection firstSetIds;

        /// <summary>
        /// When true, Dispose erases every interference object. Answering Yes at the command-line
        /// create prompt sets it to false, which keeps them.
        /// </summary>
        private bool eraseInterferenceObjects = true;
        internal bool HighlightPairs { get { return highlightPairs; } set { highlightPairs = value; } }
        /// <summary>
        /// Reads true only when the user setting and allowZoom are both on. The setter changes only
        /// the user setting, so a locked viewport that could not be maximized keeps zoom off
        /// whatever the form sets.
        /// </summary>
        internal bool GuiZoom { get { return zoom && allowZoom; } set { zoom = value; } }
        internal Dictionary<int, InterferingSet> InterferenceSets
        {
            get { return interferenceSets; }
        }
        internal ObjectIdCollection FirstSelectionSet
        {
            get { return firstSetIds; }
        }
        internal ObjectIdCollection SecondSelectionSet
        {
            get { return secondSetIds; }
        }
        /// <summary>
        /// highlightPairs and zoom are loaded and saved by PersistedData. allowZoom is cleared by
        /// MaximizeViewportIfLocked and never set back to true within this instance.
        /// </summary>
        private bool highlightPairs = true;
        private bool zoom = true;
        private bool allowZoom = true;
        internal bool EraseInterferenceObjects
        {
            get { return eraseInterferenceObjects; }
            set { eraseInterferenceObjects = value; }
        }

        internal InterfereApplication()
        {
        }

        /// <summary>
        /// commandLineOnly picks the command-line prompts and the keyword-driven review. When
        /// false, the selection prompts offer Settings and the results go to InterfereForm.
        /// </summary>
        internal void InterfereCommand(bool commandLineOnly)
        {
            // Loads the saved settings before any prompt, so the Settings keyword and the form
            // start from them. The write-back happens at the end of the method.
            PersistedData(false);
            var doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
            var db = doc.Database;

            // New maps for each run. The rollover filter and the nested-selection code write into
            // them during DoSelection, so they must exist before it is called.
            nestedIds = new Dictionary<ObjectId, ObjectId>();
            clonedToPickedIdMap = new Dictionary<ObjectId, ObjectId>();
            interferenceSets = new Dictionary<int, InterferingSet>();

            Entity[] set1, set2;
            int nItems1 = 0, nItems2 = 0;
            // One transaction covers selection and comparison. Entities opened by DoSelection stay
            // usable by CreateInterferenceObjects, and the commit keeps converted meshes and
            // exploded copies that were posted in it. When DoSelection returns false, no commit is
            // made.
            using (var trans = db.TransactionManager.StartTransaction())
            {
                if (DoSelection(commandLineOnly, trans, out set1, out set2))
                {
                    nItems1 = set1.Length;
                    // A null set2 means single-set mode, in which every pair within set1 is
                    // compared.
                    nItems2 = set2 != null ? set2.Length : 0;
                    try
                    {
                        if (set2 != null)
                        {
                            CreateInterferenceObjects(set1, set2);
                        }
                        else
                        {
                            CreateInterferenceObjects(set1);
                        }
                        trans.Commit();
                    }
                    finally
                    {
                        // CreateInterferenceObjects may have put up a progress meter on the status
                        // bar. The finally restores the status bar even when a compare throws.
                        Utils.RestoreApplicationStatusBar();
                    }

                    // With no interferences, nothing is recolored and only a message is printed,
                    // so Dispose finds nothing to restore.
                    if (InterferenceSets.Count > 0)
                    {
                        SetStylesAndColors(true);
                        // Viewport handling is skipped entirely when the editor uses the
                        // command-line interface. Zoom-all runs only if MaximizeViewportIfLocked
                        // reports the viewport as zoomable.
                        if (!doc.Editor.UseCommandLineInterface)
                        {
                            if (MaximizeViewportIfLocked())
                            {
                                ZoomToAllInterferingObjectExtents();
                            }
                        }
                        if (commandLineOnly)
                        {
                            CommandLineResults(nItems1, nItems2);
                        }
                        else
                        {
                            // The form receives this instance and drives highlighting and zooming
                            // through it. The using block disposes the form once the modal dialog
                            // returns.
                            using (InterfereForm form = new InterfereForm(this))
                            {
                                form.UpdateControls(nItems1, nItems2);
                                Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(
                                        Autodesk.AutoCAD.ApplicationServices.Core.Application.MainWindow.Handle,
                                        form, true);
                            }
                        }
                    }
                    else
                    {
                        Util.print("\n" + LocalResources.GetString("IDS_NO_INTERFERENCES"));
                    }
                }
            }
            // Writes highlightPairs and zoom back, including any changes made in the Settings form
            // or InterfereForm during this run.
            PersistedData(true);
        }

        /// <summary>
        /// Prints the compared and interfering counts, asks whether to keep the created objects,
        /// and, when there is more than one interference, optionally asks about zooming before
        /// stepping through the pairs.
        /// </summary>
        protected void CommandLineResults(int SelectionSetOneCount, int SelectionSetTwoCount)
        {
            Util.print("\n" + Util.ObjectsComparedString(SelectionSetOneCount, SelectionSetTwoCount));
            // CountInterferingIdsInSet counts the selected ids that take part in at least one
            // stored pair, including block references whose nested copies interfered.
            Util.print("\n" + string.Format(LocalResources.GetString("IDS_INTERFERE_COMPARING_FIRST"), CountInterferingIdsInSet(FirstSelectionSet).ToString()));
            Util.print("\n" + string.Format(LocalResources.GetString("IDS_INTERFERE_COMPARING_SECOND"), CountInterferingIdsInSet(SecondSelectionSet).ToString()));
            Util.print("\n" + string.Format(LocalResources.GetString("IDS_INTERFERING_PAIRS"), InterferenceSets.Count));

            Editor ed = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor;
            PromptKeywordOptions pko = new PromptKeywordOptions("\n" + LocalResources.GetString("IDS_INTERFERE_PROMPT_CREATE_OBJECTS"), "Yes No");
            pko.Keywords.Default = "No";
            PromptResult pr = ed.GetKeywords(pko);
            if (pr.Status == PromptStatus.OK)
            {
                // Yes keeps the objects by clearing EraseInterferenceObjects. No, which is also
                // the default keyword for Enter, leaves them to be erased by Dispose.
                if (string.Compare(pr.StringResult, "Yes", StringComparison.Ordinal) == 0)
                {
                    EraseInterferenceObjects = false;
                }
                else if (string.Compare(pr.StringResult, "No", StringComparison.Ordinal) == 0)
                {
                    EraseInterferenceObjects = true;
                }
                // Zero or one interference leaves nothing to step through. For example, with Count
                // 1 the method returns after the create prompt, and the zoom-all done earlier
                // remains.
                if (InterferenceSets.Count <= 1)
                {
                    return;
                }
                // When allowZoom is off the zoom prompt is skipped. pr then still holds the OK
                // from the create prompt, so the review below runs with cliZoom false.
                bool cliZoom = false;
                if (allowZoom)
                {
                    pko.SetMessageAndKeywords("\n" + LocalResources.GetString("IDS_INTERFERE_PROMPT_ZOOM_OBJECTS"), "Yes No");
                    pko.Keywords.Default = "No";
                    pr = ed.GetKeywords(pko);
                    if (pr.Status == PromptStatus.OK)
                    {
                        cliZoom = string.Compare(pr.StringResult, "Yes", StringComparison.Ordinal) == 0;
                    }
                }
                if (pr.Status == PromptStatus.OK)
                {
                    CommandLineReviewResults(cliZoom);
                }
            }
        }

        /// <summary>
        /// Steps through the pairs with Next until eXit or a cancel. Trace with Count 3 and cliZoom
        /// true: show 0 (idx 1); Next unhighlights 0 and shows 1 (idx 2); Next shows 2 (idx 3);
        /// Next unhighlights 2 and zooms to all (idx 4); Next skips the unhighlight, wraps to 0 and
        /// shows it (idx 1). Without cliZoom, idx 3 wraps straight to 0.
        /// </summary>
        protected void CommandLineReviewResults(bool cliZoom)
        {
            Editor ed = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor;
            PromptKeywordOptions pko = new PromptKeywordOptions("\n" + LocalResources.GetString("IDS_INTERFERE_PROMPT_ZOOM_NEXT"), "Next eXit");
            pko.Keywords.Default = "Next";

            bool bDone = false;
            int CurrentIdx = 0;
            // The first pair is shown before the first prompt. From then on CurrentIdx is the next
            // index to show, so CurrentIdx-1 is the pair currently highlighted.
            IdentifyInterference(CurrentIdx++, true, cliZoom);
            do
            {
                PromptResult pr = ed.GetKeywords(pko);
                if (pr.Status == PromptStatus.OK)
                {
                    if (string.Compare(pr.StringResult, "eXit", StringComparison.Ordinal) == 0)
                    {
                        bDone = true;
                    }
                    else if (string.Compare(pr.StringResult, "Next", StringComparison.Ordinal) == 0)
                    {
                        // After the zoom-all step CurrentIdx is Count+1, so no pair is highlighted
                        // and this guard skips the unhighlight.
                        if (CurrentIdx > 0 && CurrentIdx <= InterferenceSets.Count)
                        {
                            UnHighlightCurrentSet(CurrentIdx - 1);
                        }
                        if (CurrentIdx == InterferenceSets.Count && cliZoom)
                        {
                            ZoomToAllInterferingObjectExtents();
                        }
                        else
                        {
                            if (CurrentIdx >= InterferenceSets.Count)
                            {
                                CurrentIdx = 0;
                            }
                            IdentifyInterference(CurrentIdx, true, cliZoom);
                        }
                        CurrentIdx++;
                    }
                }
                else
                {
                    // A cancel or any non-OK result unhighlights the current pair before leaving,
                    // so no entity stays highlighted after the review.
                    if (CurrentIdx > 0 && CurrentIdx <= InterferenceSets.Count)
                    {
                        UnHighlightCurrentSet(CurrentIdx - 1);
                    }
                    bDone = true;
                }
            } while (!bDone);
        }

        /// <summary>
        /// Undoes the run in a fixed order: colors and visual style first, then erasure in one
        /// transaction, then the viewport restore, and finally the id collections.
        /// </summary>
        public void Dispose()
        {
            var db = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database;
            if (InterferenceSets != null && InterferenceSets.Count > 0)
            {
                SetStylesAndColors(false);
            }
            // Nested copies are erased even when the user chose to keep the interference objects,
            // because they exist only to feed the comparison.
            if (EraseInterferenceObjects || (nestedIds != null && nestedIds.Count > 0))
            {
                using (var trans = db.TransactionManager.StartTransaction())
                {
                    if (EraseInterferenceObjects)
                    {
                        EraseObjects(trans, InterferenceSets.Values);
                    }
                    if (nestedIds != null && nestedIds.Count > 0)
                    {
                        EraseObjects(trans, nestedIds.Keys);
                        nestedIds.Clear();
                    }
                    trans.Commit();
                }
            }
            // Reverses the Utils.VpMaxCommand call that MaximizeViewportIfLocked made for a locked
            // viewport.
            if (viewportLocked)
            {
                Utils.VpMinCommand();
                Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor.SwitchToModelSpace();
            }
            if (firstSetIds != null) firstSetIds.Dispose();
            if (secondSetIds != null) secondSetIds.Dispose();
        }

        /// <summary>
        /// Overload for the keys of nestedIds; it erases each added copy.
        /// </summary>
        private static void EraseObjects(Transaction trans, Dictionary<ObjectId, ObjectId>.KeyCollection ids)
        {
            if (ids == null)
            {
                return;
            }
            foreach (ObjectId id in ids)
            {
                EraseObject(trans, id);
            }
        }

        /// <summary>
        /// Overload for the stored sets; it erases only each set's interferenceObject and leaves
        /// the compared entities alone.
        /// </summary>
        private static void EraseObjects(Transaction trans, Dictionary<int, InterferingSet>.ValueCollection sets)
        {
            if (sets == null)
            {
                return;
            }
            foreach (InterferingSet set in sets)
            {
                EraseObject(trans, set.interferenceObject);
            }
        }

        /// <summary>
        /// Ids that Util.IsValidObjectId rejects are skipped. The object is opened with openErased
        /// false and forceOpenOnLockedLayer true, so entities on locked layers are still erased.
        /// </summary>
        private static void EraseObject(Transaction trans, ObjectId solidId)
        {
            if (Util.IsValidObjectId(solidId))
            {
                Entity ent = trans.GetObject(solidId, OpenMode.ForWrite, false, true) as Entity;
                if (ent != null)
                {
                    ent.Erase(true);
                }
            }
        }

        /// <summary>
        /// Fills set1 and set2 with entities ready to compare. It returns false on a cancel, an
        /// empty or unusable first set, a user break during mesh conversion, or a lone first-set
        /// entity with no second set. Each table is keyed by id, so converted meshes and exploded
        /// copies enter under their new ids.
        /// </summary>
        private bool DoSelection(bool bCliOnly, Transaction trans, out Entity[] set1, out Entity[] set2)
        {
            set1 = set2 = null;
            string firstPrompt;
            if (bCliOnly)
            {
                firstPrompt = "\n" + LocalResources.GetString("IDS_INTERFERE_CLI_FIRST_PROMPT");
            }
            else
            {
                firstPrompt = "\n" + LocalResources.GetString("IDS_INTERFERE_FIRST_PROMPT");
            }

            Editor ed = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor;
            // The rollover filter is attached for both prompts so that hovering an added copy
            // highlights what the user picked. It is removed in finally on every exit path.
            ed.Rollover += ed_RolloverHighlightFilter;
            try
            {
                // The first prompt never offers checK. It offers Settings only in GUI mode.
                ObjectId[] selectedObjects = selectAndFilterObjects(firstPrompt, !bCliOnly, false);
                if (selectedObjects == null)
                {
                    return false;
                }
                firstSetIds = new ObjectIdCollection(selectedObjects);
                Hashtable firstEntityTable = new Hashtable(firstSetIds.Count);
                MeshConvertor meshConverterForFirstSet = new MeshConvertor();
                foreach (ObjectId id in firstSetIds)
                {
                    Entity ent = trans.GetObject(id, OpenMode.ForRead) as Entity;
                    // There are three routes: entities with the interference extension are used as
                    // they are; SubDMesh entities go through MeshConvertor.PromptAndConvert and
                    // are stored under the converted id; anything else is searched for nested
                    // usable entities.
                    if (HasInterferencePE(ent))
                    {
                        firstEntityTable[id] = ent;
                    }
                    else if (ent.GetRXClass().IsDerivedFrom(RXObject.GetClass(typeof(Autodesk.AutoCAD.DatabaseServices.SubDMesh))))
                    {
                        try
                        {
                            ent = meshConverterForFirstSet.PromptAndConvert(trans, ent.Id);
                            firstEntityTable[ent.Id] = ent;
                        }
                        catch (Autodesk.AutoCAD.Runtime.Exception e)
                        {
                            // A user break during conversion aborts the whole selection. Any other
                            // conversion error skips just that mesh.
                            if (e.ErrorStatus == Autodesk.AutoCAD.Runtime.ErrorStatus.UserBreak)
                            {
                                return false;
                            }
                            continue;
                        }
                    }
                    else
                    {
                        FindAndAddNestedEntities(ent, firstEntityTable, trans);
                    }
                }
                if (firstEntityTable.Count == 0)
                {
                    return false;
                }
                // The second prompt adds the checK keyword as its default, so the second set can
                // be ended without picking anything.
                ObjectId[] selObjects2 = selectAndFilterObjects("\n" + LocalResources.GetString("IDS_INTERFERE_SECOND_PROMPT"), !bCliOnly, true);
                // Only a cancel of the second prompt aborts. An Enter or empty selection returns
                // null and leads to single-set mode.
                if (cancelForSet)
                {
                    return false;
                }
                if (selObjects2 != null)
                {
                    secondSetIds = new ObjectIdCollection(selObjects2);
                    Hashtable secondEntityTable = new Hashtable(firstSetIds.Count);
                    MeshConvertor meshConverterForSecondSet = new MeshConvertor();
                    foreach (ObjectId id in secondSetIds)
                    {
                        Entity ent = trans.GetObject(id, OpenMode.ForRead) as Entity;
                        if (HasInterferencePE(ent))
                        {
                            secondEntityTable[id] = ent;
                        }
                        else if (ent.GetRXClass().IsDerivedFrom(RXObject.GetClass(typeof(Autodesk.AutoCAD.DatabaseServices.SubDMesh))))
                        {
                            try
                            {
                                ent = meshConverterForSecondSet.PromptAndConvert(trans, ent.Id);
                                secondEntityTable[ent.Id] = ent;
                            }
                            catch (Autodesk.AutoCAD.Runtime.Exception e)
                            {
                                if (e.ErrorStatus == Autodesk.AutoCAD.Runtime.ErrorStatus.UserBreak)
                                {
                                    return false;
                                }
                                continue;
                            }
                        }
                        else
                        {
                            FindAndAddNestedEntities(ent, secondEntityTable, trans);
                        }
                    }
                    // A second selection that filters down to nothing is treated exactly like no
                    // second selection.
                    if (secondEntityTable.Count == 0)
                    {
                        set2 = null;
                    }
                    else
                    {
                        set2 = new Entity[secondEntityTable.Count];
                        secondEntityTable.Values.CopyTo(set2, 0);
                    }
                }
                // Single-set mode needs at least two entities. For example, one solid in the first
                // set followed by Enter at the second prompt prints this message and returns
                // false.
                if (firstEntityTable.Count == 1 && set2 == null)
                {
                    Util.print("\n" + LocalResources.GetString("IDS_INTERFERE_FIRST_ONLY_ONE_SELECTED"));
                    return false;
                }
                set1 = new Entity[firstEntityTable.Count];
                firstEntityTable.Values.CopyTo(set1, 0);
                return true;
            }
            finally
            {
                ed.Rollover -= ed_RolloverHighlightFilter;
            }
        }

        /// <summary>
        /// Uses ContainsNestedInteferencePE with findAll true to collect in-memory copies from an
        /// exploded block reference. Each copy is posted to the database, recorded in both maps
        /// against the block reference, and put into the table under its new id.
        /// </summary>
        private void FindAndAddNestedEntities(Entity ent, Hashtable map, Transaction trans)
        {
            DBObjectCollection cloned = new DBObjectCollection();
            if (ContainsNestedInteferencePE(ent, true, cloned))
            {
                foreach (DBObject o in cloned)
                {
                    if (o is Entity)
                    {
                        Util.PostEntityToDb(trans, Util.curDb(), o as Entity);

                        nestedIds[o.ObjectId] = ent.ObjectId;
                        clonedToPickedIdMap[o.ObjectId] = ent.ObjectId;
                        map[o.ObjectId] = o as Entity;
                    }
                }
            }
        }

        /// <summary>
        /// QueryX returns a non-zero pointer only when an InterferenceProtocolExtension is
        /// registered for the entity's class.
        /// </summary>
        private static bool HasInterferencePE(Entity ent)
        {
            if (ent == null)
            {
                return false;
            }
            var rxc = RXObject.GetClass(typeof(InterferenceProtocolExtension));
            IntPtr p = ent.QueryX(rxc);
            return p != IntPtr.Zero;
        }

        /// <summary>
        /// Same lookup as HasInterferencePE, but it wraps the native pointer with autoDelete false,
        /// so the wrapper does not free the registered extension.
        /// </summary>
        private static InterferenceProtocolExtension GetInterferencePE(Entity ent)
        {
            if (ent == null)
            {
                return null;
            }
            var rxc = RXObject.GetClass(typeof(InterferenceProtocolExtension));
            IntPtr p = ent.QueryX(rxc);
            if (p == IntPtr.Zero)
            {
                return null;
            }
            return RXObject.Create(p, false) as InterferenceProtocolExtension;
        }

        /// <summary>
        /// Returns false only when the extension reports NotApplicable or NotImplementedYet, which
        /// lets the caller try the other entity's extension. Any other error is rethrown. True
        /// means the pair was handled, whether or not an interference was found.
        /// </summary>
        private static bool TryCreateInterferenceObjects(InterferenceProtocolExtension pe, Entity ent1, Entity ent2, Dictionary<int, InterferingSet> InterferenceSets)
        {
            if (!DebugUtil.Verify(pe != null && ent1 != null && ent2 != null && InterferenceSets != null))
            {
                return false;
            }
            // Passed unchanged to every CreateInterferenceObjects call.
            const int index = 0;
            Entity[] interferingEntities = null;
            try
            {
                interferingEntities = pe.CreateInterferenceObjects(ent1, ent2, index);
            }

            catch (Autodesk.AutoCAD.Runtime.Exception e)
            {
                if (e.ErrorStatus == Autodesk.AutoCAD.Runtime.ErrorStatus.NotApplicable ||
                    e.ErrorStatus == Autodesk.AutoCAD.Runtime.ErrorStatus.NotImplementedYet)
                {
                    return false;
                }
                else
                {
                    throw;
                }
            }

            // An empty result means the pair was handled and does not interfere, so no fallback is
            // tried.
            if (interferingEntities == null || interferingEntities.Length == 0)
            {
                return true;
            }

            Database db = Util.curDb();
            // Each returned entity is posted in its own nested transaction. Only posts that yield
            // a non-null id become entries, keyed by the running Count.
            using (var trans = db.TransactionManager.StartTransaction())
            {
                foreach (Entity ent in interferingEntities)
                {
                    ObjectId interferenceId = Util.PostEntityToDb(trans, db, ent);
                    if (!interferenceId.IsNull)
                    {
                        InterferingSet set;
                        set.firstObject = ent1.ObjectId;
                        set.secondObject = ent2.ObjectId;
                        set.interferenceObject = interferenceId;
                        InterferenceSets.Add(InterferenceSets.Count, set);
                    }
                }
                trans.Commit();
            }
            return true;
        }

        /// <summary>
        /// ent1's extension is tried first. ent2's extension is used only when the first is missing
        /// or declined, and only if it is a different extension object, so the same extension is
        /// not asked twice.
        /// </summary>
        private void CreateInterferenceObjects(Entity ent1, Entity ent2)
        {
            if (!DebugUtil.Verify(ent1 != null && ent2 != null))
            {
                return;
            }
            var pe = GetInterferencePE(ent1);
            if (pe != null && TryCreateInterferenceObjects(pe, ent1, ent2, InterferenceSets))
            {
                return;
            }
            var pe2 = GetInterferencePE(ent2);
            if (pe2 != null && pe != pe2)
            {
                TryCreateInterferenceObjects(pe2, ent1, ent2, InterferenceSets);
            }
        }

        /// <summary>
        /// Compares each unordered pair once, using j &gt; i, for n(n-1)/2 compares. For example, 4
        /// entities give 6 compares. The meter appears only when there is more than one compare,
        /// and its maximum is the count times 1.05: 45 compares give 47.25, which becomes 47.
        /// </summary>
        private void CreateInterferenceObjects(Entity[] set1)
        {
            if (!DebugUtil.Verify(set1 != null && set1.Length != 0))
            {
                return;
            }
            int set1Size = set1.Length;
            int progressMeterIdx = 0;
            int denominator = set1Size * (set1Size - 1) / 2;
            if (denominator > 1)
            {
                Utils.SetApplicationStatusBarProgressMeter(
                    Util.ObjectsComparedString(set1.Length, 0), 0, Convert.ToInt32(denominator * 1.05));
            }
            for (int i = 0; i < set1Size; i++)
            {
                for (int j = i + 1; j < set1Size; j++)
                {
                    if (denominator > 1)
                    {
                        Utils.SetApplicationStatusBarProgressMeter(progressMeterIdx++);
                    }
                    Entity ent1 = set1[i];
                    Entity ent2 = set1[j];
                    CreateInterferenceObjects(ent1, ent2);
                }
            }
        }

        /// <summary>
        /// Compares every first-set entity with every second-set entity, for n1*n2 compares. For
        /// example, 3 and 4 entities give 12. ed_SelectionAdded keeps first-set ids out of the
        /// second selection.
        /// </summary>
        private void CreateInterferenceObjects(Entity[] set1, Entity[] set2)
        {
            if (!DebugUtil.Verify(set1 != null && set1.Length != 0 && set2 != null && set2.Length != 0))
            {
                return;
            }
            int set1Size = set1.Length;
            int set2Size = set2.Length;
            int denominator = set1Size * set2Size;
            int progressMeterIdx = 0;
            if (denominator > 1)
            {
                Utils.SetApplicationStatusBarProgressMeter(
                    Util.ObjectsComparedString(set1Size, set2Size), 0, denominator);
            }
            for (int i = 0; i < set1Size; i++)
            {
                for (int j = 0; j < set2Size; j++)
                {
                    if (denominator > 1)
                    {
                        Utils.SetApplicationStatusBarProgressMeter(progressMeterIdx++);
                    }
                    Entity ent1 = set1[i];
                    Entity ent2 = set2[j];
                    CreateInterferenceObjects(ent1, ent2);
                }
            }
        }

        /// <summary>
        /// With apply true, it saves the current viewport style, switches to the drawing's
        /// Interferevpvs, and paints all interference objects with Interferecolor. With apply
        /// false, it disposes both style sets and restores the saved style. It returns false
        /// without touching anything when there are no interferences.
        /// </summary>
        private bool SetStylesAndColors(bool apply)
        {
            if (!(InterferenceSets != null && InterferenceSets.Count > 0))
            {
                return false;
            }
            if (apply)
            {
                // Disposes any earlier set before creating a new one, so only one interference
                // color set is live.
                if (interfereColorStyleSet != null) interfereColorStyleSet.Dispose();
                interfereColorStyleSet = new VisualStyleSet();
                restoreViewportStyleId = Utils.GetCurrentViewportVisualStyleId();
                Utils.SetCurrentViewportVisualStyle(Util.curDb().Interferevpvs);
                ObjectIdCollection ids = new ObjectIdCollection();
                foreach (InterferingSet set in InterferenceSets.Values)
                {
                    ids.Add(set.interferenceObject);
                }
                interfereColorStyleSet.Intialize(ids, null, Util.curDb().Interferecolor);
            }
            else
            {
                if (interfereColorStyleSet != null)
                {
                    interfereColorStyleSet.Dispose();
                    interfereColorStyleSet = null;
                }
                if (currentEntityColorStyleSet != null)
                {
                    currentEntityColorStyleSet.Dispose();
                    currentEntityColorStyleSet = null;
                }
                if (!restoreViewportStyleId.IsNull)
                {
                    Utils.SetCurrentViewportVisualStyle(restoreViewportStyleId);
                }
            }
            Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor.UpdateScreen();
            return true;
        }

        /// <summary>
        /// Unhighlights the interference object and both compared entities of the pair at
        /// currentIndex. It is the counterpart of IdentifyInterference for the same index.
        /// </summary>
        internal void UnHighlightCurrentSet(int currentIndex)
        {
            // Remove any interference highlights and
            // unhighlight the interference surface...
            InterferingSet pair;
            InterferenceSets.TryGetValue(currentIndex, out pair);
            using (var trans = Util.curDb().TransactionManager.StartTransaction())
            {
                var interferenceObject = trans.GetObject(pair.interferenceObject, OpenMode.ForWrite, false, true) as Entity;
                interferenceObject.Unhighlight();

                var firstObject = trans.GetObject(pair.firstObject, OpenMode.ForWrite, false, true) as Entity;
                firstObject.Unhighlight();

                var secondObject = trans.GetObject(pair.secondObject, OpenMode.ForWrite) as Entity;
                secondObject.Unhighlight();

                trans.Commit();
            }
        }

        /// <summary>
        /// Returns at once when allowZoom is off. In that case the color reset below is skipped as
        /// well.
        /// </summary>
        internal void ZoomToAllInterferingObjectExtents()
        {
            if (!allowZoom)
            {
                return;
            }
            ObjectIdCollection ids = new ObjectIdCollection();
            foreach (InterferingSet set in InterferenceSets.Values)
            {
                ids.Add(set.interferenceObject);
            }

            // Reset scheme to highlight all interferences
            if (currentEntityColorStyleSet != null)
            {
                // Runs only after IdentifyInterference has created currentEntityColorStyleSet. It
                // empties that set and hands every interference id back to interfereColorStyleSet.
                currentEntityColorStyleSet.RemoveAll();
                interfereColorStyleSet.Replace(ids, currentEntityColorStyleSet);
            }

            // Zoom in on all the objects...
            ObjectId[] allObjects = new ObjectId[InterferenceSets.Count * 2];
            int index = 0;
            foreach (InterferingSet p in InterferenceSets.Values)
            {
                allObjects[index++] = p.firstObject;
                allObjects[index++] = p.secondObject;
            }
            ZoomObjects(allObjects);
        }

        /// <summary>
        /// Zooms by placing the ids in the implied selection and calling Utils.ZoomObjects. GRIPS
        /// and GTAUTO are switched to 0 while they read 1, so the temporary selection shows no
        /// grips or gizmo, and they are set back to 1 afterwards.
        /// </summary>
        private void ZoomObjects(ObjectId[] ids)
        {
            bool bSetGripsOff = Convert.ToInt16(Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("GRIPS")) == 1;
            if (bSetGripsOff)
            {
                Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("GRIPS", 0);
            }
            bool bSetGtAutoOff = Convert.ToInt16(Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("GTAUTO")) == 1;
            if (bSetGtAutoOff)
            {
                Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("GTAUTO", 0);
            }
            var doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
            doc.Editor.SetImpliedSelection(ids);

            var curView = doc.Editor.GetCurrentView();
            try
            {
                // Utils.ZoomObjects is told whether the current view uses perspective. A
                // FileLoadException is swallowed, so the zoom is skipped and the cleanup below
                // still runs.
                Utils.ZoomObjects(curView.PerspectiveEnabled);
            }
            catch (System.IO.FileLoadException ) 
            {
                //Dll needs to be upgraded 
            }
            curView.Dispose();
            // Clears the implied selection so the entities used for zooming do not stay selected.
            doc.Editor.SetImpliedSelection(null);
            if (bSetGripsOff)
            {
                Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("GRIPS", 1);
            }
            if (bSetGtAutoOff)
            {
                Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("GTAUTO", 1);
            }
        }

        /// <summary>
        /// Marks the pair at currentIndex as current. An empty map or an out-of-range index returns
        /// silently. highlightSets true highlights both compared entities; false highlights the
        /// interference object instead. zoomTo zooms to the pair.
        /// </summary>
        internal void IdentifyInterference(int currentIndex, bool highlightSets, bool zoomTo)
        {
            if (InterferenceSets == null || InterferenceSets.Count <= 0)
            {
                return;
            }
            if (currentIndex < 0 || currentIndex >= InterferenceSets.Count)
            {
                return;
            }
            InterferingSet set;
            InterferenceSets.TryGetValue(currentIndex, out set);
            var doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
            var ed = doc.Editor;

            // Switch external database color to indicate the current interference...
            ObjectIdCollection ids = new ObjectIdCollection(new ObjectId[] { set.interferenceObject });
            // On the first call currentEntityColorStyleSet is still null at this point. It is
            // created just below.
            interfereColorStyleSet.Replace(ids, currentEntityColorStyleSet); // does not set color to current.

            // Set default color for all non-highlighted interference objects...
            ObjectIdCollection otherIds = new ObjectIdCollection();
            foreach (InterferingSet pair in InterferenceSets.Values)
            {
                if (pair.interferenceObject != set.interferenceObject)
                {
                    otherIds.Add(pair.interferenceObject);
                }
            }
            // Created lazily on the first call, with the other interference ids and the drawing's
            // Cecolor. Later calls move the new set of other ids into it.
            if (currentEntityColorStyleSet == null)
            {
                currentEntityColorStyleSet = new VisualStyleSet();
                currentEntityColorStyleSet.Intialize(otherIds, interfereColorStyleSet, Util.curDb().Cecolor);
            }
            else
            {
                currentEntityColorStyleSet.Replace(otherIds, interfereColorStyleSet);
            }

            if (zoomTo)
            {
                // Show the pair for the current interference...
                ObjectId[] currentPair = { set.firstObject, set.secondObject };
                ZoomObjects(currentPair);
            }

            using (var trans = Util.curDb().TransactionManager.StartTransaction())
            {
                if (highlightSets)
                {
                    // Highlight both entities in the pair for the current interference...
                    Entity firstEntity = trans.GetObject(set.firstObject, OpenMode.ForWrite, false, true) as Entity;
                    Entity secondEntity = trans.GetObject(set.secondObject, OpenMode.ForWrite, false, true) as Entity;
                    firstEntity.Highlight();
                    secondEntity.Highlight();
                }
                else
                {
                    Entity interferenceEntity = trans.GetObject(set.interferenceObject, OpenMode.ForWrite, false, true) as Entity;
                    interferenceEntity.Highlight();
                }
                trans.Commit();
            }
            ed.UpdateScreen();
        }

        /// <summary>
        /// Returns false only when the viewport was locked and is still locked after
        /// Utils.VpMaxCommand. In that case allowZoom is cleared for the rest of this instance. An
        /// unlocked viewport or a null viewport id returns true.
        /// </summary>
        private bool MaximizeViewportIfLocked()
        {
            bool viewportZoomable = true;
            using (Transaction trans = Util.curDb().TransactionManager.StartTransaction())
            {
                ObjectId vpId = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor.CurrentViewportObjectId;
                if (!vpId.IsNull)
                {
                    Viewport vp = trans.GetObject(vpId, OpenMode.ForRead) as Viewport;
                    if (vp != null)
                    {
                        viewportLocked = vp.Locked;
                    }
                    if (viewportLocked)
                    {
                        Utils.VpMaxCommand();
                    }
                    // vp was opened before VpMaxCommand. Its Locked flag is read again here to see
                    // whether the viewport is still locked.
                    if (viewportLocked && vp.Locked)
                    {
                        allowZoom = false;
                        viewportZoomable = false;
                    }
                }
                trans.Commit();
            }
            return viewportZoomable;
        }

        /// <summary>
        /// First adds to the given collection every nested copy whose source id is in it, so copies
        /// count for the set their block reference belongs to. It then counts ids found in any
        /// pair. Example: set {A, B}, B exploded into C1 and C2, one pair (A, C1): A and C1 match,
        /// giving 2.
        /// </summary>
        internal int CountInterferingIdsInSet(ObjectIdCollection ids)
        {
            var idsToCount = ids;
            int result = 0;
            if (idsToCount != null)
            {
                foreach (KeyValuePair<ObjectId, ObjectId> pair in nestedIds)
                {
                    if (idsToCount.Contains(pair.Value))
                    {
                        idsToCount.Add(pair.Key);
                    }
                }
                // for each interference, get first and second objects...
                using (var allInterferingObjectIds = new ObjectIdCollection())
                {
                    foreach (InterferingSet set in InterferenceSets.Values)
                    {
                        allInterferingObjectIds.Add(set.firstObject);
                        allInterferingObjectIds.Add(set.secondObject);
                    }
                    foreach (ObjectId id in idsToCount)
                    {
                        if (allInterferingObjectIds.Contains(id))
                        {
                            ++result;
                        }
                    }
                    allInterferingObjectIds.Dispose();
                }
                idsToCount.Dispose();
            }
            return result;
        }

        // persist data
        private void PersistedData(bool save)
        {
            using (var section = Autodesk.AutoCAD.ApplicationServices.Core.Application.UserConfigurationManager.OpenDialogSection(this))
            {
                if (save)
                {
                    section.WriteProperty("HighlightInterferingPairs", highlightPairs);
                    section.WriteProperty("ZoomToInterferingPairs", zoom);
                }
                else
                {
                    highlightPairs = (bool)section.ReadProperty("HighlightInterferingPairs", highlightPairs);
                    zoom = (bool)section.ReadProperty("ZoomToInterferingPairs", zoom);
                }
            }
        }

        /// <summary>
        /// Rewrites the rollover highlight. When the hovered object is an added copy: in nested
        /// mode the path is replaced by one with no object ids; otherwise the mapped picked object
        /// is highlighted. In nested mode, hovering other objects highlights the picked path.
        /// </summary>
        private void ed_RolloverHighlightFilter(Object sender, RolloverEventArgs e)
        {
            FullSubentityPath highlighted = e.Highlighted;
            ObjectId[] highlightedObjectIds = highlighted.GetObjectIds();
            int nHighlightedObjectIdCount = highlightedObjectIds.Length;
            if (nHighlightedObjectIdCount > 0)
            {
                if (clonedToPickedIdMap != null && clonedToPickedIdMap.ContainsKey(highlightedObjectIds[nHighlightedObjectIdCount - 1]))
                {
                    FullSubentityPath newPath;
                    if (nestedSelectionMode)
                    {
                        newPath = new FullSubentityPath(new ObjectId[0], e.Highlighted.SubentId);
                    }
                    else
                    {
                        ObjectId pickedId = clonedToPickedIdMap[highlightedObjectIds[nHighlightedObjectIdCount - 1]];
                        using (var trans = new ReadOnlyTransaction(Util.curDb()))
                        {
                            Entity ent = trans.GetObject(pickedId) as Entity;
                            // Climbs owner links until it reaches an entity owned by the current
                            // space. It stops early when an owner is not an Entity, such as a
                            // block table record, and keeps the last entity id found.
                            while (ent != null && ent.OwnerId != Util.curDb().CurrentSpaceId)
                            {
                                ent = trans.GetObject(ent.OwnerId) as Entity;
                                if (ent != null)
                                {
                                    pickedId = ent.Id;
                                }
                            }
                        }
                        newPath = new FullSubentityPath(new ObjectId[] { pickedId }, e.Highlighted.SubentId);
                    }
                    e.Highlighted = newPath;
                }
                else
                {
                    if (nestedSelectionMode)
                    {
                        e.Highlighted = e.Picked;
                    }
                }
            }
        }

        /// <summary>
        /// Removes added objects that lack the extension, are not SubDMesh, and hold no usable
        /// nested entity. While the second set is being selected it also removes ids already in the
        /// first set; firstSetIds is still null during the first prompt. index tracks each object's
        /// position in the added set.
        /// </summary>
        private void ed_SelectionAdded(Object sender, SelectionAddedEventArgs e)
        {
            SelectionSet ss = e.AddedObjects;
            using (var trans = new ReadOnlyTransaction(Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database))
            {
                int index = 0;
                foreach (SelectedObject so in ss)
                {
                    Entity ent = trans.GetObject(so.ObjectId) as Entity;
                    if (!HasInterferencePE(ent) &&
                        !ent.GetRXClass().IsDerivedFrom(RXObject.GetClass(typeof(Autodesk.AutoCAD.DatabaseServices.SubDMesh))) &&
                        !ContainsNestedInteferencePE(ent, false, null))
                    {
                        e.Remove(index);
                    }
                    if (firstSetIds != null && firstSetIds.Contains(ent.ObjectId))
                    {
                        e.Remove(index);
                    }

                    ++index;
                }
            }
        }

        /// <summary>
        /// Explodes a block reference into in-memory entities and recurses into nested blocks,
        /// skipping entities on frozen, hidden or off layers. With findAll false it stops at the
        /// first usable entity and disposes the exploded pieces. With findAll true it adds every
        /// usable piece to clonedObjects. Non-block entities return false, and the transaction is
        /// always aborted.
        /// </summary>
        private static bool ContainsNestedInteferencePE(Entity ent, bool findAll, DBObjectCollection clonedObjects)
        {
            BlockReference pBR = ent as BlockReference;
            if (pBR == null)
            {
                return false;
            }
            bool bFound = false;
            using (var trans = Util.curDb().TransactionManager.StartTransaction())
            {
                try
                {
                    using (DBObjectCollection entitySet = new DBObjectCollection())
                    {
                        pBR.Explode(entitySet);
                        foreach (DBObject obj in entitySet)
                        {
                            Entity ent2 = obj as Entity;
                            if (ent2 != null)
                            {
                                ObjectId layerId = ent2.LayerId;
                                // An entity with a null layer id skips the layer test and is
                                // checked for the extension directly.
                                if (layerId.IsNull || OnSelectableLayer(ent2))
                                {
                                    if (HasInterferencePE(ent2))
                                    {
                                        bFound = true;
                                        if (!findAll)
                                        {
                                            break;
                                        }
                                        // Only entities that carry the extension themselves are
                                        // collected here. Usable pieces of nested blocks are
                                        // collected by the recursive call.
                                        clonedObjects.Add(ent2);
                                    }
                                    else if (ContainsNestedInteferencePE(ent2, findAll, clonedObjects))
                                    {
                                        bFound = true;
                                        if (!findAll)
                                        {
                                            break;
                                        }
                                    }
                                }
                            }
                        }
                        // if the clonedObjects are discarded, 
                        // we want to erase them immediately...
                        if (!findAll)
                        {
                            foreach (DBObject obj in entitySet)
                            {
                                obj.Dispose();
                            }
                        }
                    }
                }
                catch (Autodesk.AutoCAD.Runtime.Exception e)
                {
                    // Explode or compare errors of NotApplicable or NotImplementedYet mean the
                    // block holds nothing usable. Any other error is rethrown.
                    if (e.ErrorStatus == Autodesk.AutoCAD.Runtime.ErrorStatus.NotApplicable ||
                        e.ErrorStatus == Autodesk.AutoCAD.Runtime.ErrorStatus.NotImplementedYet)
                    {
                        return false;
                    }
                    else
                    {
                        throw;
                    }
                }
                finally
                {
                    trans.Abort();
                }
            }
            return bFound;
        }

        /// <summary>
        /// Returns false when the layer is frozen, hidden or off. If the layer cannot be opened,
        /// the exception is swallowed and the layer is treated as selectable.
        /// </summary>
        private static bool OnSelectableLayer(Entity ent)
        {
            bool bOn = true;
            using (var trans = new ReadOnlyTransaction(HostApplicationServices.WorkingDatabase))
            {
                try
                {
                    using (var layer = (LayerTableRecord)trans.GetObject(ent.LayerId))
                    {
                        if (layer.IsFrozen ||
                            layer.IsHidden ||
                            layer.IsOff)
                        {
                            bOn = false;
                        }
                    }
                }
                catch (Autodesk.AutoCAD.Runtime.Exception)
                {
                }
            }
            return bOn;
        }

        /// <summary>
        /// Prompts for a selection that always offers Nested, plus checK as the default when check
        /// is true and Settings when settings is true. The filtering handler is attached only for
        /// the duration of GetSelection. Returns null unless the result is OK and non-empty; a
        /// Cancel also sets cancelForSet.
        /// </summary>
        private ObjectId[] selectAndFilterObjects(string addPrompt, bool settings, bool check)
        {
            Editor ed = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor;
            PromptSelectionOptions pso = new PromptSelectionOptions();
            pso.MessageForAdding = addPrompt;
            pso.Keywords.Add("Nested", LocalResources.GetString("IDS_INTERFERE_KEYWORD_NESTED"), LocalResources.GetString("IDS_INTERFERE_KEYWORD_NESTED_DISPLAY"));
            if (check)
            {
                pso.Keywords.Add("checK", LocalResources.GetString("IDS_INTERFERE_KEYWORD_CHECK"), LocalResources.GetString("IDS_INTERFERE_KEYWORD_CHECK_DISPLAY"));
                pso.Keywords.Default = "checK";
            }
            if (settings)
            {
                pso.Keywords.Add("Settings", LocalResources.GetString("IDS_INTERFERE_KEYWORD_SETTINGS"), LocalResources.GetString("IDS_INTERFERE_KEYWORD_SETTINGS_DISPLAY"));
            }
            pso.KeywordInput +=ssopt_KeywordInput;

            ed.SelectionAdded += ed_SelectionAdded;
            PromptSelectionResult psr;
            ObjectId[] selObjects = null;
            try
            {
                psr = ed.GetSelection(pso);
                if (psr.Status == PromptStatus.Cancel)
                {
                    cancelForSet = true;
                }
                if (psr.Status == PromptStatus.OK && psr.Value.Count > 0)
                {
                    selObjects = psr.Value.GetObjectIds();
                }
            }
            finally
            {
                ed.SelectionAdded -= ed_SelectionAdded;
            }
            if (psr.Status != PromptStatus.OK || psr.Value.Count == 0)
            {
                return null;
            }
            return selObjects;
        }

        /// <summary>
        /// Nested runs nested picking and adds its results to the selection in progress. Settings
        /// opens the settings form on this instance. checK sends Enter to finish the selection.
        /// </summary>
        private void ssopt_KeywordInput(Object sender, SelectionTextInputEventArgs e)
        {
            if (string.Compare(e.Input, "Nested", StringComparison.Ordinal) == 0)
            {
                DoNestedSelection(e);
            }
            else if (string.Compare(e.Input, "Settings", StringComparison.Ordinal) == 0)
            {
                using (SettingsForm settingsForm = new SettingsForm(this)) 
                {
                    Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(
                        Autodesk.AutoCAD.ApplicationServices.Core.Application.MainWindow.Handle,
                        settingsForm, true);
                }
            }
            else if (string.Compare(e.Input, "checK", StringComparison.Ordinal) == 0)
            {
                // Send an <enter> to end the selection process...
                Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.SendStringToExecute("\n", true, false, false);
            }
        }

        /// <summary>
        /// Repeats nested picks until the prompt stops returning OK, whether by eXit, Enter or a
        /// cancel. A usable entity already in the current space is kept and highlighted. One inside
        /// a block or xref is copied into the current space and mapped. Unusable picks are reported
        /// and skipped. All results go into the selection, copies first.
        /// </summary>
        private void DoNestedSelection(SelectionTextInputEventArgs e)
        {
            try
            {
                nestedSelectionMode = true;
                using (ObjectIdCollection clonedObjects = new ObjectIdCollection())
                using (ObjectIdCollection pickedObjects = new ObjectIdCollection())
                {
                    PromptNestedEntityOptions peo = new PromptNestedEntityOptions("\n" + LocalResources.GetString("IDS_INTERFERE_NESTED_PROMPT"), "eXit");
                    // AllowNone lets Enter end the loop, since it returns a non-OK status.
                    peo.AllowNone = true;
                    peo.Keywords.Default = "eXit";
                    Editor ed = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor;
                    PromptNestedEntityResult pneRes;
                    int result;
                    do
                    {

                        pneRes = ed.GetNestedEntity(peo);
                        if (pneRes.Status == PromptStatus.OK)
                        {
                            if (!pneRes.ObjectId.IsNull)
                            {
                                if (pneRes.ObjectId.IsValid && !clonedObjects.Contains(pneRes.ObjectId))
                                {
                                    using (var trans = Util.curDb().TransactionManager.StartTransaction())
                                    {
                                        Entity ent = trans.GetObject(pneRes.ObjectId, OpenMode.ForRead) as Entity;
                                        ObjectId newId;
                                        if (!HasInterferencePE(ent))
                                        {
                                            // The count printed is the number of usable entities
                                            // found so far, not counting the rejected one.
                                            int totalObjectsFound = clonedObjects.Count + pickedObjects.Count;
                                            Util.print("\n" + string.Format(LocalResources.GetString("IDS_INTERFERE_ONE_FILTERED_OUT"), (totalObjectsFound)));
                                            // continue jumps to the loop condition, which still
                                            // reads OK, so the prompt repeats. The transaction is
                                            // disposed without a commit.
                                            continue;
                                        }
                                        else if (ent.OwnerId == Util.curDb().CurrentSpaceId)
                                        {
                                            pickedObjects.Add(pneRes.ObjectId);
                                            ent.Highlight();
                                        }
                                        else
                                        {
                                            newId = clonePickedEntity(pneRes.ObjectId, pneRes.Transform);
                                            if (!newId.IsNull)
                                            {
                                                ObjectId[] containers = pneRes.GetContainers();
                                                // The last container is the outermost one, the
                                                // object in the current space, so rollover
                                                // highlights that object when the copy is hovered.
                                                clonedToPickedIdMap[newId] = containers[containers.Length - 1];
                                                nestedIds[newId] = pneRes.ObjectId;
                                                clonedObjects.Add(newId);
                                            }
                                        }
                                        trans.Commit();

                                        // The running total selects the message. For example, the
                                        // second usable pick prints the total-count message with
                                        // 2, while the first prints the single-found message.
                                        int currentTotal = clonedObjects.Count + pickedObjects.Count;
                                        if (currentTotal > 1)
                                        {
                                            Util.print(string.Format(LocalResources.GetString("IDS_INTERFERE_ONE_FOUND_XTOTAL"), (currentTotal)));
                                        }
                                        else
                                        {
                                            Util.print(LocalResources.GetString("IDS_INTERFERE_ONE_FOUND"));
                                        }
                                    }
                                }
                            }
                        }
                    }
                    while (pneRes.Status == PromptStatus.OK);

                    ObjectId[] newSet = new ObjectId[clonedObjects.Count + pickedObjects.Count];
                    result = 0;
                    if (clonedObjects.Count > 0)
                    {
                        foreach (ObjectId id in clonedObjects)
                        {
                            newSet[result] = id;
                            result++;
                        }
                    }
                    if (pickedObjects.Count > 0)
                    {
                        foreach (ObjectId id in pickedObjects)
                        {
                            newSet[result] = id;
                            result++;
                        }
                    }
                    // Adds every collected id to the selection in progress, so ed_SelectionAdded
                    // filters them like any other pick.
                    e.AddObjects(newSet);
                }
            }
            finally
            {
                // Reset in finally so the rollover filter returns to normal mode even if a prompt
                // throws.
                nestedSelectionMode = false;
            }
        }

        /// <summary>
        /// Copies a nested entity into the current space, or into model space when the current
        /// space id is null or invalid. It applies the nested entity's transform and highlights the
        /// copy. Returns the new id from the clone mapping.
        /// </summary>
        internal ObjectId clonePickedEntity(ObjectId id, Matrix3d insertionTransform)
        {
            ObjectId resultId;
            using (IdMapping idMap = new IdMapping())
            {
                var currentSpace = Util.curDb().CurrentSpaceId;
                if (currentSpace.IsNull || !currentSpace.IsValid)
                {
                    currentSpace = Util.ModelSpaceId();
                }
                using (var objectsToClone = new ObjectIdCollection())
                {
                    objectsToClone.Add(id);
                    // Entities from the current database are deep cloned. Xref entities are
                    // wblock-cloned into the current database with DuplicateRecordCloning.Ignore.
                    if (id.Database == Util.curDb()) //current database
                    {
                        id.Database.DeepCloneObjects(objectsToClone, currentSpace, idMap, false);
                    }
                    else
                    {
                        //clone xref object
                        try
                        {
                            // Original xref symbols are restored for the clone, and forwarding
                            // symbols are put back in finally even if the clone throws.
                            id.Database.RestoreOriginalXrefSymbols();
                            Util.curDb().WblockCloneObjects(objectsToClone, currentSpace, idMap,
                                DuplicateRecordCloning.Ignore, false);
                        }
                        finally
                        {
                            id.Database.RestoreForwardingXrefSymbols();
                        }
                    }
                }
                // The mapping entry for the source id gives the clone's id in Value.
                IdPair matchedPair = idMap[id];
                resultId = matchedPair.Value;
                if (resultId.IsValid)
                {
                    using (var trans = Util.curDb().TransactionManager.StartTransaction())
                    {
                        Entity ent = trans.GetObject(matchedPair.Value, OpenMode.ForWrite, false, true) as Entity;
                        // The transform from the nested pick places the copy where the nested
                        // entity is displayed, so the comparison uses its on-screen position.
                        ent.TransformBy(insertionTransform);
                        ent.Highlight();
                        trans.Commit();
                    }
                }
                resultId = matchedPair.Value;
            }
            return resultId;
        }
    }
}
