using System;
using System.Collections;
using System.Collections.Generic;
using System.Text;
using System.Collections.Specialized;
using System.Globalization;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Internal;
using AcApp = Autodesk.AutoCAD.ApplicationServices.Core.Application;
using Exception = Autodesk.AutoCAD.Runtime.Exception;

namespace Autodesk.AutoCAD.LayerTools
{
    /// <summary>
    /// Implements the layer isolate, off, freeze and viewport-freeze commands.
    /// </summary>
    public class IsoVpiOffFrz
    {
        /// <summary>
        /// Selection taken by ISOSelecEntity and read by createLayerList for LAYISO. It is set to
        /// null after each isolate, off or VPI pass and after a cancel or error, so every isolate
        /// needs a fresh selection.
        /// </summary>
        private SelectionSet m_sset;
        /// <summary>
        /// Layer ids to act on, filled by createLayerList: for LAYISO these are the layers not used
        /// by the selection, otherwise the layer of the picked object. createLayerList only
        /// appends, so each consumer clears the list in a finally block once it has applied it; an
        /// entry left behind would be applied again on the next pass.
        /// </summary>
        private ArrayList m_arrLayerOffList = new ArrayList();
        /// <summary>
        /// Editor of the document that was active when this instance was built; every prompt and
        /// message in this class goes through it.
        /// </summary>
        private Editor m_ed;
        /// <summary>
        /// Regeneration flag read once at construction and passed unchanged to every
        /// CoreLayerUtilities.RegenLayers call in this class.
        /// </summary>
        private int m_regenPending;
        /// <summary>
        /// Undo stack of UndoObject entries. makeLayerOff, makeLayerVpfreeze and vpiLayer each push
        /// one entry per applied pick; the Undo keyword reverses and removes only the last entry,
        /// so repeated Undo steps back through the picks in reverse order.
        /// </summary>
        public ArrayList m_arrOldObjIdList = new ArrayList();
        /// <summary>
        /// Fixed at 1 by the constructor and passed to RegenLayers together with m_regenPending.
        /// </summary>
        private int m_regenRequired;
        /// <summary>
        /// Decides which prompts, settings fields and apply paths the shared methods use.
        /// </summary>
        private LayerCommand m_command;
        /// <summary>
        /// Scratch list of layer ids. It is handed to RegenLayers as an ObjectId array and cleared
        /// right after, so each regeneration covers only the layers changed in that step.
        /// </summary>
        private ArrayList m_modifiedLayers = new ArrayList();
        /// <summary>
        /// Entity from the last successful pick, possibly replaced by its block reference in
        /// offVpiSubPromptMain; createLayerList reads its layer for LAYOFF, LAYFRZ and LAYVPI.
        /// </summary>
        private ObjectId m_ObjId;

        /// <summary>
        /// The editor and the regeneration flag are captured once, so an instance works on the
        /// drawing that was active when it was created; util is created here because every prompt
        /// method calls it first.
        /// </summary>
        public IsoVpiOffFrz(LayerCommand command)
        {
            m_command = command;
            m_ed = AcApp.DocumentManager.MdiActiveDocument.Editor;
            m_regenPending = CoreLayerUtilities.RegenPending;
            m_regenRequired = 1;
            util = new LayerToolsUtils(command);
        }

        /// <summary>
        /// Selects entities when isolating layers.
        /// </summary>
        /// <returns></returns>
        public bool ISOSelecEntity()
        {            
            //read the settings from the registry
            util.readDefaultFromRegistry();

            //Writes message with current settings 
            if (LayerToolsUtils.m_nISOVpState == 2)
            {
                // The extra arguments fill the settings message. In lock mode (state 2) the
                // current LAYLOCKFADECTL value is shown, so the user sees the fade in effect.
                // State 1 reports viewport freezing and any other value reports Off, the same
                // three-way split IsolateLayer uses.
                m_ed.WriteMessage("\n" + LocalResources.GetString("IDS_ISO_SETTINGS_PREVIOUS") +"\n", LocalResources.GetString("IDS_ISO_LOCK_BEHAVIOR"), LocalResources.GetString("IDS_ISO_FADE_KEYWORD"), AcApp.GetSystemVariable("LAYLOCKFADECTL"));
            }
            else if (LayerToolsUtils.m_nISOVpState == 1)
            {
                m_ed.WriteMessage("\n" + LocalResources.GetString("IDS_ISO_SETTINGS_PREVIOUS") + "\n", LocalResources.GetString("IDS_ISO_HIDE_BEHAVIOR"), LocalResources.GetString("IDS_ISO_VIEWPORTS_KEYWORD"), LocalResources.GetString("IDS_LAYERTOOLS_VPFREEZE_KEYWORD_LOCAL"));
            }
            else
            {
                m_ed.WriteMessage("\n" + LocalResources.GetString("IDS_ISO_SETTINGS_PREVIOUS") + "\n", LocalResources.GetString("IDS_ISO_HIDE_BEHAVIOR"), LocalResources.GetString("IDS_ISO_VIEWPORTS_KEYWORD"), LocalResources.GetString("IDS_LAYERTOOLS_OFF_KEYWORD_LOCAL"));
            }

            //Create new PromptSelectionOptions and setup prompt message and keywords
            PromptSelectionOptions selOpts = new PromptSelectionOptions();
            // The selection prompt collects any number of objects; their layers are the ones
            // isolate keeps.
            selOpts.MessageForAdding = LocalResources.GetString("IDS_ISO_MAIN_PROMPT");
            // Two keywords are registered, and isoKeywordInput handles both. It does not check
            // which one was typed and always opens the Off/Lock behaviour prompt.
            selOpts.SetKeywords(LocalResources.GetString("IDS_ISO_MAIN_KEYWORD_LOCAL"), "Settings Options");
            IEnumerator ie = selOpts.Keywords.GetEnumerator();

            //Change keywords in prompt
            util.hidePrompt(ie, "Options");
            // Both handlers run while GetSelection is still active, before it returns a result.
            selOpts.KeywordInput += new SelectionTextInputEventHandler(isoKeywordInput);
            selOpts.UnknownInput += new SelectionTextInputEventHandler(isoUnknownInput);
            
            PromptSelectionResult res=null;
            try
            {
                res = m_ed.GetSelection(selOpts);
            }
            catch
            {
                m_ed.WriteMessage("\n" + LocalResources.GetString("IDS_LAYERTOOLS_NOTHING_SELECTED"));
            }
            // Only an OK status keeps the selection, which createLayerList reads when IsolateLayer
            // runs; true is returned only in that case.
            if(res.Status==PromptStatus.OK)
            {
                m_sset = res.Value;
                return true;
            }
            // On Cancel the pending layer list is also emptied, so ids gathered earlier cannot
            // carry over into a later run. Any other status only drops the selection and returns
            // false.
            if(res.Status==PromptStatus.Cancel) 
            {
                m_sset = null;
                m_arrLayerOffList.Clear();
                return false;
            }
            m_sset = null;
            return false;
        }

        ///<summary>
        ///FUNCTION:  OFF_FRZSelecEntity()
        ///
        ///DESCRIPTION:	Prompts the user to pick an object whose layer is turned
        ///              off or frozen. If block nesting is enabled in the settings
        ///              the nested entity prompt is used, else the normal entity
        ///              prompt.
        ///             
        ///RETURN:	    True, if the pick or keyword was handled (or cancelled), in
        ///             which case the prompt is repeated; false otherwise.
        ///</summary>
        public bool OFF_FRZSelecEntity(bool bOFFiniPrompt)
        {
            //read the settings from the registry
            util.readDefaultFromRegistry();

            //try the member first in case it was switched
            int allowBlockEnts = 0;
            // LAYOFF takes the OFF nesting setting and every other command takes the FRZ one.
            // Values 1 (Block) and 2 (Entity) lead to the nested-pick prompt below, and any other
            // value leads to the plain pick prompt.
            if (m_command == LayerCommand.LAYOFF)
            {
                allowBlockEnts = LayerToolsUtils.m_nOFFBlockNesting;
            }
            else
            {
                allowBlockEnts = LayerToolsUtils.m_nFRZBlockNesting;
            }

            
            //print the prompt 
            if (bOFFiniPrompt)
            {
                // The settings summary is printed only when the caller asks for it; the repeat
                // calls below pass false, so the summary appears once per command run.
                string strVPFreeze;
                string strAllowBlocks;
               

                if (m_command == LayerCommand.LAYOFF)
                {
                    // A viewport-freeze value of 1 is reported with the Vpfreeze keyword and
                    // anything else with Off. For nesting, 1 maps to Block, 2 to Entity and any
                    // other value to None, the same mapping that offSubPromptOptions writes.
                    if (LayerToolsUtils.m_nOFFVpFreeze == 1)
                    { 
                        strVPFreeze = LocalResources.GetString("IDS_LAYERTOOLS_VPFREEZE_KEYWORD_LOCAL");
                    }
                    else
                    {
                        strVPFreeze = LocalResources.GetString("IDS_LAYERTOOLS_OFF_KEYWORD_LOCAL");
                    }
                    if (LayerToolsUtils.m_nOFFBlockNesting == 1)
                    {
                        strAllowBlocks = LocalResources.GetString("IDS_LAYERTOOLS_BLOCK_KEYWORD_LOCAL");
                    }
                    else if (LayerToolsUtils.m_nOFFBlockNesting == 2)
                    {
                        strAllowBlocks =LocalResources.GetString("IDS_LAYERTOOLS_ENTITY_KEYWORD_LOCAL");
                        allowBlockEnts = 2;//else the message is printed wrongly
                    }
                    else
                    {
                        strAllowBlocks =LocalResources.GetString("IDS_LAYERTOOLS_NONE_KEYWORD_LOCAL");
                    }
                }
                else
                {
                    if (LayerToolsUtils.m_nFRZVpFreeze == 1)
                    {
                        strVPFreeze = LocalResources.GetString("IDS_LAYERTOOLS_VPFREEZE_KEYWORD_LOCAL");
                    }
                    else
                    {
                        strVPFreeze = LocalResources.GetString("IDS_LAYERTOOLS_OFF_KEYWORD_LOCAL");
                    }
                    if (LayerToolsUtils.m_nFRZBlockNesting == 1)
                    {
                        strAllowBlocks = LocalResources.GetString("IDS_LAYERTOOLS_BLOCK_KEYWORD_LOCAL");
                    }
                    else if (LayerToolsUtils.m_nFRZBlockNesting == 2)
                    {
                        strAllowBlocks = LocalResources.GetString("IDS_LAYERTOOLS_ENTITY_KEYWORD_LOCAL");
                        allowBlockEnts = 2;//else the message is printed wrongly
                    }
                    else
                    {
                        strAllowBlocks = LocalResources.GetString("IDS_LAYERTOOLS_NONE_KEYWORD_LOCAL");
                    }
                }
                // One settings message serves both LAYOFF and LAYFRZ, formatted with the viewport
                // word and the nesting word chosen above.
                m_ed.WriteMessage(string.Format(CultureInfo.CurrentCulture,"\n" +LocalResources.GetString("IDS_OFF_SETTINGS_PREVIOUS"), strVPFreeze, strAllowBlocks));
            }

            // Block and Entity both need GetNestedEntity, because only a nested result carries the
            // containers of the picked object; offVpiSubPromptMain then uses the nesting value to
            // decide between the container and the nested entity.
            if (allowBlockEnts == 2 || allowBlockEnts == 1) //nesting
            {
                //Create new PromptNestedEntityResult
                PromptNestedEntityResult res = null;
                string strPrompt;
                if (m_command == LayerCommand.LAYOFF)
                {
                    strPrompt = "\n" + string.Format(CultureInfo.CurrentCulture,LocalResources.GetString("IDS_OFF_MAIN_PROMPT"));
                }
                else
                {
                    strPrompt = "\n" + string.Format(CultureInfo.CurrentCulture, LocalResources.GetString("IDS_FRZ_MAIN_PROMPT"));
                }

                //Create new PromptNestedEntityOptions and setup prompt message and keywords
                PromptNestedEntityOptions promptNestOptions = new PromptNestedEntityOptions(strPrompt, "Settings Options Undo");
                // The second constructor argument lists the global keywords Settings, Options and
                // Undo. offVpiSubPromptMain compares against these strings with an ordinal match.
                // The Options entry is passed on to util.hidePrompt.
                IEnumerator ie = promptNestOptions.Keywords.GetEnumerator();
                
                //Change keywords in prompt
                util.hidePrompt(ie, "Options");
                try
                {
                    res = m_ed.GetNestedEntity(promptNestOptions);
                }
                catch
                {
                    // An exception from the prompt ends the loop with false and leaves the layer
                    // list and the undo stack as they were.
                    m_ed.WriteMessage("\n" + LocalResources.GetString("IDS_LAYERTOOLS_NOTHING_SELECTED"));
                    return false;
                }
                // The pick is applied, or the keyword's sub-prompt is run, and the resulting
                // status decides whether to prompt again.
                PromptStatus procResult = offVpiSubPromptMain(res, allowBlockEnts);
                // OK, None and Keyword repeat the prompt by calling this method again with the
                // summary turned off, so each further pick adds one stack frame until Cancel or
                // Error ends the chain. The inner result is discarded: for pick, pick, Esc the
                // innermost call returns false but the two outer ones return true, so true only
                // means the first prompt was handled.
                if (procResult == PromptStatus.OK || procResult == PromptStatus.None || procResult == PromptStatus.Keyword)
                {
                    //Loop command
                    OFF_FRZSelecEntity(false);
                    return true;
                }
                else
                {
                    return false;
                }
            }
            else //no nesting
            {
                //Create new PromptEntityResult
                PromptEntityResult perNormal = null;
                string strPrompt;
                if (m_command == LayerCommand.LAYOFF)
                {
                    strPrompt = "\n" + string.Format(CultureInfo.CurrentCulture, LocalResources.GetString("IDS_OFF_MAIN_PROMPT"));
                }
                else
                {
                    strPrompt = "\n" + string.Format(CultureInfo.CurrentCulture, LocalResources.GetString("IDS_FRZ_MAIN_PROMPT"));
                }

                //Create new PromptEntityOptions and setup prompt message and keywords
                PromptEntityOptions promptOptions = new PromptEntityOptions(strPrompt, "Settings Options Undo");
                // Objects on locked layers can be picked here, so their layers can still be turned
                // off or frozen.
                promptOptions.AllowObjectOnLockedLayer = true;
                IEnumerator ie = promptOptions.Keywords.GetEnumerator();
                
                //Change keywords in prompt
                util.hidePrompt(ie, "Options");
                try
                {
                    perNormal = m_ed.GetEntity(promptOptions);
                }
                catch
                {
                    m_ed.WriteMessage("\n"+LocalResources.GetString("IDS_LAYERTOOLS_NOTHING_SELECTED")); 
                    return false;
                }
                // A plain pick yields a PromptEntityResult rather than a nested one, so
                // offVpiSubPromptMain skips its container lookup for it.
                PromptStatus procResult = offVpiSubPromptMain(perNormal, allowBlockEnts);
                if (procResult == PromptStatus.OK || procResult == PromptStatus.None || procResult == PromptStatus.Keyword)
                {
                    //Loop command
                    OFF_FRZSelecEntity(false);
                    return true;
                }
                else
                {
                    return false;
                }
            }
        }

        /// <summary>
        /// Selects the entity whose layer is frozen in the other viewports.
        /// </summary>
        /// <param name="bVPIiniPrompt">
        /// a tru/false value used to show some option displaying prompts
        /// </param>
        /// <returns></returns>
        public bool VPI_SelectEntity(bool bVPIiniPrompt)
        {
            //read the settings from the registry
            util.readDefaultFromRegistry();
            //get the database and see if its model space
            Database acCurDb = AcApp.DocumentManager.MdiActiveDocument.Database;
            // Freezing in other viewports needs floating viewports, so the command stops while
            // TileMode is on, that is, while the Model tab is active.
            if (acCurDb.TileMode == true)
            {
                m_ed.WriteMessage("\n" + LocalResources.GetString("IDS_VPI_TILEMODE_NOT_0"));
                return false;
            }
            else
            {
                //check the number of viewports in the database
                using (Transaction myT = acCurDb.TransactionManager.StartTransaction())
                {
                    // strCollVport and iTmvar are only passed into util.getBlockDef_ViewportList;
                    // element 1 of the returned collection is taken as the viewport list.
                    StringCollection strCollVport = new StringCollection();
                    int iTmvar = 1;

                    ArrayList arrVPList = util.getBlockDef_ViewportList(myT, strCollVport, ref iTmvar)[1] as ArrayList;
                    // Fewer than three entries stops the command with the IDS_VPI_VIEWPORT_LESS2
                    // message before any prompt or change.
                    if (arrVPList.Count < 3)
                    {
                        m_ed.WriteMessage("\n" + LocalResources.GetString("IDS_VPI_VIEWPORT_LESS2"));
                        return false;
                    }

                    //if we are in paper space switch to model space

                    Viewport tmpPort = myT.GetObject(m_ed.CurrentViewportObjectId, OpenMode.ForRead) as Viewport;
                    // Viewport number 1 is the paper space viewport of a layout. When it is
                    // current, the editor is switched into a floating viewport, which makes
                    // CurrentViewportObjectId refer to that floating viewport; vpiLayer later
                    // skips it while freezing the others.
                    if (tmpPort.Number == 1)
                    {
                        // If switching fails, the command returns false and the transaction is
                        // disposed without a commit.
                        try
                        {
                            m_ed.SwitchToModelSpace();
                        }
                        catch (Exception)
                        {
                            //as the function call should only be enabled when there is a local layout
                            //we don't have to proceed anymore from here.
                            return false;           
                        }
                    }
                    myT.Commit();

                }
            }

            //print the prompt 
            if (bVPIiniPrompt)
            {
                string strVPFreeze;
                string strAllowBlocks;
                
                // Layout setting 1 is reported as Current and anything else as All, the same
                // mapping that offSubPromptLayouts writes.
                if (LayerToolsUtils.m_nVPILayout == 1)
                {
                    strVPFreeze = LocalResources.GetString("IDS_VPI_CURRENT_KEYWORD_LOCAL");
                }
                else
                {
                    strVPFreeze = LocalResources.GetString("IDS_VPI_ALL_KEYWORD_LOCAL");
                }
                // The nesting word uses the same 1 = Block, 2 = Entity, other = None mapping as
                // the off and freeze summary.
                if (LayerToolsUtils.m_nVPIBlockNesting == 1)
                {
                    strAllowBlocks = LocalResources.GetString("IDS_LAYERTOOLS_BLOCK_KEYWORD_LOCAL");
                }
                else if (LayerToolsUtils.m_nVPIBlockNesting == 2)
                {
                    strAllowBlocks = LocalResources.GetString("IDS_LAYERTOOLS_ENTITY_KEYWORD_LOCAL");                    
                }
                else
                {
                    strAllowBlocks = LocalResources.GetString("IDS_LAYERTOOLS_NONE_KEYWORD_LOCAL");
                }
                
                m_ed.WriteMessage("\n" + string.Format(CultureInfo.CurrentCulture,LocalResources.GetString("IDS_VPI_SETTINGS_PREVIOUS"), strVPFreeze, strAllowBlocks));
            }


            // The nesting setting is read again on every repeat, so a change made through the
            // Settings or Options keyword applies to the next pick.
            if (LayerToolsUtils.m_nVPIBlockNesting == 2 || LayerToolsUtils.m_nVPIBlockNesting == 1) //nesting
            {
                //Create new PromptNestedEntityResult
                PromptNestedEntityResult res = null;
                try
                {
                    //Create new PromptNestedEntityOptions and setup prompt message and keywords
                    PromptNestedEntityOptions promptNestOptions = new PromptNestedEntityOptions("\n" + LocalResources.GetString("IDS_VPI_MAIN_PROMPT"), "Settings Options Undo");
                    IEnumerator ie1 = promptNestOptions.Keywords.GetEnumerator();

                    //Change keywords in prompt
                    util.hidePrompt(ie1, "Options");

                    // The prompt options are built inside the try, so a failure while setting up
                    // the prompt is reported in the same way as a failed pick.
                    res = m_ed.GetNestedEntity(promptNestOptions);
                }
                catch
                {
                    m_ed.WriteMessage("\n" + LocalResources.GetString("IDS_LAYERTOOLS_NOTHING_SELECTED"));
                    return false;
                }
                // The stored VPI nesting value is passed so offVpiSubPromptMain can choose between
                // the block reference and the nested entity.
                PromptStatus procResult = offVpiSubPromptMain(res, LayerToolsUtils.m_nVPIBlockNesting);
                // The same repeat rule as the off and freeze loop applies: OK, None and Keyword
                // prompt again, while Cancel or Error end the command.
                if (procResult == PromptStatus.OK || procResult == PromptStatus.None || procResult == PromptStatus.Keyword)
                {
                    //Loop command
                    VPI_SelectEntity(false);
                    return true;
                }
                else
                {
                    return false;
                }
            }
            else //no nesting
            {
                //Create new PromptEntityResult
                PromptEntityResult perNormal = null;
                try
                {
                    //Create new PromptEntityOptions and setup prompt message and keywords
                    PromptEntityOptions promptOptions = new PromptEntityOptions("\n" + LocalResources.GetString("IDS_VPI_MAIN_PROMPT"), "Settings Options Undo");
                    IEnumerator ie1 = promptOptions.Keywords.GetEnumerator();

                    //Change keywords in prompt
                    util.hidePrompt(ie1, "Options");
                    perNormal = m_ed.GetEntity(promptOptions);
                }
                catch
                {
                    m_ed.WriteMessage("\n"+LocalResources.GetString("IDS_LAYERTOOLS_NOTHING_SELECTED")); 
                    return false;
                }
                // A plain pick carries no containers, so the picked entity's own layer is used
                // whatever the nesting value.
                PromptStatus procResult = offVpiSubPromptMain(perNormal, LayerToolsUtils.m_nVPIBlockNesting);
                if (procResult == PromptStatus.OK || procResult == PromptStatus.None || procResult == PromptStatus.Keyword)
                {
                    //Loop command
                    VPI_SelectEntity(false);
                    return true;
                }
                else
                {
                    return false;
                }           
            }

   
        }
        
        /// <summary>
        /// Callback that shows the task dialog offered when locking is chosen under a 3d visual style.
        /// </summary>
        public static Func<int> TaskDialogCallback
        { get; set; }
 
        /// <summary>
        /// Handles the keywords of the isolate prompt; shows the TaskDialog box from the windows application,<br/>
        /// in case the command was invoqued from the contextual ribbon
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void isoKeywordInput(object sender, SelectionTextInputEventArgs e)
        {
            //show the prompt for allowed visibility to the user
            PromptKeywordOptions promptKeyOpts = new PromptKeywordOptions("");
            // This runs for any keyword typed at the isolate selection prompt and offers the two
            // behaviours. The default is the current behaviour: Lock for state 2 and Off
            // otherwise.
            string strPrompt = "\n" + LocalResources.GetString("IDS_ISO_BEHAVIOR_PROMPT");
            promptKeyOpts.SetMessageAndKeywords(strPrompt, "Off Lock");
            if (LayerToolsUtils.m_nISOVpState == 2)
            {
                promptKeyOpts.Keywords.Default = "Lock";
            }
            else
            {
                promptKeyOpts.Keywords.Default = "Off";
            }
            PromptResult proResult = m_ed.GetKeywords(promptKeyOpts);
            // Nothing changes unless a keyword is confirmed; a cancelled behaviour prompt leaves
            // all settings as they were.
            if (proResult.Status == PromptStatus.OK)
            {
                // The keywords were set as global names, so they are compared with an exact
                // ordinal match.
                if (string.Compare(proResult.StringResult, "Lock", StringComparison.Ordinal) == 0)
                {
                    //Purpose:this function detects the 3d mode visual style enabled in te opened drawing, and for this type of visual style 
                    //shows a TaskDialog box same as in AutoCAD, in case the command was invoqued from the contextual ribbon
                    //the 3d model type visual styles enabled config is : Realistic, Shaded, Gouraud...generally those style which in AcEditor
                    //class have the IsVs3dType flag true
                    //also the version of the acedCommand()(CadCommand) function should be greater than 1     
                    if (EditorVisualStyle.IsVS3dType 
                        && m_ed.GetCommandVersion() > 1 
                        && TaskDialogCallback != null)
                    {
                        // The dialog is shown only under a 3D visual style, when the command
                        // version is above 1 and a callback has been registered. Its return value
                        // picks the path: 1001 calls EditorVisualStyle.setCvpVS2d and then asks
                        // for the fade value, 1002 sets lock mode without asking for a fade value,
                        // and any other value changes nothing.
                        int taskBtnClickRes=TaskDialogCallback();
                        if (taskBtnClickRes == 1001)
                        {
                            //we set the visual styles to 2d, because on this type of visual styles we can't apply LockFade command
                            EditorVisualStyle.setCvpVS2d();
                            vpLockFadePrompt();
                            
                        }
                        else if (taskBtnClickRes == 1002)
                        {
                            // LAYLOCKFADECTL keeps its current value on this path; only the
                            // isolate state is switched to lock.
                            LayerToolsUtils.m_nISOVpState = 2;                            
                        }
                            
                    }              
                    else
                        vpLockFadePrompt();                       
                }
                else if (string.Compare(proResult.StringResult, "Off", StringComparison.Ordinal) == 0)
                {
                    // Off leads to the viewport prompt, which for LAYISO offers Vpfreeze or Off
                    // and stores isolate state 1 or 0.
                    vpFreezeOffPrompt();
                }
            }
        }
        ///Prompt takes the User Input
        ///an prints the Message
        private PromptStatus vpLockFadePrompt()
        {
            int max, min, defValue;

            // The fade value is limited to 0 through 90, and the prompt itself refuses negative
            // input.
            max = 90;
            min = 0;
            // The system variable comes back boxed as a short, so it is unboxed as short and then
            // widened; unboxing it straight to int would throw InvalidCastException.
            defValue = (short)AcApp.GetSystemVariable("LAYLOCKFADECTL");

            PromptIntegerOptions promInt = new PromptIntegerOptions("");
            promInt.Message = string.Format(CultureInfo.CurrentCulture, LocalResources.GetString("IDS_ISO_FADE_PROMPT"), min, max);
            promInt.AllowNegative = false;
            promInt.UpperLimit = max;
            promInt.LowerLimit = min;
            promInt.DefaultValue = defValue;

            PromptIntegerResult res = m_ed.GetInteger(promInt);
            if (res.Status == PromptStatus.OK)
            {
                defValue = res.Value;
                // The value is cast back to short for the system variable. Choosing a fade value
                // also switches isolate to lock mode (state 2) and saves the settings. For
                // example, entering 50 sets LAYLOCKFADECTL to 50, and the next isolate locks the
                // other layers.
                AcApp.SetSystemVariable("LAYLOCKFADECTL", (short)defValue);
                LayerToolsUtils.m_nISOVpState = 2;
                util.writeDefaultToRegistry();
            }

            // The status is returned, but isoKeywordInput, its only caller here, does not use it.
            return res.Status;
        }

        /// <summary>
        /// Receives text typed at the isolate selection prompt that matches no keyword.
        /// </summary>
        private void isoUnknownInput(object sender, SelectionTextInputEventArgs e)
        {
            // SetErrorMessage is given an empty message for the unmatched input.
            e.SetErrorMessage("");
        }

        /// <summary>
        /// One undo record: the layer that was changed, how it was changed, and, for VPI, the
        /// viewports it was frozen in. Off, freeze and single-viewport records carry a one-element
        /// list holding the integer 0, which offSubPromptUndo does not read; vpiSubPromptUndo reads
        /// the list as viewport ids.
        /// </summary>
        public struct UndoObject
        {
            public enum UndoType
            {
                /// <summary>
                /// OFF (1) marks a layer turned off or frozen globally, and VPFREEZE (2) marks a
                /// layer frozen in viewports. offSubPromptUndo tells turning off from freezing by
                /// the running command, not by this value.
                /// </summary>
                OFF=1,
                VPFREEZE
            };
            public ObjectId objId;
            public UndoType uType;
            public ArrayList viewportIds;
            public UndoObject(ObjectId id, UndoType ut, ArrayList vportIds)
            {
                this.objId = id;
                this.uType = ut;
                this.viewportIds = vportIds;
            }

        };
        /// <summary>
        /// Name of the layer state that SaveLayerState writes; an existing state with this name is
        /// replaced.
        /// </summary>
        public const string ISOLayerStateName = "_LAYISO_STATE";
        /// <summary>
        /// Application name registered in the RegAppTable and written as the 1001 group of the
        /// xdata in SaveLayerState.
        /// </summary>
        public const string RegAppName = "AcLayerTools";
        /// <summary>
        /// Settings and prompt helper for this command, created in the constructor.
        /// </summary>
        private LayerToolsUtils util;

        ///<summary>
        ///FUNCTION:        SaveLayerState
        ///
        ///DESCRIPTION:     Saves the current layer state (on, frozen, locked, new and current
        ///                 viewport settings) under the isolate layer state name, replacing
        ///                 an existing one.
        ///
        ///                 Afterwards the handles of the current layout and the current
        ///                 viewport are stored as xdata on the layer states dictionary.
        ///                  
        ///RETURN:          no return value
        ///</summary>

        public void SaveLayerState()
        {
            //get database and start recording the transaction
            Database acDb = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database;
            TransactionManager tm = acDb.TransactionManager;
            Editor ed = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor;
            
            using (Transaction myT = tm.StartTransaction())
            {
                // Deleting any existing state first means the save below writes a fresh state
                // under that name.
                if (acDb.LayerStateManager.HasLayerState(ISOLayerStateName) == true)
                {
                    acDb.LayerStateManager.DeleteLayerState(ISOLayerStateName);
                }
                // The state records on, frozen and locked flags together with the new-viewport and
                // current-viewport settings; the current viewport id is passed so the viewport
                // settings refer to that viewport.
                acDb.LayerStateManager.SaveLayerState(ISOLayerStateName, LayerStateMasks.On | LayerStateMasks.Frozen | LayerStateMasks.Locked | LayerStateMasks.NewViewport | LayerStateMasks.CurrentViewport, ed.CurrentViewportObjectId);

                // The first transaction is committed before the second one starts, so the layer
                // states dictionary read below already holds the new state.
                myT.Commit();
            }

            //as here the problem is to store the information about the MS-Layer Stat to
            //the correspondent layout we have to identify on which layout we actually are.
            //so we set a introductor, which means, when we are in MS-Layout than we assume
            //to store all information to the None-Named Layout 0, if not it os going to take
            //it to the currend layout.
            using (Transaction myT = tm.StartTransaction())
            {
                // The viewport handle stays "0" when the editor reports no current viewport;
                // otherwise it becomes the current viewport's handle as hexadecimal text.
                string strCurrVpHandle = "0"; //Standarg MS-Layer State is on handle 0

                if (ed.CurrentViewportObjectId != ObjectId.Null)
                {
                    strCurrVpHandle = myT.GetObject(ed.CurrentViewportObjectId, OpenMode.ForRead).Handle.ToString();
                }

                //get the current layout object, to get the Object ID on which we are actually working
                ObjectId currLayout = LayoutManager.Current.GetLayoutId(LayoutManager.Current.CurrentLayout);
                // The layout handle identifies the layout that was active when the state was
                // saved.
                DBObject currLayoutObj = myT.GetObject(currLayout, OpenMode.ForRead);
                //add an new explicit registry entry to the database if there is none

                RegAppTable acRegAppTbl;
                // The RegAppTable is opened for write, and the application name is added only when
                // it is missing, because xdata can only use registered application names.
                acRegAppTbl = myT.GetObject(acDb.RegAppTableId, OpenMode.ForWrite) as RegAppTable;
                if (acRegAppTbl.Has(RegAppName) == false)
                {
                    RegAppTableRecord acRegAppTblRec = new RegAppTableRecord();
                    acRegAppTblRec.Name = RegAppName;
                    acRegAppTbl.Add(acRegAppTblRec);
                    myT.AddNewlyCreatedDBObject(acRegAppTblRec, true);
                }

                //get the dictionary which contains all stored Layer States and save it to the xdata of a new item
                ObjectId acDictObjId = acDb.LayerStateManager.LayerStatesDictionaryId(false);
                DBDictionary acDict;
                acDict = myT.GetObject(acDictObjId, OpenMode.ForWrite) as DBDictionary;

                // Setting XData replaces this application's earlier xdata on the dictionary, so
                // only the latest handles are kept. Group 1001 names the application, and the two
                // 1000 groups hold the layout handle first and then the viewport handle.
                acDict.XData = new ResultBuffer(new TypedValue(1001, RegAppName),
                                                new TypedValue(1000, currLayoutObj.Handle.ToString()),
                                                new TypedValue(1000, strCurrVpHandle));
                myT.Commit();

            }
        }



        ///<summary>
        ///FUNCTION:		  IsolateLayer()
        ///
        ///DESCRIPTION:	 Isolates the layers of the selected objects. All other layers
        ///               are frozen in the current viewport, locked or turned off,
        ///               depending on the settings.
        ///               Afterwards the layer list and the selection set are reset.
        ///RETURN:		  no return value. 
        ///</summary>
        public void IsolateLayer()
        {
            Database acCurDb = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database;
            using (Transaction myT = acCurDb.TransactionManager.StartTransaction())
            {
                // The three isolate helpers run inside this transaction, so a failure in any of
                // them discards all their layer edits together.
                try
                {
                    //get the current viewport
                    short sCurrVppt = (short)AcApp.GetSystemVariable("CVPORT");

                    //freeze in a layout viewport if set, else lock or turn off
                    if (acCurDb.TileMode == false && sCurrVppt != 1 && (LayerToolsUtils.m_nISOVpState == 1))
                    {
                        // Viewport freeze needs a paper space layout with a floating viewport
                        // current (CVPORT not 1) and state 1. With state 1 outside those
                        // conditions the code falls through to turning layers off, not to locking.
                        IsolateLayersByFre(myT);
                    }
                    else if (LayerToolsUtils.m_nISOVpState == 2)
                    {
                        // State 2 locks the other layers whatever the layout or viewport.
                        IsolateLayersByLck(myT);
                    }
                    else
                    {
                        IsolateLayesByOff(myT);
                    }
                    // Settings are written only after a successful commit.
                    myT.Commit();
                    //save the new default options to the registry
                    util.writeDefaultToRegistry();
                    return;
                }
                catch
                {
                    // Any failure is reported and the transaction ends without a commit, so none
                    // of the layer changes from this call are kept.
                    m_ed.WriteMessage("\n"+LocalResources.GetString("IDS_LAYERTOOLS_ERROR_IN_COMMAND"));
                    myT.Dispose();
                    return;
                }
                finally
                {
                    //empty list
                    m_arrLayerOffList.Clear();
                    // The layer list and the selection set are cleared on both success and
                    // failure, so the next isolate starts from a new selection.
                    m_sset = null;
                }
            }
        }

        /// <summary>
        /// Isolates layers by hiding them
        /// </summary>
        /// <param name="myT">
        /// A Database Transaction
        /// </param>
        private void IsolateLayesByOff(Transaction myT)
        {
            //create arraylist of all layers to turn off
            ArrayList layerNames = createLayerList();

            //store the current drawing
            Database acCurDb = AcApp.DocumentManager.MdiActiveDocument.Database;

            //first activate clayer to avoid problems
            string strNewClayer = AcApp.GetSystemVariable("CLAYER") as string;

            //TurnOFF each selected layer through for each loop
            foreach (ObjectId layerId in m_arrLayerOffList)
            {
                //change status for clayer
                ((LayerTableRecord)(myT.GetObject(layerId, OpenMode.ForWrite, false))).IsOff = true;
                // If the current layer was just turned off, the first collected name, which is the
                // layer of the first selected object, is made current and reported as the new
                // current layer.
                if (acCurDb.Clayer == layerId)
                {

                    LayerTable acLyrTbl;
                    acLyrTbl = myT.GetObject(acCurDb.LayerTableId, OpenMode.ForRead, false) as LayerTable;
                    
                    foreach (ObjectId layerid in acLyrTbl)
                    {
                        LayerTableRecord acLyrTblRec;
                        acLyrTblRec = myT.GetObject(layerid, OpenMode.ForRead) as LayerTableRecord;
                        // Layer names are matched without regard to case, so an entity's layer
                        // name finds its table record even when the casing differs.
                        if (string.Compare(acLyrTblRec.Name, layerNames[0] as string, StringComparison.OrdinalIgnoreCase) == 0)
                        {
                            strNewClayer = acLyrTblRec.Name;
                            //set now actual layer
                            acCurDb.Clayer = layerid;
                            break;
                        }
                    }
                }
            }

            string results;
            // The plural message reports how many layers were kept and which layer is current; the
            // single message names the one kept layer. Example: a selection on Walls and Doors
            // whose first object is on Walls, made while 0 is current, turns 0 and every other
            // layer off, makes Walls current and reports 2 layers with Walls. An empty name list
            // makes layerNames[0] throw, and IsolateLayer reports that as an error.
            if (layerNames.Count >1)
            {
                results = string.Format(CultureInfo.CurrentCulture, LocalResources.GetString("IDS_ISO_FINAL_STRING_PLURAL"), layerNames.Count, strNewClayer);
            }
            else
            {
                results = string.Format(CultureInfo.CurrentCulture, LocalResources.GetString("IDS_ISO_FINAL_STRING_SINGLE"), layerNames[0] as string);
            }
            
            m_ed.WriteMessage("\n" + results);
        }

        /// <summary>
        /// Isolates layers by locking them
        /// </summary>
        /// <param name="myT">
        /// A Database Transaction
        /// </param>
        private void IsolateLayersByLck(Transaction myT)
        {
            //create arraylist of all layers to lock
            ArrayList layerNames = createLayerList();

            //store the current drawing
            Database acCurDb = AcApp.DocumentManager.MdiActiveDocument.Database;

            //first activate clayer to avoid problems
            string strNewClayer = AcApp.GetSystemVariable("CLAYER") as string;

            //lock each selected layer through for each loop
            foreach (ObjectId layerId in m_arrLayerOffList)
            {
                //add this to the m_modifiedLayer for the regenLayers to make sure only one is done.
                m_modifiedLayers.Add(layerId);

                //change status for clayer
                ((LayerTableRecord)(myT.GetObject(layerId, OpenMode.ForWrite, false))).IsLocked = true;

                // As in the off path, locking the current layer moves the current layer to the
                // first collected name.
                if (acCurDb.Clayer == layerId)
                {

                    LayerTable acLyrTbl;
                    acLyrTbl = myT.GetObject(acCurDb.LayerTableId, OpenMode.ForRead, false) as LayerTable;

                    foreach (ObjectId layerid in acLyrTbl)
                    {
                        LayerTableRecord acLyrTblRec;
                        acLyrTblRec = myT.GetObject(layerid, OpenMode.ForRead) as LayerTableRecord;
                        if (string.Compare(acLyrTblRec.Name, layerNames[0] as string, StringComparison.OrdinalIgnoreCase) == 0)
                        {
                            strNewClayer = acLyrTblRec.Name;
                            //set now actual layer
                            acCurDb.Clayer = layerid;
                            break;
                        }
                    }
                }
            }
            
            //try to regenLayers if we have modified any
            if(m_modifiedLayers.Count > 0)
            {
                // All newly locked layers are regenerated in one call, and the scratch list is
                // then emptied so later regenerations do not repeat them.
                CoreLayerUtilities.RegenLayers((ObjectId[])(m_modifiedLayers.ToArray(typeof(ObjectId))), m_regenPending, m_regenRequired);
                m_modifiedLayers.Clear();
            }                    
            

            string results;
            // The result messages follow the same rule as the off path: the count and the current
            // layer for several kept layers, the layer name for one.
            if (layerNames.Count > 1)
            {
                results = string.Format(CultureInfo.CurrentCulture, LocalResources.GetString("IDS_ISO_FINAL_STRING_PLURAL"), layerNames.Count, strNewClayer);
            }
            else
            {
                results = string.Format(CultureInfo.CurrentCulture, LocalResources.GetString("IDS_ISO_FINAL_STRING_SINGLE"), layerNames[0] as string);
            }
            
            m_ed.WriteMessage("\n" + results);
        }

        /// <summary>
        /// Isolates layers by freezing them per viewport
        /// </summary>
        /// <param name="myT">
        /// A Database Transaction
        /// </param>
        private void IsolateLayersByFre(Transaction myT)
        {
            //create arraylist of all layers
            ArrayList layerNames = createLayerList();
            
            // The layers are frozen only in the current viewport, which IsolateLayer has checked
            // is a floating viewport.
            Viewport vpTmp;

            //freeze in viewport, not modelspace
            vpTmp = myT.GetObject(AcApp.DocumentManager.MdiActiveDocument.Editor.CurrentViewportObjectId, OpenMode.ForWrite, false, true) as Viewport;
            // The viewport is opened with the locked-layer flag set, so it can be written even
            // when it sits on a locked layer. All non-selected layers are frozen in this one
            // viewport in a single call, and their global on and frozen flags stay as they are.
            vpTmp.FreezeLayersInViewport(m_arrLayerOffList.GetEnumerator());

            string results;
            // Only the count or the single name is reported, because this mode does not change the
            // current layer.
            if (layerNames.Count > 1)
            {
                results = string.Format(CultureInfo.CurrentCulture, LocalResources.GetString("IDS_ISO_VP_FINAL_STRING_PLURAL"), layerNames.Count);
            }
            else
            {
                results = string.Format(CultureInfo.CurrentCulture, LocalResources.GetString("IDS_ISO_VP_FINAL_STRING_SINGLE"), layerNames[0] as string);
            }
            
            m_ed.WriteMessage("\n" + results);
           
        }

        /// <summary>
        /// Asks whether off, freeze or isolate should act per viewport and stores the answer in the
        /// running command's setting.
        /// </summary>
        private PromptStatus vpFreezeOffPrompt()
        {
            PromptKeywordOptions opts = new PromptKeywordOptions("");
            string strPrompt = "\n";
            // The keyword pair and its default depend on the command. For LAYFRZ the alternative
            // to Vpfreeze is Freeze; for LAYOFF and LAYISO it is Off.
            if (m_command == LayerCommand.LAYOFF)
            {
                strPrompt += LocalResources.GetString("IDS_ISO_VIEWPORT_PROMPT");
                opts.SetMessageAndKeywords(strPrompt, "Vpfreeze Off");

                if (LayerToolsUtils.m_nOFFVpFreeze == 1)
                {
                    opts.Keywords.Default = "Vpfreeze";
                }
                else
                {
                    opts.Keywords.Default = "Off";
                }
            }
            else if (m_command == LayerCommand.LAYFRZ)
            {
                strPrompt += LocalResources.GetString("IDS_LAYFRZ_VIEWPORT_PROMPT");
                opts.SetMessageAndKeywords(strPrompt, "Freeze Vpfreeze");

                if (LayerToolsUtils.m_nFRZVpFreeze == 1)
                {
                    opts.Keywords.Default = "Vpfreeze";
                }
                else
                {
                    opts.Keywords.Default = "Freeze";
                }
            }
            else if (m_command == LayerCommand.LAYISO)
            {
                strPrompt += LocalResources.GetString("IDS_ISO_VIEWPORT_PROMPT");
                opts.SetMessageAndKeywords(strPrompt, "Vpfreeze Off");

                // For LAYISO the Vpfreeze default appears only for state 1, so in lock mode (state
                // 2) Off is offered as the default.
                if (LayerToolsUtils.m_nISOVpState == 1)
                {
                    opts.Keywords.Default = "Vpfreeze";
                }
                else
                {
                    opts.Keywords.Default = "Off";
                }
            }


            PromptResult res = m_ed.GetKeywords(opts);
            if (res.Status == PromptStatus.OK)
            {
                // Freeze is checked together with the command, because only LAYFRZ offers it. Off
                // sets the OFF or ISO value to 0, which for LAYISO also leaves lock mode. Vpfreeze
                // sets the running command's value to 1.
                if ((m_command == LayerCommand.LAYFRZ) &&
                    (string.Compare(res.StringResult, "Freeze", StringComparison.Ordinal) == 0))
                {
                    LayerToolsUtils.m_nFRZVpFreeze = 0;
                }
                else if (string.Compare(res.StringResult, "Off", StringComparison.Ordinal) == 0)
                {
                    if (m_command == LayerCommand.LAYOFF)
                        LayerToolsUtils.m_nOFFVpFreeze = 0;
                    else if (m_command == LayerCommand.LAYISO)
                        LayerToolsUtils.m_nISOVpState = 0;
                }
                else if (string.Compare(res.StringResult, "Vpfreeze", StringComparison.Ordinal) == 0)
                {
                    if (m_command == LayerCommand.LAYOFF)
                        LayerToolsUtils.m_nOFFVpFreeze = 1;
                    else if (m_command == LayerCommand.LAYFRZ)
                        LayerToolsUtils.m_nFRZVpFreeze = 1;
                    else if (m_command == LayerCommand.LAYISO)
                        LayerToolsUtils.m_nISOVpState = 1;
                }

                //save the new default options to the registry
                util.writeDefaultToRegistry();
            }

            // A Cancel is passed back, so offSubPromptSetting and offVpiSubPromptMain can end the
            // pick loop.
            return res.Status;

        }

        /// <summary>
        /// Freezes the picked layer in the current floating viewport and records the change for
        /// undo; ltr is used only for its name in the message.
        /// </summary>
        private void makeLayerVpfreeze(Transaction myT, LayerTableRecord ltr)
        {
            Viewport vpTmp = myT.GetObject(AcApp.DocumentManager.MdiActiveDocument.Editor.CurrentViewportObjectId, OpenMode.ForWrite, false, true) as Viewport;
            // Every id in m_arrLayerOffList is frozen in the viewport; for off and freeze that
            // list holds the one picked layer.
            vpTmp.FreezeLayersInViewport(m_arrLayerOffList.GetEnumerator());
            ArrayList tmp = new ArrayList();
            tmp.Add(0);
            // Only the first id is recorded, matching the single picked layer. The viewport list
            // holds just the integer 0, so undo thaws the layer in whatever viewport is current at
            // that time.
            UndoObject undo = new UndoObject((ObjectId)m_arrLayerOffList[0], UndoObject.UndoType.VPFREEZE, tmp);
            m_arrOldObjIdList.Add(undo);
            // The confirmation message naming the layer is printed only for LAYOFF and LAYFRZ.
            if (m_command == LayerCommand.LAYOFF || m_command == LayerCommand.LAYFRZ)
            {
                m_ed.WriteMessage("\n"+LocalResources.GetString("IDS_FRZ_CURRENT_TURNED_VPFREEZE")+"\n", ltr.Name);
            }
        }

        /// <summary>
        /// Turns off (LAYOFF) or freezes (LAYFRZ) the picked layer globally, asking first when it
        /// is the current layer, and pushes an undo record when a change is made.
        /// </summary>
        private void makeLayerOff(Transaction myT)
        {
            LayerTableRecord ltr = (LayerTableRecord)(myT.GetObject((ObjectId)m_arrLayerOffList[0], OpenMode.ForWrite, false));
            // The current layer is found by comparing CLAYER with the record name,
            // case-sensitively.
            if (string.Compare(AcApp.GetSystemVariable("CLAYER").ToString(), ltr.Name, StringComparison.Ordinal) == 0)
            {
                // LAYFRZ refuses the current layer outright, because AutoCAD does not allow
                // freezing the current layer. A message is printed and no undo record is added.
                if (m_command == LayerCommand.LAYFRZ)
                {
                    m_ed.WriteMessage("\n" + string.Format(CultureInfo.CurrentCulture, LocalResources.GetString("IDS_FRZ_CURRENT_LAYER"), ltr.Name));
                    return;
                }

                string strPrompt;
                if (m_command == LayerCommand.LAYOFF)
                {
                    strPrompt = "\n" + string.Format(CultureInfo.CurrentCulture, LocalResources.GetString("IDS_OFF_CURRENT_RES_OFF"), ltr.Name);
                }
                else
                {
                    strPrompt = "\n" + string.Format(CultureInfo.CurrentCulture, LocalResources.GetString("IDS_FRZ_CURRENT_RES_OFF"), ltr.Name);
                }
                
                // Turning off the current layer needs confirmation through util.getUserResponse;
                // if the user declines, nothing changes and nothing is recorded.
                if (util.getUserResponse(strPrompt, 0))
                {
                    if (m_command == LayerCommand.LAYOFF)
                    {
                        m_ed.WriteMessage("\n" + string.Format(CultureInfo.CurrentCulture, LocalResources.GetString("IDS_OFF_CURRENT_TURNED_OFF"), ltr.Name));
                        ltr.IsOff = true;
                    }
                    else
                    {
                        m_ed.WriteMessage("\n" + string.Format(CultureInfo.CurrentCulture, LocalResources.GetString("IDS_FRZ_CURRENT_TURNED_OFF"), ltr.Name));
                        ltr.IsFrozen = true;
                    }
                    
                    // An undo record of type OFF is pushed only when the layer was actually
                    // changed.
                    ArrayList tmp = new ArrayList();
                    tmp.Add(0);
                    UndoObject undo = new UndoObject((ObjectId)m_arrLayerOffList[0], UndoObject.UndoType.OFF, tmp);
                    m_arrOldObjIdList.Add(undo);

                }
            }
            else
            {
                // A layer that is not current is changed without asking.
                if (m_command == LayerCommand.LAYOFF)
                {
                    m_ed.WriteMessage("\n"+string.Format(CultureInfo.CurrentCulture, LocalResources.GetString("IDS_OFF_CURRENT_TURNED_OFF"), ltr.Name));
                    ltr.IsOff = true;                        
                }
                else //LAYFRZ
                {
                    m_ed.WriteMessage("\n" + string.Format(CultureInfo.CurrentCulture, LocalResources.GetString("IDS_FRZ_CURRENT_TURNED_OFF"), ltr.Name));
                    ltr.IsFrozen = true;
                        
                }
                ArrayList tmp = new ArrayList();
                tmp.Add(0);
                UndoObject undo = new UndoObject((ObjectId)m_arrLayerOffList[0], UndoObject.UndoType.OFF, tmp);
                m_arrOldObjIdList.Add(undo);
            }
        }


        ///<summary>
        ///FUNCTION:		  createLayerList()
        ///
        ///DESCRIPTION:	 Collects the layer names of the selected objects (the selection
        ///               set for LAYISO, the picked object otherwise) and fills the list
        ///               of layer ids to process: for LAYISO all other layers, for the
        ///               other commands the layer of the picked object.
        ///
        ///RETURN:		  the list of collected layer names
        ///</summary>
        private ArrayList createLayerList()
        {
            Database acCurDb = AcApp.DocumentManager.MdiActiveDocument.Database;
            TransactionManager myTM = acCurDb.TransactionManager;

            //will hold layer name of elements selected
            ArrayList layerArray = new ArrayList();
            // IsolateLayer calls this while its own transaction is open, so for isolate this
            // transaction runs nested inside that one.
            using (Transaction myT = myTM.StartTransaction())
            {
                try
                {
                    #region create list of layers
                    if (m_command == LayerCommand.LAYISO)
                    {
                        // Entities are opened even when erased, and each distinct layer name is
                        // kept once, in the order first seen. Example: three objects on A, A and B
                        // give the names A, B.
                        foreach (ObjectId id in m_sset.GetObjectIds())
                        {
                            Entity entTmp = (Entity)(myT.GetObject(id, OpenMode.ForRead, true));
                            if (!layerArray.Contains(entTmp.Layer))
                                layerArray.Add(entTmp.Layer);
                        }
                    }
                    else if (m_command == LayerCommand.LAYOFF ||
                        m_command == LayerCommand.LAYFRZ ||
                        m_command == LayerCommand.LAYVPI)
                    {
                        // The picked entity's layer is collected unless that layer is hidden. In
                        // that case a message is printed and the name list stays empty.
                        Entity entTmp = (Entity)(myT.GetObject(m_ObjId, OpenMode.ForRead, true));
                        if (!(myT.GetObject(entTmp.LayerId, OpenMode.ForRead) as LayerTableRecord).IsHidden)
                            layerArray.Add(entTmp.Layer);
                        else
                            m_ed.WriteMessage("\n" + LocalResources.GetString("IDS_LAYERTOOLS_HIDDEN_LAYER"));

                    }
                    #endregion

                    //get the layer-tabels which contains all layers
                    LayerTable acLyrTbl;
                    acLyrTbl = myT.GetObject(acCurDb.LayerTableId, OpenMode.ForRead, false) as LayerTable;

                    // The whole layer table is scanned, and ids are appended to m_arrLayerOffList
                    // without clearing it first. LAYISO adds the layers for which
                    // util.findLayerInArray finds no match among the collected names, and the
                    // other commands add those it does match. Example: a table of 0, A, B and C
                    // with names A and B gives 0 and C for LAYISO, while a LAYOFF pick on B gives
                    // only B.
                    foreach (ObjectId acObjId in acLyrTbl)
                    {
                        if (m_command == LayerCommand.LAYISO)
                        {
                            #region getLayers
                            string strLayers;
                            strLayers = ((LayerTableRecord)(myT.GetObject(acObjId, OpenMode.ForRead, false))).Name;
                            //is not in list
                            if (!util.findLayerInArray(layerArray, strLayers))
                            {
                                m_arrLayerOffList.Add(acObjId);
                            }
                            #endregion
                        }
                        else if (m_command == LayerCommand.LAYOFF ||
                            m_command == LayerCommand.LAYFRZ || 
                            m_command == LayerCommand.LAYVPI)
                        {
                            #region getLayers
                            string strLayers;
                            strLayers = ((LayerTableRecord)(myT.GetObject(acObjId, OpenMode.ForRead, false))).Name;

                                if (util.findLayerInArray(layerArray, strLayers))
                                {                                  
                                        m_arrLayerOffList.Add(acObjId);                                                                     

                                }

                            #endregion
                        }
                    }

                    // The transaction only read objects; the collected names go back to the caller
                    // for its result message.
                    myT.Commit();
                    return layerArray;
                }
                catch
                {
                    // On failure the error is printed and the names collected so far are returned;
                    // m_arrLayerOffList may then hold only part of the ids.
                    m_ed.WriteMessage("\n" + LocalResources.GetString("IDS_LAYERTOOLS_ERROR_IN_COMMAND"));
                    return layerArray;
                }
            }
        }

        /* Called for OFF, FRZ and VPI subcommands */
        private PromptStatus offVpiSubPromptMain(PromptEntityResult ss, int nestingType)
        {
            if (ss.Status == PromptStatus.OK)
            {
                // The picked id is stored first; with Entity nesting (2), or with a plain pick, it
                // is used as is.
                m_ObjId = ss.ObjectId;
                // Block nesting (1) applies only to a nested result. The first container returned
                // replaces the pick when its block definition is neither an external reference nor
                // an overlay, so the block reference's own layer is acted on; for a pick inside an
                // xref or overlay the nested entity is kept.
                if (nestingType == 1 && ss is PromptNestedEntityResult)  
                {
                    //check if we are inside a external reference or overlay reference via the blockreference
                    //if we are not, we choose the block reference itself instead of the sub entity
                    var containerIds = ((PromptNestedEntityResult)ss).GetContainers();
                    if (containerIds.Length > 0)
                    {
                        var containerId = containerIds[0];  //only the first level of containers                       
                        // This transaction only reads the block reference and its definition, and
                        // it is disposed without a commit.
                        using (Transaction xTr = AcApp.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction())
                        {
                            var br = xTr.GetObject(containerId, OpenMode.ForRead) as BlockReference;
                            if (br != null)
                            {
                                var btr = xTr.GetObject(br.BlockTableRecord, OpenMode.ForRead) as BlockTableRecord;
                                if (btr != null && !btr.IsFromExternalReference && !btr.IsFromOverlayReference)
                                    m_ObjId = containerId;
                            }
                        }
                    }
                }
                // VPI freezes the layer in the other viewports, while off and freeze go through
                // offLayer.
                if (m_command == LayerCommand.LAYVPI)
                {
                    vpiLayer();
                }
                else
                {
                    offLayer();
                }
            
                return PromptStatus.OK;
            }
            else if (ss.Status == PromptStatus.Keyword)
            {
                // Keywords are compared by their global names. A Cancel from a sub-prompt is
                // returned as Cancel so the caller stops the loop; any other outcome falls through
                // and returns Keyword, so the pick prompt repeats.
                if (string.Compare(ss.StringResult, "Settings", StringComparison.Ordinal) == 0)
                {
                    if (offSubPromptSetting() == PromptStatus.Cancel)
                    {
                        return PromptStatus.Cancel;
                    }
                }
                else if (string.Compare(ss.StringResult, "Options", StringComparison.Ordinal) == 0)
                {
                    // For VPI, Options opens the same settings menu as Settings; for off and
                    // freeze it opens the nesting prompt directly.
                    if (m_command == LayerCommand.LAYVPI)
                    {
                        if (offSubPromptSetting() == PromptStatus.Cancel)
                        {
                            return PromptStatus.Cancel;
                        }
                    }
                    else
                    {
                        if (offSubPromptOptions() == PromptStatus.Cancel)
                        {
                            return PromptStatus.Cancel;
                        }
                    }
                }
                else if (string.Compare(ss.StringResult, "Undo", StringComparison.Ordinal) == 0)
                {
                    // Undo reverses only the most recent record, using the VPI or the off and
                    // freeze variant that matches the command.
                    if (m_command == LayerCommand.LAYVPI)
                    {
                        vpiSubPromptUndo();
                    }
                    else
                    {
                        offSubPromptUndo();
                    }
                }
            }
            else if (ss.Status == PromptStatus.Error)
            {
                // An Error status without text prints the nothing-selected message. Only the
                // selection set is dropped here; the pending layer list is kept.
                if (ss.StringResult == null)
                    m_ed.WriteMessage("\n" + LocalResources.GetString("IDS_LAYERTOOLS_NOTHING_SELECTED") );
                m_sset = null;
            }
            else
            {
                // Cancel and any other status drop both the selection and the pending layer list.
                // None also lands here and, after this clearing, lets the caller prompt again.
                m_sset = null;
                m_arrLayerOffList.Clear();
            }
            // The status is passed back unchanged so the calling loop can decide whether to
            // repeat.
            return ss.Status;
        }

        private PromptStatus offSubPromptSetting()
        {
            PromptKeywordOptions opts = new PromptKeywordOptions("");
            // Pressing Enter without a keyword returns None, which the pick loop treats as a
            // reason to prompt again.
            opts.AllowNone = true;

            string strPrompt;
            PromptResult res;
            if (m_command == LayerCommand.LAYVPI)
            {
                strPrompt = "\n" + LocalResources.GetString("IDS_VPI_SETTINGS_TYPE");
                // VPI offers Layouts, Selection and Block, and the Selection entry is passed to
                // util.hidePrompt.
                opts.SetMessageAndKeywords(strPrompt, "Layouts Selection Block");
                IEnumerator ie = opts.Keywords.GetEnumerator();
                //Change keywords in prompt
                util.hidePrompt(ie, "Selection");
                res = m_ed.GetKeywords(opts);
            }
            else
            {
                strPrompt = "\n" + LocalResources.GetString("IDS_LAYERTOOLS_SETTINGS_TYPE");
                // Off and freeze offer Viewports and Block.
                opts.SetMessageAndKeywords(strPrompt, "Viewports Block");
                res = m_ed.GetKeywords(opts);
            }
            

            if (res.Status == PromptStatus.OK)
            {
                // Viewports opens the viewport-freeze prompt, Block or Selection opens the nesting
                // prompt, and Layouts opens the layout-scope prompt; the sub-prompt's status is
                // returned in place of this prompt's own.
                if (string.Compare(res.StringResult, "Viewports", StringComparison.Ordinal) == 0)
                {
                    return vpFreezeOffPrompt();
                }
                else if (string.Compare(res.StringResult, "Block", StringComparison.Ordinal) == 0 ||
                    string.Compare(res.StringResult, "Selection", StringComparison.Ordinal) == 0)
                {
                    return offSubPromptOptions();
                }
                else if (string.Compare(res.StringResult, "Layouts", StringComparison.Ordinal) == 0)
                {
                    return offSubPromptLayouts();
                }
            }
            return res.Status;

        }

        private PromptStatus offSubPromptOptions()
        {
            PromptKeywordOptions opts = new PromptKeywordOptions("");
            string strPrompt = "\n" + LocalResources.GetString("IDS_OFF_SETTINGS_BLOCK_NESTING");
            // Block, Entity and None map to nesting values 1, 2 and 0, and the running command's
            // current value is offered as the default.
            opts.SetMessageAndKeywords(strPrompt, "Block Entity None");
            if (m_command == LayerCommand.LAYOFF)
            {
                if (LayerToolsUtils.m_nOFFBlockNesting == 1)
                {
                    opts.Keywords.Default = "Block";
                }
                else if (LayerToolsUtils.m_nOFFBlockNesting == 2)
                {
                    opts.Keywords.Default = "Entity";
                }
                else
                {
                    opts.Keywords.Default = "None";
                }
            }
            else if (m_command == LayerCommand.LAYFRZ)
            {
                if (LayerToolsUtils.m_nFRZBlockNesting == 1)
                {
                    opts.Keywords.Default = "Block";
                }
                else if (LayerToolsUtils.m_nFRZBlockNesting == 2)
                {
                    opts.Keywords.Default = "Entity";
                }
                else
                {
                    opts.Keywords.Default = "None";
                }
            }
            else
            {
                // This last branch serves LAYVPI and any other command.
                if (LayerToolsUtils.m_nVPIBlockNesting == 1)
                {
                    opts.Keywords.Default = "Block";
                }
                else if (LayerToolsUtils.m_nVPIBlockNesting == 2)
                {
                    opts.Keywords.Default = "Entity";
                }
                else
                {
                    opts.Keywords.Default = "None";
                }
            }


            PromptResult res = m_ed.GetKeywords(opts);
            // Only the running command's nesting value is changed, and any answer other than Block
            // or Entity stores 0. The settings are saved only after a confirmed answer.
            if (res.Status == PromptStatus.OK)
            {
                if (m_command == LayerCommand.LAYOFF)
                {
                    if (string.Compare(res.StringResult, "Block", StringComparison.Ordinal) == 0)
                        LayerToolsUtils.m_nOFFBlockNesting = 1;
                    else if (string.Compare(res.StringResult, "Entity", StringComparison.Ordinal) == 0)
                        LayerToolsUtils.m_nOFFBlockNesting = 2;
                    else
                        LayerToolsUtils.m_nOFFBlockNesting = 0;
                }
                else if (m_command == LayerCommand.LAYFRZ)
                {
                    if (string.Compare(res.StringResult, "Block", StringComparison.Ordinal) == 0)
                        LayerToolsUtils.m_nFRZBlockNesting = 1;
                    else if (string.Compare(res.StringResult, "Entity", StringComparison.Ordinal) == 0)
                        LayerToolsUtils.m_nFRZBlockNesting = 2;
                    else
                        LayerToolsUtils.m_nFRZBlockNesting = 0;
                }
                else if (m_command == LayerCommand.LAYVPI)
                {
                    if (string.Compare(res.StringResult, "Block", StringComparison.Ordinal) == 0)
                        LayerToolsUtils.m_nVPIBlockNesting = 1;
                    else if (string.Compare(res.StringResult, "Entity", StringComparison.Ordinal) == 0)
                        LayerToolsUtils.m_nVPIBlockNesting = 2;
                    else
                        LayerToolsUtils.m_nVPIBlockNesting = 0;
                }


                //save the new default options to the registry
                util.writeDefaultToRegistry();


            }
            return res.Status;

        }

        /// <summary>
        /// Reverses the last off or freeze record for LAYOFF and LAYFRZ.
        /// </summary>
        private void offSubPromptUndo()
        {
            // An empty stack only prints the all-undone message.
            if (m_arrOldObjIdList.Count > 0)
            {
                // Undo here is limited to LAYOFF and LAYFRZ; for any other command a non-empty
                // stack is left as it is.
                if (m_command == LayerCommand.LAYOFF || m_command == LayerCommand.LAYFRZ)
                {

                    TransactionManager myTM = AcApp.DocumentManager.MdiActiveDocument.Database.TransactionManager;
                    // Only the last record is taken, so each Undo keyword steps back one applied
                    // pick.
                    int i = m_arrOldObjIdList.Count - 1;
                    using (Transaction myT = myTM.StartTransaction())
                    {
                        try
                        {
                            UndoObject uobj = (UndoObject)m_arrOldObjIdList[i];
                            LayerTableRecord ltr = (LayerTableRecord)(myT.GetObject(uobj.objId, OpenMode.ForWrite, false));
                            switch (uobj.uType)
                            {
                                case (UndoObject.UndoType.OFF):
                                    {
                                        // OFF records made under LAYFRZ are thawed and
                                        // regenerated, while those made under LAYOFF are turned
                                        // back on without a regeneration.
                                        if (m_command == LayerCommand.LAYFRZ)
                                        {
                                            ltr.IsFrozen = false;
                                            m_modifiedLayers.Add(uobj.objId);
                                            CoreLayerUtilities.RegenLayers((ObjectId[])(m_modifiedLayers.ToArray(typeof(ObjectId))), m_regenPending, m_regenRequired);
                                            m_modifiedLayers.Clear();

                                        }
                                        else
                                        {
                                            ltr.IsOff = false;
                                        }
                                        break;
                                    }
                                case (UndoObject.UndoType.VPFREEZE):
                                    {
                                        // VPFREEZE records carry no viewport id, so the layer is
                                        // thawed in the viewport that is current when Undo runs,
                                        // and that layer is then regenerated.
                                        Viewport vpTmp = myT.GetObject(AcApp.DocumentManager.MdiActiveDocument.Editor.CurrentViewportObjectId, OpenMode.ForWrite , false, true) as Viewport;
                                        ArrayList arr = new ArrayList();
                                        arr.Add(uobj.objId);
                                        vpTmp.ThawLayersInViewport(arr.GetEnumerator());
                                        m_modifiedLayers.Add(uobj.objId);
                                        CoreLayerUtilities.RegenLayers((ObjectId[])(m_modifiedLayers.ToArray(typeof(ObjectId))), m_regenPending, m_regenRequired);
                                        m_modifiedLayers.Clear();
                                        break;
                                    }
                            }
                            // The record is removed only after its change has been applied. If
                            // anything throws, the catch returns, the transaction ends without a
                            // commit and the record stays on the stack.
                            m_arrOldObjIdList.RemoveAt(i);
                            myT.Commit();
                        }
                        catch
                        {
                            return;
                        }
                    }
                }
            }
            else
            {
                m_ed.WriteMessage("\n" + LocalResources.GetString("IDS_OFF_SETTINGS_ALL_UNDONE"));
            }
        }

        /// <summary>
        /// Reverses the last VPI record by thawing its layer in exactly the viewports recorded when
        /// it was frozen.
        /// </summary>
        private void vpiSubPromptUndo()
        {
            if (m_arrOldObjIdList.Count > 0)
            {
                    TransactionManager myTM = AcApp.DocumentManager.MdiActiveDocument.Database.TransactionManager;
                    // Example: a record for layer Doors with viewports B and D thaws Doors in B
                    // and D only, then regenerates Doors. A record whose viewport list is empty
                    // just regenerates the layer and is removed.
                    int i = m_arrOldObjIdList.Count - 1;
                    using (Transaction myT = myTM.StartTransaction())
                    {
                        try
                        {
                            UndoObject uobj = (UndoObject)m_arrOldObjIdList[i];
                            LayerTableRecord ltr = (LayerTableRecord)(myT.GetObject(uobj.objId, OpenMode.ForWrite, false));
                            foreach (ObjectId vPortId in uobj.viewportIds)
                            {
                                Viewport vpTmp = myT.GetObject(vPortId, OpenMode.ForWrite, false, true) as Viewport;
                                ArrayList arr = new ArrayList();
                                arr.Add(uobj.objId);
                                vpTmp.ThawLayersInViewport(arr.GetEnumerator());
                            }
                            m_modifiedLayers.Add(uobj.objId);
                            CoreLayerUtilities.RegenLayers((ObjectId[])(m_modifiedLayers.ToArray(typeof(ObjectId))), m_regenPending, m_regenRequired);
                            m_modifiedLayers.Clear();
                            // As in offSubPromptUndo, the record is removed only on success; a
                            // failure leaves it on the stack for another try.
                            m_arrOldObjIdList.RemoveAt(i);
                            myT.Commit();
                        }
                        catch
                        {
                            return;
                        }
                    }
            }
            else
            {
                m_ed.WriteMessage("\n" + LocalResources.GetString("IDS_OFF_SETTINGS_ALL_UNDONE"));
            }
        }

        /// <summary>
        /// Asks whether VPI freezes in the viewports of the current layout or of all layouts.
        /// </summary>
        private PromptStatus offSubPromptLayouts()
        {
            PromptKeywordOptions opts = new PromptKeywordOptions("");
            string strPrompt = "\n" + LocalResources.GetString("IDS_VPI_LAYOUT_PROMPT");
            // Current maps to 1 and All to 0, and any confirmed answer other than Current stores
            // 0.
            opts.SetMessageAndKeywords(strPrompt, "All Current");
            if (LayerToolsUtils.m_nVPILayout == 1)
            {
                opts.Keywords.Default = "Current";
            }
            else
            {
                opts.Keywords.Default = "All";
            }

            PromptResult res = m_ed.GetKeywords(opts);
            if (res.Status == PromptStatus.OK)
            {
                if (string.Compare(res.StringResult, "Current", StringComparison.Ordinal) == 0)
                {
                    LayerToolsUtils.m_nVPILayout = 1;
                }
                else
                {
                    LayerToolsUtils.m_nVPILayout = 0;
                }
                //save the new default options to the registry
                util.writeDefaultToRegistry();
            }
            return res.Status;

        }

        /// <summary>
        /// Applies one off or freeze pick: it collects the picked layer, then either freezes it in
        /// the current viewport or turns it off or freezes it globally.
        /// </summary>
        private void offLayer()
        {
            // put the layer names in an arraylist so that I can find them from within a document transaction
            createLayerList();
            //create the transaction here for edits
            if (m_arrLayerOffList.Count > 0)
            {
                // The edits run only when createLayerList produced an id; after a pick on a hidden
                // layer nothing is changed, and the finally block below is not reached.
                Database acCurDb = AcApp.DocumentManager.MdiActiveDocument.Database;
                TransactionManager myTM = acCurDb.TransactionManager;
                //start transaction
                using (Transaction myT = myTM.StartTransaction())
                {
                    try
                    {
                        
                        //get current viewport
                        short sCurrVppt = (short)AcApp.GetSystemVariable("CVPORT");
                        //check if we are on an layout that allows vpfreeze and that the option vpfreeze is set

                        bool useVpFreeze = LayerToolsUtils.m_nOFFVpFreeze == 1;
                        // LAYOFF uses its own viewport-freeze setting, and LAYFRZ replaces it with
                        // the FRZ setting.
                        if (m_command == LayerCommand.LAYFRZ)
                        {
                            useVpFreeze = LayerToolsUtils.m_nFRZVpFreeze == 1;
                        }

                        // Viewport freeze is used only in a paper space layout with a floating
                        // viewport current (CVPORT not 1). Otherwise the layer is turned off or
                        // frozen globally, even when the setting is on.
                        if (acCurDb.TileMode == false && sCurrVppt != 1 && useVpFreeze)
                        {
                            LayerTableRecord ltr = new LayerTableRecord();
                            // The first id is the picked layer, because for off and freeze
                            // createLayerList adds only that layer.
                            ltr = (LayerTableRecord)(myT.GetObject((ObjectId)m_arrLayerOffList[0], OpenMode.ForWrite, false));
                            //check if the current layer is the one select
                            if (string.Compare(AcApp.GetSystemVariable("CLAYER").ToString(), ltr.Name, StringComparison.Ordinal) == 0)
                            {
                                // Freezing the current layer in a viewport needs confirmation; if
                                // the user declines, nothing is changed or recorded, but the
                                // transaction still commits.
                                string strPrompt = "\n" + string.Format(CultureInfo.CurrentCulture, LocalResources.GetString("IDS_OFF_CURRENT_RES_VPFREEZE"), ltr.Name);
                                if (util.getUserResponse(strPrompt, 0))
                                {
                                    makeLayerVpfreeze(myT, ltr);
                                }
                            }
                            else
                            {
                                makeLayerVpfreeze(myT, ltr);
                            }
                        }
                        else
                        {
                            makeLayerOff(myT);
                        }
                        
                        //data sealed and checked, commit before returning
                        myT.Commit();
                        return;
                    }
                    catch
                    {
                        // Errors are reported, and the transaction is disposed without a commit,
                        // so the pick leaves no change.
                        m_ed.WriteMessage("\n" + LocalResources.GetString("IDS_LAYERTOOLS_ERROR_IN_COMMAND"));
                        return;
                    }
                    finally
                    {
                        //empty list
                        m_arrLayerOffList.Clear();
                        // The list and the selection are cleared after every applied pick, so the
                        // next pick starts from an empty list.
                        m_sset = null;
                    }
                }

            }
        }

        /// <summary>
        /// Freezes the picked layer in every eligible viewport except the current one and records
        /// exactly those viewports for undo.
        /// </summary>
        private void vpiLayer()
        {
            ArrayList layerNames = createLayerList();
            Database acCurDb = AcApp.DocumentManager.MdiActiveDocument.Database;
            TransactionManager myTM = acCurDb.TransactionManager;

            using (Transaction myT = myTM.StartTransaction())
            {
                try
                {
                    //get a list of all viewports inside this layout-tab
                    ArrayList arrVpportIds = new ArrayList();

                    ObjectIdCollection idCollVports;
                    // Layout setting 1 limits the search to the viewports of the current layout,
                    // and any other value takes the viewports returned by the database.
                    if (LayerToolsUtils.m_nVPILayout == 1)
                    {
                        ObjectId id = LayoutManager.Current.GetLayoutId(LayoutManager.Current.CurrentLayout);

                        Layout lyTmp = (Layout)myT.GetObject(id, OpenMode.ForRead);

                        idCollVports = lyTmp.GetViewports();
                    }
                    else
                    {
                        idCollVports = acCurDb.GetViewports(false);
                    }
                    foreach (ObjectId oId in idCollVports)
                    {

                        // Viewports are opened for write even when they sit on a locked layer,
                        // because freezing writes to the viewport.
                        Viewport vpTmp = myT.GetObject(oId, OpenMode.ForWrite, false, true) as Viewport;

                        LayerTableRecord lrTr = myT.GetObject(vpTmp.LayerId, OpenMode.ForRead, false) as LayerTableRecord;
                        // A viewport is skipped when its layer is locked, when it is the paper
                        // space viewport (number 1) or when it is the current viewport, so the
                        // layer stays visible in the current viewport. Example: paper viewport 1
                        // plus floating A (current), B, and C on a locked layer: only B is frozen
                        // and recorded.
                        if (lrTr.IsLocked == false && vpTmp.Number != 1 && oId != m_ed.CurrentViewportObjectId)
                        {
                            vpTmp.FreezeLayersInViewport(m_arrLayerOffList.GetEnumerator());
                            arrVpportIds.Add(oId);
                        }
                    }

                    //memory undo

                    UndoObject undo = new UndoObject((ObjectId)m_arrLayerOffList[0], UndoObject.UndoType.VPFREEZE, arrVpportIds);
                    // One record holds the picked layer and the viewports changed above, possibly
                    // none. If the layer list is empty, indexing it throws, and the catch leaves
                    // the viewport changes uncommitted.
                    m_arrOldObjIdList.Add(undo);

                    // LAYOUTREGENCTL is a short system variable, unboxed as short and then
                    // widened. When it is 2, it is set to 0 and straight back to 2 before the
                    // commit; values 0 and 1 are left alone.
                    int tempLayoutRegenVar = (short)AcApp.GetSystemVariable("LAYOUTREGENCTL");

                    //if the new drawing ctl overriedes the layersetting it has to be set
                    //to the old one after this command is executed and versa.
                    if (tempLayoutRegenVar == 2)
                    {
                        // if it is 1 or 0 there is no problem, and the command performs ok.
                        AcApp.SetSystemVariable("LAYOUTREGENCTL", 0);
                        AcApp.SetSystemVariable("LAYOUTREGENCTL", tempLayoutRegenVar);
                    }

                    //data sealed and checked, commit before returning
                    myT.Commit();
                    // The message names the first collected layer, which is the picked object's
                    // layer.
                    m_ed.WriteMessage("\n" + LocalResources.GetString("IDS_VPI_HAS_BEEN_FROZEN"), layerNames[0] as string);
                    return;
                }
                catch
                {
                    // On any failure the error is printed, and the finally block still empties the
                    // list and drops the selection.
                    m_ed.WriteMessage("\n" + LocalResources.GetString("IDS_LAYERTOOLS_ERROR_IN_COMMAND"));
                    return;
                }
                finally
                {
                    //empty list
                    m_arrLayerOffList.Clear();
                    m_sset = null;
                }
            }

        }
    }
}
