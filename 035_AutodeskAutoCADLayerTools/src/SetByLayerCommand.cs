/*
 * Resets chosen properties of selected entities to ByLayer: color, linetype, lineweight,
 * transparency, material and, in named plot style drawings, plot style. The constructor loads the
 * SETBYLAYERMODE bit field into m_Flags. SetBylayer then runs a selection prompt where keyword
 * input opens a dialog or a keyword loop that toggles those flags, asks two Yes/No questions,
 * writes the flags back and edits entities inside one transaction. ChangeEntityToByLayer recurses
 * into block definitions and attributes. Counters record top-level results, and DisplayFinalStatus
 * turns them into a message.
 */
using System;
using System.Collections;
using System.Collections.Specialized;

using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Internal;
using Autodesk.AutoCAD.Colors;
using AcAp = Autodesk.AutoCAD.ApplicationServices.Core.Application;

namespace Autodesk.AutoCAD.LayerTools
{
    public class SetByLayerCommand
    {
        /// <summary>
        /// Chooses between the dialog and the command-line keyword loop when keyword input arrives
        /// during selection.
        /// </summary>
        private bool m_useDialog;

        private Editor m_editor;
        /// <summary>
        /// Kept from SetBylayer so that ChangePropertiesToByLayer can walk the selected objects
        /// later.
        /// </summary>
        private PromptSelectionResult m_selset;
        /// <summary>
        /// Held as a field so that recursive ChangeEntityToByLayer calls open objects in the same
        /// transaction; it is only valid inside the using block of ChangePropertiesToByLayer.
        /// </summary>
        private Transaction m_trans;

        /// <summary>
        /// True when the drawing uses named plot styles (PlotStyleMode false); the plot style flag
        /// only takes effect then.
        /// </summary>
        private bool m_NamedPlotStyles;

        /// <summary>
        /// Eight flags indexed by the static ints below; index i matches bit 1 &lt;&lt; i of
        /// SETBYLAYERMODE, e.g. ChangePlotStyle at index 4 is 0x10 and ChangeTransparency at index
        /// 7 is 0x80.
        /// </summary>
        private BitArray m_Flags;
        private static int ChangeColor = 0;
        private static int ChangeLinetype = 1;
        private static int ChangeLineWeight = 2;
        private static int ChangeMaterial = 3;
        private static int ChangePlotStyle = 4;
        private static int ChangeByBlock = 5;
        private static int TraverseIntoBlocks = 6;
        private static int ChangeTransparency = 7;
        private static int NumBitFlags = 8;

        internal const string PropsToChangeKeywords = "Color LType LWeight Transparency Material PStyle";
        /// <summary>
        /// SettingsCli compares these names against the keyword prompt result to decide which flag
        /// to flip.
        /// </summary>
        internal const string ColorKW           = "Color";
        internal const string LTypeKW           = "LType";
        internal const string LWeightKW         = "LWeight";
        internal const string TransparencyKW    = "Transparency";
        internal const string MaterialKW        = "Material";
        internal const string PStyleKW          = "PStyle";

        /// <summary>
        /// Used by both Yes/No prompts, whose default keyword mirrors the current flag.
        /// </summary>
        internal const string YesNoKeywords = "Yes No";
        internal const string YesKW = "Yes";
        internal const string NoKW = "No";

        internal const string SettingsKW = "Settings";

        /// <summary>
        /// Material and plot style are compared and assigned as names, and these two values mark
        /// the layer- and block-inherited cases.
        /// </summary>
        internal const string MaterialByLayerName   = "ByLayer";
        internal const string MaterialByBlockName   = "ByBlock";
        internal const string PlotStyleByLayerName  = "ByLayer";
        internal const string PlotStyleByBlockName  = "ByBlock";

        /// <summary>
        /// Only entities at depth 0 are counted, so entities reached inside block definitions never
        /// add to these totals.
        /// </summary>
        private int m_ObjectsChanged;
        private int m_ObjectsLocked;
        private int m_ObjectsUnchanged;

        /// <summary>
        /// Names of block definitions already walked in this command run, so a definition
        /// referenced many times is processed once.
        /// </summary>
        private StringCollection m_TraversedBlocks;
        /// <summary>
        /// Above zero while entities inside a block definition are being processed; it stops nested
        /// entities from touching the counters.
        /// </summary>
        private short m_TraversingBlockDepth;

        /// <summary>
        /// Set once any traversed block reference reports a change; it makes the commit request a
        /// regen on undo.
        /// </summary>
        private bool m_blockDefsEdited;

        /// <summary>
        /// Factory for the settings dialog; when it is null, keyword input in dialog mode does
        /// nothing.
        /// </summary>
        public static Func<ISetByLayerSettingsDialog> CreateSettingsDialogCallback { get; set; }

        /// <summary>
        /// Drives the whole command; it returns early with nothing stored if the selection is not
        /// OK or either Yes/No prompt is cancelled.
        /// </summary>
        public void SetBylayer()
        {
            PromptSelectionOptions selOptions = new PromptSelectionOptions();
            // Objects outside the current space, on locked layers, or paper space viewports are
            // filtered out at selection time.
            selOptions.RejectObjectsFromNonCurrentSpace = true;
            selOptions.RejectObjectsOnLockedLayers = true;
            selOptions.RejectPaperspaceViewport = true;
            // The localized keywords come from resources, and the global keyword is Settings.
            selOptions.SetKeywords(
                LocalResources.GetString("SETBYLAYER_SELECTION_LOCAL_KEYWORDS"),
                SetByLayerCommand.SettingsKW);
            selOptions.MessageForAdding = LocalResources.GetString("SETBYLAYER_SELECTION_PROMPT");

            // Runs on each keyword entered during selection and may change m_Flags before the
            // selection completes.
            selOptions.KeywordInput += selOptions_PropertiesToChange;

            // Shows the current properties before prompting, so the user can tell whether Settings
            // is needed.
            DisplayStatus();

            // Do the selection
            m_selset = m_editor.GetSelection(selOptions);

            // Proceed if the selection was really made...
            if (m_selset.Status == PromptStatus.OK)
            {			    
                // ByBlock and traversal flags alone don't count as work, and the plot style flag
                // only counts in named plot style drawings.
                if (!m_Flags[ChangeColor] &&
                        !m_Flags[ChangeLinetype] &&
                        !m_Flags[ChangeLineWeight] &&
                        !m_Flags[ChangeMaterial] &&
                        !m_Flags[ChangeTransparency] &&
                    (!m_NamedPlotStyles ||
                        !m_Flags[ChangePlotStyle]))
                {
                    m_editor.WriteMessage("\n" + LocalResources.GetString("SETBYLAYER_FINALSTATS_NOTHINGTOCHANGE"));
                    // The mode is still stored so that toggles made through Settings persist even
                    // when nothing is to be changed.
                    StoreSetByLayerMode();
                }
                else
                {
					// Cancelling at either prompt leaves SETBYLAYERMODE and the drawing untouched.
					if (!GetByBlockToggle())
                        return;

                    if (!GetBlockTraversalToggle())
                        return;

                    // The mode is stored before editing begins, so the answers persist even if
                    // editing fails.
                    StoreSetByLayerMode();

                    ChangePropertiesToByLayer();

                    DisplayFinalStatus();
                }
            }
		}

        /// <summary>
        /// Requires an active document, since the editor and database are read from it straight
        /// away.
        /// </summary>
        public SetByLayerCommand(bool useDialog)
        {
            m_editor = AcAp.DocumentManager.MdiActiveDocument.Editor;
            m_useDialog = useDialog;

            Database db = AcAp.DocumentManager.MdiActiveDocument.Database;
            // PlotStyleMode true means color-dependent plot styles, so the value is inverted to
            // get named mode.
            m_NamedPlotStyles = !db.PlotStyleMode;

            m_Flags = new BitArray(NumBitFlags);

            // The flags must be loaded here, because SetBylayer shows them before any prompt.
            CaptureCurrentSetByLayerMode();

            m_ObjectsChanged = 0;
            m_ObjectsLocked = 0;
            m_ObjectsUnchanged = 0;

            m_TraversedBlocks = new StringCollection();
            m_TraversingBlockDepth = 0;

            m_blockDefsEdited = false;
        }

        /// <summary>
        /// Each bit tests one flag, e.g. a value of 0x45 (0x40 | 0x04 | 0x01) turns on color,
        /// lineweight and traversal and turns off the rest.
        /// </summary>
        private void CaptureCurrentSetByLayerMode()
        {
            int setByLayerModebitField = Convert.ToInt32(AcAp.GetSystemVariable("SETBYLAYERMODE"));
            m_Flags[ChangeColor]            = (setByLayerModebitField & 0x01) != 0x00;
            m_Flags[ChangeLinetype]         = (setByLayerModebitField & 0x02) != 0x00;
            m_Flags[ChangeLineWeight]       = (setByLayerModebitField & 0x04) != 0x00;
            m_Flags[ChangeMaterial]         = (setByLayerModebitField & 0x08) != 0x00;
            m_Flags[ChangePlotStyle]        = (setByLayerModebitField & 0x10) != 0x00;
            m_Flags[ChangeByBlock]          = (setByLayerModebitField & 0x20) != 0x00;
            m_Flags[TraverseIntoBlocks]     = (setByLayerModebitField & 0x40) != 0x00;
            m_Flags[ChangeTransparency]     = (setByLayerModebitField & 0x80) != 0x00;
        }

        /// <summary>
        /// Rebuilds the bit field from the flags, the reverse of CaptureCurrentSetByLayerMode; the
        /// system variable is only written when the value differs.
        /// </summary>
        private void StoreSetByLayerMode()
        {
            int setByLayerModebitField = 0x00;
            if (m_Flags[ChangeColor])           setByLayerModebitField |= 0x01;
            if (m_Flags[ChangeLinetype])        setByLayerModebitField |= 0x02;
            if (m_Flags[ChangeLineWeight])      setByLayerModebitField |= 0x04;
            if (m_Flags[ChangeMaterial])        setByLayerModebitField |= 0x08;
            if (m_Flags[ChangePlotStyle])       setByLayerModebitField |= 0x10;
            if (m_Flags[ChangeByBlock])         setByLayerModebitField |= 0x20;
            if (m_Flags[TraverseIntoBlocks])    setByLayerModebitField |= 0x40;
            if (m_Flags[ChangeTransparency])    setByLayerModebitField |= 0x80;
            if (Convert.ToInt32(AcAp.GetSystemVariable("SETBYLAYERMODE")) != setByLayerModebitField)
                AcAp.SetSystemVariable("SETBYLAYERMODE", setByLayerModebitField);
        }

        /// <summary>
        /// Appends one localized name per enabled property to a heading; a plot style flag left set
        /// in a color-dependent drawing is not listed.
        /// </summary>
        private void DisplayStatus()
        {
            string outStr = LocalResources.GetString("SETBYLAYER_CURRENTPROPS_MESSAGE");

            if (m_Flags[ChangeColor])
                outStr += LocalResources.GetString("SETBYLAYER_PROPERTIES_COLOR");
            if (m_Flags[ChangeLinetype])
                outStr += LocalResources.GetString("SETBYLAYER_PROPERTIES_LINETYPE");
            if (m_Flags[ChangeLineWeight])
                outStr += LocalResources.GetString("SETBYLAYER_PROPERTIES_LINEWEIGHT");
            if (m_Flags[ChangeTransparency])
                outStr += LocalResources.GetString("SETBYLAYER_PROPERTIES_TRANSPARENCY");
            if (m_Flags[ChangeMaterial])
                outStr += LocalResources.GetString("SETBYLAYER_PROPERTIES_MATERIAL");
            if (m_NamedPlotStyles && m_Flags[ChangePlotStyle])
                outStr += LocalResources.GetString("SETBYLAYER_PROPERTIES_PLOTSTYLE");

            m_editor.WriteMessage("\n" + outStr);
        }

        /// <summary>
        /// Color-dependent drawings get a prompt without PStyle and a different message, so plot
        /// style cannot be toggled there.
        /// </summary>
        private void SettingsCli()
        {
            string str;
            string keywords = "Color LType LWeight Transparency Material";
            if (m_NamedPlotStyles)
            {
                str = "SETBYLAYER_PROPSTOCHANGE_PROMPT";
                keywords += " " + PStyleKW;
            }
            else
                str = "SETBYLAYER_PROPSTOCHANGE_CTB_PROMPT";

            // Repeats until the keyword prompt returns anything other than OK; AllowNone lets
            // empty input end the loop, as cancel does.
            while (true)
            {
                DisplayStatus();
                m_editor.WriteMessage("\n");

                PromptKeywordOptions pkeyopt = new PromptKeywordOptions(
                    LocalResources.GetString(str),
                    keywords);
                pkeyopt.AllowNone = true;
                PromptResult pr = m_editor.GetKeywords(pkeyopt);

                if (pr.Status != PromptStatus.OK)
                    return;

                // Each keyword flips its flag, so entering Color twice leaves color as it was.
                switch (pr.StringResult)
                {
                case ColorKW :
                    m_Flags[ChangeColor] = !m_Flags[ChangeColor];
                    break;
                case LTypeKW :
                    m_Flags[ChangeLinetype] = !m_Flags[ChangeLinetype];
                    break;
                case LWeightKW :
                    m_Flags[ChangeLineWeight] = !m_Flags[ChangeLineWeight];
                    break;
                case TransparencyKW:
                    m_Flags[ChangeTransparency] = !m_Flags[ChangeTransparency];
                    break;
                case MaterialKW :
                    m_Flags[ChangeMaterial] = !m_Flags[ChangeMaterial];
                    break;
                case PStyleKW :
                    m_Flags[ChangePlotStyle] = !m_Flags[ChangePlotStyle];
                    break;
                }
            }
        }

        /// <summary>
        /// Copies the flags into a new dialog, shows it, and copies the toggles back only when Show
        /// returns true; otherwise the flags stay unchanged.
        /// </summary>
        private void selOptions_PropertiesToChange(object sender, SelectionTextInputEventArgs e)
        {
            if (m_useDialog)
            {
                if (CreateSettingsDialogCallback is null)
                    return;
                ISetByLayerSettingsDialog dlog = CreateSettingsDialogCallback();
                dlog.ColorToggle = m_Flags[ChangeColor];
                dlog.LinetypeToggle = m_Flags[ChangeLinetype];
                dlog.LineweightToggle = m_Flags[ChangeLineWeight];
                dlog.TransparencyToggle = m_Flags[ChangeTransparency];
                dlog.MaterialToggle = m_Flags[ChangeMaterial];
                dlog.PlotStyleToggle = m_Flags[ChangePlotStyle];
                // In color-dependent drawings the plot style toggle is shown off and disabled.
                if (!m_NamedPlotStyles)
                {
                    dlog.PlotStyleToggle = false;
                    dlog.DisablePlotStyleToggle();
                }

                if (dlog.Show())
                {
                    m_Flags[ChangeColor] = dlog.ColorToggle;
                    m_Flags[ChangeLinetype] = dlog.LinetypeToggle;
                    m_Flags[ChangeLineWeight] = dlog.LineweightToggle;
                    m_Flags[ChangeTransparency] = dlog.TransparencyToggle;
                    m_Flags[ChangeMaterial] = dlog.MaterialToggle;
                    // The plot style flag is not read back in color-dependent drawings, so the
                    // stored bit survives the forced false shown in the dialog.
                    if (m_NamedPlotStyles)
                        m_Flags[ChangePlotStyle] = dlog.PlotStyleToggle;
                    DisplayStatus();
                }
            }
            else
            {
                SettingsCli();
            }
        }

        /// <summary>
        /// Returns false only when the prompt ends with neither None nor OK, which stops the
        /// command; None keeps the current flag.
        /// </summary>
        private bool GetByBlockToggle()
        {
            PromptKeywordOptions pkeyopt = new PromptKeywordOptions(
                "\n" +
                LocalResources.GetString("SETBYLAYER_CHANGEBYBLOCK_PROMPT"),
                YesNoKeywords);
            pkeyopt.AllowNone = true;
            pkeyopt.AllowArbitraryInput = false;
            // The default keyword mirrors the stored flag, so the previous answer is offered
            // again.
            pkeyopt.Keywords.Default = m_Flags[ChangeByBlock] ? YesKW : NoKW;
            PromptResult pr = m_editor.GetKeywords(pkeyopt);

            if (pr.Status == PromptStatus.None)
                return true;

            if (pr.Status != PromptStatus.OK)
                return false;

            switch (pr.StringResult)
            {
                case YesKW:
                    m_Flags[ChangeByBlock] = true;
                    break;
                case NoKW:
                    m_Flags[ChangeByBlock] = false;
                    break;
            }

            return true;
        }

        /// <summary>
        /// Same pattern as GetByBlockToggle, applied to the block traversal flag.
        /// </summary>
        private bool GetBlockTraversalToggle()
        {
            PromptKeywordOptions pkeyopt = new PromptKeywordOptions(
                "\n" +
                LocalResources.GetString("SETBYLAYER_INCLUDEBLOCKS_PROMPT"),
                YesNoKeywords);
            pkeyopt.AllowNone = true;
            pkeyopt.AllowArbitraryInput = false;
            pkeyopt.Keywords.Default = m_Flags[TraverseIntoBlocks] ? YesKW : NoKW;
            PromptResult pr = m_editor.GetKeywords(pkeyopt);

            if (pr.Status == PromptStatus.None)
                return true;

            if (pr.Status != PromptStatus.OK)
                return false;

            switch (pr.StringResult)
            {
            case YesKW:
                m_Flags[TraverseIntoBlocks] = true;
                break;
            case NoKW:
                m_Flags[TraverseIntoBlocks] = false;
                break;
            }

            return true;
        }

        /// <summary>
        /// All edits happen in one transaction; disposing it uncommitted, e.g. after an exception,
        /// discards every change.
        /// </summary>
        private void ChangePropertiesToByLayer()
        {
            Editor ed = AcAp.DocumentManager.MdiActiveDocument.Editor;
            Database db = AcAp.DocumentManager.MdiActiveDocument.Database;
            using (m_trans = db.TransactionManager.StartTransaction())
            {
                foreach (SelectedObject so in m_selset.Value)
                {
                    // Objects are opened for read; ChangeEntityToByLayer upgrades them itself.
                    Entity ent = m_trans.GetObject(so.ObjectId, OpenMode.ForRead) as Entity;
                    ChangeEntityToByLayer(ent);
                }
                // Set after traversal edited block contents, so undoing the command also
                // regenerates the display.
                if (m_blockDefsEdited)
                    CoreUtils.SetUndoRequiresRegen(db);
                m_trans.Commit();
            }
        }

        /// <summary>
        /// Returns whether the entity, or for a block reference anything inside it or its
        /// attributes, changed; counters are only updated at depth 0.
        /// </summary>
        private bool ChangeEntityToByLayer(Entity ent)
        {
            Database db = AcAp.DocumentManager.MdiActiveDocument.Database;
            bool entityChanged = false;

            LayerTableRecord layer = m_trans.GetObject(ent.LayerId, OpenMode.ForRead) as LayerTableRecord;
            // Entities on locked layers are skipped; only top-level ones count as locked.
            if (layer.IsLocked)
            {
                if (m_TraversingBlockDepth == 0)
                    m_ObjectsLocked++;
                return false;
            }

            // We are about to update the entity
            ent.UpgradeOpen();

			// Values already ByLayer are left alone, and ByBlock values are only replaced when
			// ChangeByBlock is set; the same rule holds for every property below.
			if (m_Flags[ChangeColor] && !ent.Color.IsByLayer)
			{
				if (m_Flags[ChangeByBlock] || !ent.Color.IsByBlock)
				{
                    // Color index 256 with ColorMethod.ByLayer is the ByLayer color.
                    ent.Color = Color.FromColorIndex(ColorMethod.ByLayer, 256);
					entityChanged = true;
				}
			}

            // Linetypes are compared by object id against the database's ByLayer and ByBlock
            // linetype records.
            if (m_Flags[ChangeLinetype] && ent.LinetypeId != db.ByLayerLinetype)
            {
				if (m_Flags[ChangeByBlock] || ent.LinetypeId != db.ByBlockLinetype)
				{
					ent.LinetypeId = db.ByLayerLinetype;
					entityChanged = true;
				}
            }

            if (m_Flags[ChangeLineWeight] && ent.LineWeight != LineWeight.ByLayer)
            {
				if (m_Flags[ChangeByBlock] || ent.LineWeight != LineWeight.ByBlock)
				{
		            ent.LineWeight = LineWeight.ByLayer;
					entityChanged = true;
				}
            }

            // The same rule as the other properties, written as one condition.
            if (m_Flags[ChangeTransparency] &&
                    !ent.Transparency.IsByLayer &&
					(m_Flags[ChangeByBlock] || !ent.Transparency.IsByBlock))
			{
                ent.Transparency = new Transparency(TransparencyMethod.ByLayer);
				entityChanged = true;
			}

            if (m_Flags[ChangeMaterial] && ent.Material != MaterialByLayerName)
            {
				if (m_Flags[ChangeByBlock] || ent.Material != MaterialByBlockName)
				{
					ent.Material = MaterialByLayerName;
					entityChanged = true;
				}
            }

            // Plot style names are only handled in named plot style drawings.
            if (m_NamedPlotStyles && m_Flags[ChangePlotStyle] && ent.PlotStyleName != PlotStyleByLayerName)
            {
				if (m_Flags[ChangeByBlock] || ent.PlotStyleName != PlotStyleByBlockName)
				{
					ent.PlotStyleName = PlotStyleByLayerName;
					entityChanged = true;
				}
            }

            // Only block references are traversed; other entities finish after their own
            // properties.
            if (m_Flags[TraverseIntoBlocks])
            {
                BlockReference blockRef = ent as BlockReference;
                if (blockRef != null)
                {
                    BlockTableRecord blockDef = m_trans.GetObject(blockRef.BlockTableRecord, OpenMode.ForRead) as BlockTableRecord;
                    // External, overlay and dependent definitions are not walked, nor are
                    // definitions already visited in this run.
                    if (!blockDef.IsFromExternalReference &&
                        !blockDef.IsFromOverlayReference &&
                        !blockDef.IsDependent &&
                        !m_TraversedBlocks.Contains(blockDef.Name))
                    {
                        // Recording the name before recursing means a nested reference to the same
                        // definition is not walked again.
                        m_TraversedBlocks.Add(blockDef.Name);

                        // We are about to update entities within the block definition
                        blockDef.UpgradeOpen();

                        foreach (ObjectId id in blockDef)
                        {
                            Entity innerEnt = m_trans.GetObject(id, OpenMode.ForRead) as Entity;
                            // Raising the depth keeps nested entities out of the top-level
                            // counters.
                            m_TraversingBlockDepth++;
                            if (ChangeEntityToByLayer(innerEnt))
                                entityChanged = true;
                            m_TraversingBlockDepth--;
                        }
                    }

                    // Always traverse through the attributes potentially
                    // contained by a block reference
                    
                    foreach (ObjectId attId in blockRef.AttributeCollection)
                    {
                        // This runs even when the definition was skipped above, because attributes
                        // belong to the reference and not to the definition.
                        Entity attEnt = m_trans.GetObject(attId, OpenMode.ForRead) as Entity;
                        if (ChangeEntityToByLayer(attEnt))
                            entityChanged = true;
                    }

                    // Refresh the block references, if required

                    if (entityChanged)
                    {
                        // entityChanged also covers the reference's own property changes, so the
                        // refresh happens in that case too.
                        m_blockDefsEdited = true;
                        foreach (ObjectId id in blockDef.GetBlockReferenceIds(false, false))
                        {
                            // The call opens each reference for write, skips erased ones and
                            // forces open those on locked layers, so every reference picks up the
                            // edited definition.
                            BlockReference blockRefer = m_trans.GetObject(id, OpenMode.ForWrite, false, true)
                                as BlockReference;
                            blockRefer.RecordGraphicsModified(true);
                        }													
                    }
                }
            }

            // Update the summary information

            if (entityChanged)
            {
                // Nested calls return their result without counting, so each top-level entity adds
                // to exactly one of the counters.
                if (m_TraversingBlockDepth == 0)
                    m_ObjectsChanged++;
            }
            else
            {
                if (m_TraversingBlockDepth == 0)
                    m_ObjectsUnchanged++;
            }

            return entityChanged;
        }

        /// <summary>
        /// Picks a message by pluralization of the two counts; e.g. 3 changed and 0 unchanged gives
        /// MESSAGE_N formatted with 3, and 1 changed with 4 unchanged gives MESSAGE_1xN with 4.
        /// </summary>
        private void DisplayFinalStatus()
        {
            // Zero changes wins regardless of the unchanged count; together the branches below
            // cover every combination with at least one change.
            if (m_ObjectsChanged == 0)
            {
                m_editor.WriteMessage(
                    "\n" +
                    LocalResources.GetString("SETBYLAYER_FINALSTATS_NOCHANGES"));
                return;
            }
            else if (m_ObjectsChanged == 1 && m_ObjectsUnchanged == 0)
            {
                m_editor.WriteMessage(
                    "\n" +
                    LocalResources.GetString("SETBYLAYER_FINALSTATS_MESSAGE_1"));
                return;
            }
            else if (m_ObjectsChanged > 1 && m_ObjectsUnchanged == 0)
            {
                m_editor.WriteMessage(
                    "\n" +
                    LocalResources.GetString("SETBYLAYER_FINALSTATS_MESSAGE_N"),
                    new Object[1] { m_ObjectsChanged });
                return;
            }
            else if (m_ObjectsChanged == 1 && m_ObjectsUnchanged == 1)
            {
                m_editor.WriteMessage(
                    "\n" +
                    LocalResources.GetString("SETBYLAYER_FINALSTATS_MESSAGE_1x1"));
                return;
            }
            else if (m_ObjectsChanged == 1 && m_ObjectsUnchanged > 1)
            {
                m_editor.WriteMessage(
                    "\n" +
                    LocalResources.GetString("SETBYLAYER_FINALSTATS_MESSAGE_1xN"),
                    new Object[1] { m_ObjectsUnchanged });
                return;
            }
            else if (m_ObjectsChanged > 1 && m_ObjectsUnchanged == 1)
            {
                m_editor.WriteMessage(
                    "\n" +
                    LocalResources.GetString("SETBYLAYER_FINALSTATS_MESSAGE_Nx1"),
                    new Object[1] { m_ObjectsChanged });
                return;
            }
            else if (m_ObjectsChanged > 1 && m_ObjectsUnchanged > 1)
            {
                m_editor.WriteMessage(
                    "\n" +
                    LocalResources.GetString("SETBYLAYER_FINALSTATS_MESSAGE_NxN"),
                    new Object[2] { m_ObjectsChanged, m_ObjectsUnchanged });
                return;
            }
        }
    }
}
