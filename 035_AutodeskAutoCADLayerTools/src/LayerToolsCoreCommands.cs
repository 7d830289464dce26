/*
 * Registers the layer-tool commands and their LISP wrappers, and holds shared helpers for option
 * settings, prompts, block and viewport scans and layer listing. Most commands build a helper
 * object from a LayerCommand value and call one entry method on it. LAYUNISO is written out in
 * full: it reads the "_LAYISO_STATE" layer state and the handles stored in "AcLayerTools" xdata on
 * the layer-states dictionary, switches to the saved layout, restores the state, deletes it and
 * regenerates the affected layers. The LayerToolsUtils option integers are static, so every
 * instance and command shares them; readDefaultFromRegistry loads them from the user profile and
 * writeDefaultToRegistry stores them back there.
 */
using System;
namespace Autodesk.AutoCAD.LayerTools
{
    using Autodesk.AutoCAD.EditorInput;
    using Autodesk.AutoCAD.ApplicationServices;
    using Autodesk.AutoCAD.DatabaseServices;
    using Autodesk.AutoCAD.Internal;
    using Autodesk.AutoCAD.Runtime;
    using System.Collections;
    using System.Collections.Generic;
    using System.Globalization;
    using System.Collections.Specialized;
    using Application = Autodesk.AutoCAD.ApplicationServices.Core.Application;

    /// <summary>
    /// Static command entry points, each registered in the "LayerToolsCommands" group under the
    /// given global and local names and flags.
    /// </summary>
    public class CoreCommands
    {
        [CommandMethod("LayerToolsCommands", "LAYISO", "LAYISO", CommandFlags.UsePickSet, "LAYISO")]
        public static void LAYISO()
        {
            // The LayerCommand value passed to the constructor tells the shared IsoVpiOffFrz
            // helper which command it is serving.
            IsoVpiOffFrz ISOHelpers = new IsoVpiOffFrz(LayerCommand.LAYISO);
            // Neither SaveLayerState nor IsolateLayer runs when ISOSelecEntity returns false.
            if (ISOHelpers.ISOSelecEntity())
            {
                ISOHelpers.SaveLayerState();
                ISOHelpers.IsolateLayer();
            }
        }

        [CommandMethod("LayerToolsCommands", "LAYUNISO", "LAYUNISO", CommandFlags.Modal, "LAYUNISO")]
        public static void LAYUNISO()
        {
            // Set only after the transaction commits, so any exception thrown before the commit
            // leads to the failure message.
            bool bUnisoed = false;
            Document acDoc = Application.DocumentManager.MdiActiveDocument;
            Editor ed = acDoc.Editor;

            Database acCurDb = acDoc.Database;
            using (Transaction t = acCurDb.TransactionManager.StartTransaction())
            {
                try
                {
                    // When no layer state with this name exists, the try body does nothing and the
                    // command reports failure.
                    if (acCurDb.LayerStateManager.HasLayerState("_LAYISO_STATE"))
                    {
                        ObjectId layerStateDictId = acCurDb.LayerStateManager.LayerStatesDictionaryId(false);
                        DBDictionary layerStatesDict = t.GetObject(layerStateDictId, OpenMode.ForWrite) as DBDictionary;

                        // The AcLayerTools xdata is read by position: entry 1 holds the layout
                        // handle and entry 2 holds a block handle or "0". Each handle is stored as
                        // a hex string, so "1F" parses to 31.
                        TypedValue[] values = layerStatesDict.GetXDataForApplication("AcLayerTools").AsArray();
                        Handle xDataHandle = new Handle(long.Parse((string)(values[1].Value), NumberStyles.HexNumber));

                        ObjectId parentLayoutId = acCurDb.GetObjectId(false, xDataHandle, 0);
                        // Stays ObjectId.Null when entry 2 is "0". The value is passed as the
                        // second argument of RestoreLayerState.
                        ObjectId parentBlockId = ObjectId.Null;

                        if ((string)(values[2].Value) != "0")
                        {
                            Handle xBlockHandle = new Handle(long.Parse((string)(values[2].Value), NumberStyles.HexNumber));
                            parentBlockId = acCurDb.GetObjectId(false, xBlockHandle, 0);
                        }

                        // Replacing the xdata with a buffer that holds only the application name
                        // drops the stored handles. This is why the dictionary was opened
                        // ForWrite.
                        layerStatesDict.XData = new ResultBuffer(new TypedValue((int)DxfCode.ExtendedDataRegAppName, "AcLayerTools"));

                        Layout lOut = t.GetObject(parentLayoutId, OpenMode.ForRead) as Layout;

                        // When BLOCKEDITOR is nonzero the layout is not switched. If the saved
                        // layout isn't already current, the thrown exception is swallowed below,
                        // the transaction is disposed without a commit and the failure message is
                        // shown.
                        if ((short)Application.GetSystemVariable("BLOCKEDITOR") != 0)
                        {
                            if (LayoutManager.Current.CurrentLayout != lOut.LayoutName)
                                throw new System.Exception("Unable to switch layout");
                        }
                        else
                        {
                            // The saved layout is made current before the state is restored.
                            LayoutManager.Current.CurrentLayout = lOut.LayoutName;
                        }

                        // Before the restore runs, this loop collects the ids of layers named in
                        // the saved state, so only those layers are regenerated afterwards.
                        LayerTable acCurLayers = (LayerTable)t.GetObject(acCurDb.LayerTableId, OpenMode.ForRead, false);
                        ArrayList acLayerIdArr = new ArrayList();

                        ArrayList layerStateNames = acCurDb.LayerStateManager.GetLayerStateLayers("_LAYISO_STATE", false);

                        foreach (ObjectId acLayerId in acCurLayers)
                        {
                            LayerTableRecord acLayerTableRecord = t.GetObject(acLayerId, OpenMode.ForRead) as LayerTableRecord;
                            // ArrayList.Contains compares the names with string equality, so the
                            // match is case-sensitive.
                            if (layerStateNames.Contains(acLayerTableRecord.Name))
                                acLayerIdArr.Add(acLayerId);
                        }

                        // Only the on/off, frozen and locked flags and the viewport-freeze flags
                        // are restored. Other layer properties in the state are left as they are.
                        acCurDb.LayerStateManager.RestoreLayerState("_LAYISO_STATE", parentBlockId, 0,
                                                                    LayerStateMasks.On | LayerStateMasks.Frozen | LayerStateMasks.Locked |
                                                                    LayerStateMasks.NewViewport | LayerStateMasks.CurrentViewport);

                        // Deleting the state means a second LAYUNISO finds nothing and reports
                        // failure.
                        acCurDb.LayerStateManager.DeleteLayerState("_LAYISO_STATE");

                        t.Commit();
                        // This is set before the regeneration runs. If RegenLayers throws, the
                        // empty catch swallows it and the success message is still shown.
                        bUnisoed = true;

                        // Regeneration runs after the commit and is skipped when no listed layer
                        // exists in the layer table.
                        if (acLayerIdArr.Count > 0)
                            CoreLayerUtilities.RegenLayers((ObjectId[])acLayerIdArr.ToArray(typeof(ObjectId)),
                                                           CoreLayerUtilities.RegenPending);
                        acLayerIdArr.Clear();
                    }
                }
                catch
                {
                }
            }

            // Only one of the two resource messages is written.
            if (bUnisoed)
            {
                ed.WriteMessage(LocalResources.GetString("IDS_UNISO_SUCCESS"));
                return;
            }
            ed.WriteMessage(LocalResources.GetString("IDS_UNISO_FAILURE"));
        }

        /// <summary>
        /// LAYON is the only command here flagged Transparent, so it can be started while another
        /// command is active.
        /// </summary>
        [CommandMethod("LayerToolsCommands", "LAYON", "LAYON", CommandFlags.Transparent, "LAYON")]
        public static void LAYON()
        {
            CurOnThwLckUlkMch ONHelpers = new CurOnThwLckUlkMch(LayerCommand.LAYON);
            ONHelpers.ON_THWEntity();
        }

        [CommandMethod("LayerToolsCommands", "LAYOFF", "LAYOFF", CommandFlags.Modal, "LAYOFF")]
        public static void LAYOFF()
        {
            IsoVpiOffFrz OFFHelpers = new IsoVpiOffFrz(LayerCommand.LAYOFF);
            // LAYOFF and LAYFRZ call the same method with true. They are told apart only by the
            // LayerCommand given to the constructor.
            OFFHelpers.OFF_FRZSelecEntity(true);
        }

        [CommandMethod("LayerToolsCommands", "LAYCUR", "LAYCUR", CommandFlags.UsePickSet, "LAYCUR")]
        public static void LAYCUR()
        {
            CurOnThwLckUlkMch CURHelpers = new CurOnThwLckUlkMch(LayerCommand.LAYCUR);
            CURHelpers.CURSelecEntity();
        }

        [CommandMethod("LayerToolsCommands", "LAYFRZ", "LAYFRZ", CommandFlags.Modal, "LAYFRZ")]
        public static void LAYFRZ()
        {
            IsoVpiOffFrz FRZHelpers = new IsoVpiOffFrz(LayerCommand.LAYFRZ);
            FRZHelpers.OFF_FRZSelecEntity(true);
        }

        [CommandMethod("LayerToolsCommands", "LAYTHW", "LAYTHW", CommandFlags.Modal, "LAYTHW")]
        public static void LAYTHW()
        {
            CurOnThwLckUlkMch THWHelpers = new CurOnThwLckUlkMch(LayerCommand.LAYTHW);
            THWHelpers.ON_THWEntity(); 
        }

        [CommandMethod("LayerToolsCommands", "LAYLCK", "LAYLCK", CommandFlags.Modal, "LAYLCK")]
        public static void LAYLCK()
        {
            CurOnThwLckUlkMch LCKHelpers = new CurOnThwLckUlkMch(LayerCommand.LAYLCK);
            LCKHelpers.LCK_ULKEntity();
        }

        [CommandMethod("LayerToolsCommands", "LAYULK", "LAYULK", CommandFlags.Modal, "LAYULK")]
        public static void LAYULK()
        {
            CurOnThwLckUlkMch ULKHelpers = new CurOnThwLckUlkMch(LayerCommand.LAYULK);
            ULKHelpers.LCK_ULKEntity();
        }

        [CommandMethod("LayerToolsCommands", "-LAYMCH", "-LAYMCH", CommandFlags.UsePickSet, "-LAYMCH")]
        public static void DASHLAYMCH()
        {
            CurOnThwLckUlkMch MCHHelpers = new CurOnThwLckUlkMch(LayerCommand.LAYMCH);
            // The dash-prefixed commands pass false to their helper entry methods.
            MCHHelpers.MCH_SelectEntity(false);
        }

        /// <summary>
        /// With NoInternalLock the command does not lock the document on its own. The FULLOPEN
        /// check runs before any helper is created.
        /// </summary>
        [CommandMethod("LayerToolsCommands", "-LAYDEL", "-LAYDEL", CommandFlags.NoInternalLock, "-LAYDEL")]
        public static void DASHLAYDEL()
        {
            if (inPartiallyOpenedFile("IDS_LAYDEL_NOPARTIALLYOPEN"))
                return;
            LayerDeleteMergeCommand deleteLayerHelpers = new LayerDeleteMergeCommand(LayerCommand.LAYDEL);
            deleteLayerHelpers.DoCommand(false);
        }

        [CommandMethod("LayerToolsCommands", "-LAYMRG", "-LAYMRG", CommandFlags.NoInternalLock, "-LAYMRG")]
        public static void DASHLAYMRG()
        {
            if (inPartiallyOpenedFile("IDS_LAYMRG_NOPARTIALLYOPEN"))
                return;
            LayerDeleteMergeCommand deleteLayerHelpers = new LayerDeleteMergeCommand(LayerCommand.LAYMRG);
            deleteLayerHelpers.DoCommand(false);
        }

        [CommandMethod("LayerToolsCommands", "-COPYTOLAYER", "-COPYTOLAYER", CommandFlags.UsePickSet, "-COPYTOLAYER")]
        public static void DASHCOPYTOLAYER()
        {
            // Only the constructor is called, and the instance is not kept.
            CopyToLayerCmd cmd = new CopyToLayerCmd(true);
        }

        /// <summary>
        /// NoTileMode keeps CHSPACE from running while TILEMODE is 1, and NoPerspective keeps it
        /// from running in a perspective view.
        /// </summary>
        [CommandMethod("LayerToolsCommands", "CHSPACE", "CHSPACE",
        CommandFlags.Modal | CommandFlags.UsePickSet | CommandFlags.NoPerspective | CommandFlags.NoTileMode | CommandFlags.NoInternalLock, "CHSPACE")]
        public static void CHSPACE()
        {
            string refEditName = Application.GetSystemVariable("REFEDITNAME") as string;
            // A REFEDITNAME that is non-null and not blank means a reference is being edited in
            // place. CHSPACE then prints a message and stops.
            if (refEditName != null && refEditName.Trim().Length != 0)
            {
                Application.DocumentManager.MdiActiveDocument.Editor.WriteMessage(LocalResources.GetString("IDS_CHSPACE_NOREFEDIT") + "\n");
                return;
            }
            ChSpaceCmd cmd = new ChSpaceCmd();
        }

        [CommandMethod("LayerToolsCommands", "-SETBYLAYER", "-SETBYLAYER", CommandFlags.UsePickSet, "-SETBYLAYER")]
        public static void SetBylayer()
        {
            SetByLayerCommand SetByLayHelpers = new SetByLayerCommand(false);
            SetByLayHelpers.SetBylayer();
        }

        /// <summary>
        /// Returns true after printing the resource text for errorMsg when FULLOPEN is 0, meaning
        /// the drawing is only partly open. Callers return right away in that case.
        /// </summary>
        static bool inPartiallyOpenedFile(string errorMsg)
        {
            if ((short)Application.GetSystemVariable("FULLOPEN") == 0)
            {
                Application.DocumentManager.MdiActiveDocument.Editor.WriteMessage(LocalResources.GetString(errorMsg) + "\n");
                return true;
            }
            return false;
        }
    }

    /// <summary>
    /// Exposes the commands as LISP functions named "C:" plus the command name. Each one ignores
    /// its arguments and calls the matching static command.
    /// </summary>
    public class CoreLispCommands
    {
        [LispFunction("C:LAYISO", "LAYISO", "LAYISO")]
        public void LAYISO_LISP(ResultBuffer args)
        {
            CoreCommands.LAYISO();
        }

        [LispFunction("C:LAYUNISO", "LAYUNISO", "LAYUNISO")]
        public void LAYUNISO_LISP(ResultBuffer args)
        {
            CoreCommands.LAYUNISO();
        }

        [LispFunction("C:LAYON", "LAYON", "LAYON")]
        public void LAYON_LISP(ResultBuffer args)
        {
            CoreCommands.LAYON();
        }

        [LispFunction("C:LAYOFF", "LAYOFF", "LAYOFF")]
        public void LAYOFF_LISP(ResultBuffer args)
        {
            CoreCommands.LAYOFF();
        }

        [LispFunction("C:LAYCUR", "LAYCUR", "LAYCUR")]
        public void LAYCUR_LISP(ResultBuffer args)
        {
            CoreCommands.LAYCUR();
        }

        [LispFunction("C:LAYFRZ", "LAYFRZ", "LAYFRZ")]
        public void LAYFRZ_LISP(ResultBuffer args)
        {
            CoreCommands.LAYFRZ();
        }

        [LispFunction("C:LAYTHW", "LAYTHW", "LAYTHW")]
        public void LAYTHW_LISP(ResultBuffer args)
        {
            CoreCommands.LAYTHW();
        }

        [LispFunction("C:LAYLCK", "LAYLCK", "LAYLCK")]
        public void LAYLCK_LISP(ResultBuffer args)
        {
            CoreCommands.LAYLCK();
        }

        [LispFunction("C:LAYULK", "LAYULK", "LAYULK")]
        public void LAYULK_LISP(ResultBuffer args)
        {
            CoreCommands.LAYULK();
        }

        [LispFunction("C:-LAYMCH", "-LAYMCH", "-LAYMCH")]
        public void DASHLAYMCH_LISP(ResultBuffer args)
        {
            CoreCommands.DASHLAYMCH();
        }

        [LispFunction("C:-LAYDEL", "-LAYDEL", "-LAYDEL")]
        public void DASHLAYDEL_LISP(ResultBuffer args)
        {
            CoreCommands.DASHLAYDEL();
        }

        [LispFunction("C:-LAYMRG", "-LAYMRG", "-LAYMRG")]
        public void DASHLAYMRG_LISP(ResultBuffer args)
        {
            CoreCommands.DASHLAYMRG();
        }

        [LispFunction("C:-COPYTOLAYER", "-COPYTOLAYER", "-COPYTOLAYER")]
        public void DASHCOPYTOLAYER_LISP(ResultBuffer args)
        {
            CoreCommands.DASHCOPYTOLAYER();
        }

        [LispFunction("C:CHSPACE", "CHSPACE", "CHSPACE")]
        public void CHSPACE_LISP(ResultBuffer args)
        {
            CoreCommands.CHSPACE();
        }
    }
   
    /// <summary>
    /// Null names are treated as empty strings and then compared with the natural-order comparison
    /// in CoreLayerUtilities. ListLayersToTextScreen uses it to sort.
    /// </summary>
    public class LayerNameCompare : IComparer<string>
    {
        public int Compare(String strValue1, String strValue2)
        {
            if (strValue1 == null)
            {
                strValue1 = "";
            }
            if (strValue2 == null)
            {
                strValue2 = "";
            }
            return CoreLayerUtilities.LayerNameCompareNatural(strValue1, strValue2);
        }
    }

    public class LayerToolsUtils
    {
        /// <summary>
        /// Static option values shared by all instances. These initializers apply until
        /// readDefaultFromRegistry loads stored values. A missing ISO_Vpfreeze key reads as 1, not
        /// the 2 set here.
        /// </summary>
        public static int m_nISOVpState = 2;
        public static int m_nOFFVpFreeze = 0;
        public static int m_nOFFBlockNesting = 1;
        public static int m_nFRZVpFreeze = 1;
        public static int m_nFRZBlockNesting = 1;
        public static int m_nVPILayout = 1;
        public static int m_nVPIBlockNesting = 1;

        /// <summary>
        /// Captured from the active document at construction. m_command selects which options
        /// writeDefaultToRegistry stores.
        /// </summary>
        public Editor m_ed;
        LayerCommand m_command;

        public LayerToolsUtils(LayerCommand command)
        {
            m_ed = Application.DocumentManager.MdiActiveDocument.Editor;
            m_command = command;
        }

        /// <summary>
        /// Advances the given enumerator from its current position and hides only the first keyword
        /// whose GlobalName matches prompt exactly (ordinal, case-sensitive). The enumerator is
        /// left just past that keyword, or at the end if none matched.
        /// </summary>
        public void hidePrompt(IEnumerator enumKwColl, String prompt)
        {
            while (enumKwColl.MoveNext())
            {
                Keyword keyword = (Keyword)enumKwColl.Current;
                if (string.Compare(keyword.GlobalName, prompt, StringComparison.Ordinal) == 0)
                {
                    keyword.Visible = false;
                    break;
                }
            }
        }

        /// <summary>
        /// Linear scan with a case-insensitive ordinal comparison. Elements that aren't strings
        /// become null through "as" and never match a non-null name.
        /// </summary>
        public bool findLayerInArray(ArrayList layerArr, string lay)
        {
            for ( int i=0; i < layerArr.Count; i++)
            {
                if (string.Compare(lay, layerArr[i] as string, StringComparison.OrdinalIgnoreCase) == 0)
                    return true;
            }
            return false;
        }

        /// <summary>
        /// Overload for callers with no open transaction. It starts one on the active drawing and
        /// commits it after the callback returns.
        /// </summary>
        public StringCollection mch_delDialog()
        {
            using (Transaction t = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction())
            {
                StringCollection coll = mch_delDialog(t);
                t.Commit();
                return coll;
            }
        }

        /// <summary>
        /// Set from outside this code. While it is null, both mch_delDialog overloads return an
        /// empty collection.
        /// </summary>
        public static Func<Transaction, LayerCommand, StringCollection> DialogCallback { get; set; }

        public StringCollection mch_delDialog(Transaction t)
        {
            StringCollection deleteList = new StringCollection();
            Func<Transaction, LayerCommand, StringCollection> dlg = DialogCallback;
            if (dlg == null)
                return deleteList;
            return dlg(t, m_command);
        }

        /// <summary>
        /// Asks a Yes/No keyword question. A def of 0 makes "No" the default, and any other value
        /// makes "Yes" the default. The method returns true only for an OK result whose keyword is
        /// exactly "Yes".
        /// </summary>
        public bool getUserResponse(string question, int def)
        {
            PromptKeywordOptions pkOptions;
            pkOptions = new PromptKeywordOptions("\n" + question, "Yes No");
            if (def == 0)
                pkOptions.Keywords.Default = "No";
            else
                pkOptions.Keywords.Default = "Yes";
            PromptResult promptRes;
            // If GetKeywords throws, an error message is printed and the answer is treated as No.
            try
            {
                promptRes = m_ed.GetKeywords(pkOptions);
            }
            catch
            {
                m_ed.WriteMessage("\n" + LocalResources.GetString("IDS_LAYERTOOLS_ERROR_IN_COMMAND"));
                return false;
            }

            if (promptRes.Status == PromptStatus.OK)
            {
                if (string.Compare(promptRes.StringResult, "Yes", StringComparison.Ordinal) == 0)
                    return true;
                return false;
            }
            if (promptRes.Status == PromptStatus.Cancel)
            {
                // On cancel, "\x03" (Ctrl+C) is queued to the document so that the surrounding
                // command is cancelled too.
                m_ed.Document.SendStringToExecute("\x03", true, false, false);
                return false;
            }
            return false;
        }

        /// <summary>
        /// Returns only plain block definitions, leaving out xref, overlay, layout and
        /// xref-dependent records. The records are opened in t and should only be used while t is
        /// open.
        /// </summary>
        public ArrayList getBlockDefs(Transaction t)
        {
            Database acCurDb = Application.DocumentManager.MdiActiveDocument.Database;
            BlockTable acBlkTbl = (BlockTable)t.GetObject(acCurDb.BlockTableId, OpenMode.ForRead);
            BlockTableRecord btr;
            ArrayList btrList = new ArrayList();
            foreach (ObjectId id in acBlkTbl)
            {
                btr = (BlockTableRecord)t.GetObject(id, OpenMode.ForRead);
                if (!btr.IsFromExternalReference && !btr.IsFromOverlayReference && !btr.IsLayout && !btr.IsDependent)
                {
                    btrList.Add(btr);
                }
            }
            return btrList;
        }

        /// <summary>
        /// Returns a two-element list: element 0 holds the plain block definitions, as from
        /// getBlockDefs, and element 1 holds the ObjectIds of every viewport in the layout blocks
        /// other than "*Model_Space".
        /// </summary>
        public ArrayList getBlockDef_ViewportList(Transaction t,
                                                    StringCollection layersSelected, ref int vpToBeChanged)
        {
            Database acCurDb = Application.DocumentManager.MdiActiveDocument.Database;
            BlockTable acBlkTbl = (BlockTable)t.GetObject(acCurDb.BlockTableId, OpenMode.ForRead);
            BlockTableRecord btr;
            ArrayList btrList = new ArrayList();
            ArrayList modelViewports = new ArrayList();
            ArrayList allViewports = new ArrayList();
            ArrayList returnList = new ArrayList();

            foreach (ObjectId id in acBlkTbl)
            {
                btr = (BlockTableRecord)t.GetObject(id, OpenMode.ForRead);
                if (!btr.IsFromExternalReference && !btr.IsFromOverlayReference && !btr.IsLayout && !btr.IsDependent)
                {
                    btrList.Add(btr);
                }
                // Layout blocks other than "*Model_Space" are the paper-space layouts. They are
                // kept so their viewports can be collected below.
                if (btr.IsLayout && string.Compare(btr.Name, "*Model_Space", StringComparison.Ordinal) != 0)
                {
                    modelViewports.Add(btr);
                }
            }

            // Counting happens only when vpToBeChanged is 0 or less on entry, and despite the name
            // every matching viewport adds one. For example, starting from 0 with three viewports
            // on selected layers gives 3, while starting from 5 leaves it at 5.
            bool firstMatchWins = (vpToBeChanged <= 0);

            foreach (BlockTableRecord b in modelViewports)
            {
                btr = (BlockTableRecord)t.GetObject(b.ObjectId, OpenMode.ForRead);
                foreach (ObjectId id in btr)
                {
                    DBObject dbObj = t.GetObject(id, OpenMode.ForRead);
                    if (dbObj is Viewport)
                    {
                        allViewports.Add(id);
                        if (firstMatchWins)
                        {
                            Entity cd = (Entity)dbObj;
                            LayerTableRecord ltrec = (LayerTableRecord)t.GetObject(cd.LayerId, OpenMode.ForRead, false);
                            // StringCollection.Contains is case-sensitive, so a layer name must
                            // match its entry in layersSelected exactly.
                            if (layersSelected.Contains(ltrec.Name))
                                vpToBeChanged += 1;
                        }
                    }
                }
            }

            returnList.Add(btrList);
            returnList.Add(allViewports);
            return returnList;
        }

        /// <summary>
        /// Does nothing when HostApplicationServices.Current is null. Each key missing from
        /// Dialogs/LayerTools reads as 1. The (int) unboxing means each stored value must be an
        /// int.
        /// </summary>
        public void readDefaultFromRegistry()
        {
            try
            {
                if (HostApplicationServices.Current != null)
                {
                    IConfigurationSection RegAdminDialogs = Application.UserConfigurationManager.OpenCurrentProfile().OpenSubsection("Dialogs");
                    if (RegAdminDialogs.ContainsSubsection("LayerTools"))
                    {
                        IConfigurationSection configLayerToolsOpt = RegAdminDialogs.OpenSubsection("LayerTools");

                        m_nISOVpState = (int)configLayerToolsOpt.ReadProperty("ISO_Vpfreeze", 1);
                        m_nOFFVpFreeze = (int)configLayerToolsOpt.ReadProperty("OFF_Vpfreeze", 1);
                        m_nOFFBlockNesting = (int)configLayerToolsOpt.ReadProperty("OFF_BlockNesting", 1);
                        m_nFRZVpFreeze = (int)configLayerToolsOpt.ReadProperty("FRZ_Vpfreeze", 1);
                        m_nFRZBlockNesting = (int)configLayerToolsOpt.ReadProperty("FRZ_BlockNesting", 1);
                        m_nVPILayout = (int)configLayerToolsOpt.ReadProperty("VPI_Layout", 1);
                        m_nVPIBlockNesting = (int)configLayerToolsOpt.ReadProperty("VPI_BlockNesting", 1);
                    }
                    else
                    {
                        // When the LayerTools subsection is missing, it is created and only the
                        // options belonging to m_command are written with their current values.
                        writeDefaultToRegistry();
                    }
                }
            }
            catch
            {
                // The message is printed and the exception is rethrown, so callers still see the
                // failure.
                m_ed.WriteMessage("\n" + LocalResources.GetString("IDS_LAYERTOOLS_REGISTRY_ACCESS_PROBLEM"));
                throw;
            }
        }

        public void writeDefaultToRegistry()
        {
            try
            {
                if (HostApplicationServices.Current != null)
                {
                    IConfigurationSection RegAdminDialogs = Application.UserConfigurationManager.OpenCurrentProfile().OpenSubsection("Dialogs");
                    IConfigurationSection configLayerToolsOpt;
                    if (RegAdminDialogs.ContainsSubsection("LayerTools"))
                    {
                        configLayerToolsOpt = RegAdminDialogs.OpenSubsection("LayerTools");
                    }
                    else
                    {
                        configLayerToolsOpt = RegAdminDialogs.CreateSubsection("LayerTools");
                    }
                    // LAYON, LAYCUR and any command not listed write nothing, though a missing
                    // subsection has still been created.
                    switch (m_command)
                    {
                        case LayerCommand.LAYON:
                        case LayerCommand.LAYCUR:
                            break;
                        case LayerCommand.LAYISO:
                            configLayerToolsOpt.WriteProperty("ISO_Vpfreeze", m_nISOVpState);
                            break;
                        case LayerCommand.LAYOFF:
                            configLayerToolsOpt.WriteProperty("OFF_Vpfreeze", m_nOFFVpFreeze);
                            configLayerToolsOpt.WriteProperty("OFF_BlockNesting", m_nOFFBlockNesting);
                            break;
                        case LayerCommand.LAYFRZ:
                            configLayerToolsOpt.WriteProperty("FRZ_Vpfreeze", m_nFRZVpFreeze);
                            configLayerToolsOpt.WriteProperty("FRZ_BlockNesting", m_nFRZBlockNesting);
                            break;
                        case LayerCommand.LAYVPI:
                            configLayerToolsOpt.WriteProperty("VPI_Layout", m_nVPILayout);
                            configLayerToolsOpt.WriteProperty("VPI_BlockNesting", m_nVPIBlockNesting);
                            break;
                    }
                }
            }
            catch
            {
                m_ed.WriteMessage("\n" + LocalResources.GetString("IDS_LAYERTOOLS_REGISTRY_ACCESS_PROBLEM"));
                throw;
            }
        }

        /// <summary>
        /// Prompts for a wildcard pattern, where empty input means "*". It then lists matching
        /// layer names in natural sort order, excluding names that contain '|'. CoreUtils.TextScr
        /// is called before and after the listing.
        /// </summary>
        public static void ListLayersToTextScreen()
        {
            Database acCurDb = Application.DocumentManager.MdiActiveDocument.Database;
            Autodesk.AutoCAD.DatabaseServices.TransactionManager acTransMan = acCurDb.TransactionManager;
            Editor acDocEd = Application.DocumentManager.MdiActiveDocument.Editor;

            PromptStringOptions promptOpts = new PromptStringOptions(LocalResources.GetString("IDS_UTILS_ENTERLAYERNAME"));
            promptOpts.AllowSpaces = true;
            PromptResult promptRes = acDocEd.GetString(promptOpts);

            string pattern;
            if (promptRes.StringResult == "")
                pattern = "*";
            else
                pattern = promptRes.StringResult;

            List<string> LayersArr = new List<string>();
            CoreUtils.TextScr();
            using (Transaction acTrans = acTransMan.StartTransaction())
            {
                //Open the Layer table for read
                LayerTable acLyrTbl =
                acTrans.GetObject(acCurDb.LayerTableId,
                                            OpenMode.ForRead) as LayerTable;
                foreach (ObjectId acObjId in acLyrTbl)
                {
                    LayerTableRecord acLyrTblRec =
                    acTrans.GetObject(acObjId, OpenMode.ForRead) as LayerTableRecord;
                    // The '|' test leaves out names such as "XREF|WALLS" before the wildcard match
                    // is tried.
                    if ((acLyrTblRec.Name.IndexOf('|') == -1) && CoreUtils.WcMatch(acLyrTblRec.Name, pattern))
                    {
                        LayersArr.Add(acLyrTblRec.Name);
                    }
                }
                LayersArr.Sort(new LayerNameCompare());
                foreach (string str in LayersArr)
                {
                    acDocEd.WriteMessage(str + "\n");
                }
                // A message is printed instead of a list when nothing matched.
                if (LayersArr.Count == 0)
                {
                    acDocEd.WriteMessage(LocalResources.GetString("IDS_COPYTOLAYER_NONAMESFOUND") + "\n");
                }
            }
            CoreUtils.TextScr();
        }
    }

    /// <summary>
    /// The ResourceManager is created on the first GetObject call and reused afterwards. Lookups
    /// always use the invariant culture, whatever the UI culture is.
    /// </summary>
    class GlobalResources
    {
        static System.Resources.ResourceManager rm_ = null;

        public static object GetObject(string name)
        {
            if (rm_ == null)
                rm_ = new System.Resources.ResourceManager(typeof(GlobalResources));
            return rm_.GetObject(name, System.Globalization.CultureInfo.InvariantCulture);
        }
    }
}
