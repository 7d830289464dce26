/*
 * Defines two AutoCAD commands. BLOOKUPTABLE runs only inside the block editor: it takes one
 * pre-selected block lookup action, or keeps prompting until the user picks one, reads its Element
 * id and passes that id to LookupDialogApplication.InvokeLookupDialog. BESETTINGS shows
 * BESettingsWindow as a modal window.
 */
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Internal.DatabaseServices;
using Autodesk.AutoCAD.Runtime;

namespace Autodesk.AutoCAD.AuthoringEnvironment
{
    /// <summary>
    /// Includes all the Authoring Environment commands available via command line.
    /// </summary>
    public class Commands
    {
        #region Adapted from Cmd_BLOOKUPTABLE()
        /// <summary>
        /// Launches the AcBlkParamLook Dialog with the connection environment
        /// for the selected BEA.
        /// </summary>
        [CommandMethod("AcAeNetCommands", "BlookupTable", "BlookupTable", CommandFlags.UsePickSet, "BLOOKUPTABLE")]
        public void BlookupTable()
        {
            string strMessage;
            Editor ed = Application.DocumentManager.MdiActiveDocument.Editor;
            // BLOCKEDITOR is 0 when the block editor is closed, so the command prints
            // CmdNotAllowed and stops.
            if (0 == (short)Application.GetSystemVariable("BLOCKEDITOR"))
            {
                strMessage = LocalResources.GetString("CmdNotAllowed");
                ed.WriteMessage(strMessage);
                return;
            }
            strMessage = LocalResources.GetString("PromptSelectLookup");
            PromptEntityOptions peo = new PromptEntityOptions(strMessage);
            // AllowNone lets the user press Enter at the prompt. That returns a status other than
            // OK, which ends the command without opening a dialog.
            peo.AllowNone = true;
            ObjectId bea = ObjectId.Null;
            Database db = Application.DocumentManager.MdiActiveDocument.Database;
            // CommandFlags.UsePickSet lets SelectImplied see objects selected before the command
            // started. The selection is used only when it holds exactly one object and that object
            // is a BlockLookupActionEntity.
            PromptSelectionResult selRes = ed.SelectImplied();
            if (selRes.Status == PromptStatus.OK &&
                 selRes.Value.Count == 1)
            {
                //If a BEA is pre-selected, it is used for the connection.
                using (Transaction tr = db.TransactionManager.StartTransaction())
                {
                    BlockLookupActionEntity actionEnt = tr.GetObject(selRes.Value[0].ObjectId,
                        OpenMode.ForRead) as BlockLookupActionEntity;
                    if (actionEnt != null)
                    {
                        bea = actionEnt.Element;
                    }
                    tr.Commit();
                }
            }
            if (bea.IsNull)
            {
                // If no BEAs were selected, prompt user
                while (true)
                {
                    //Prompt user to select BEA.
                    PromptEntityResult res = ed.GetEntity(peo);
                    // Cancel, or Enter on an empty prompt, ends the command here.
                    if (res.Status != PromptStatus.OK)
                        return;
                    using (Transaction tr = db.TransactionManager.StartTransaction())
                    {
                        BlockLookupActionEntity actionEnt = tr.GetObject(res.ObjectId,
                        OpenMode.ForRead) as BlockLookupActionEntity;
                        if (actionEnt != null)
                        {
                            bea = actionEnt.Element;
                            // A lookup action ends the loop. Any other entity prints
                            // ErrNotLookupAction and the prompt repeats.
                            break;
                        }
                        else
                        {
                            strMessage = LocalResources.GetString("ErrNotLookupAction");
                            ed.WriteMessage(strMessage);
                        }
                        tr.Commit();
                    }
                }
            }

            // Also stops when the chosen lookup action's Element is a null id.
            if (bea.IsNull)
                return;

            LookupDialogApplication.InvokeLookupDialog(bea);
        }
        #endregion

        [CommandMethod("AcAeNetCommands", "BESETTINGS", "BESETTINGS", CommandFlags.Modal, "BESETTINGS")]
        public void BESettings()
        {
            Application.ShowModalWindow(new BESettingsWindow());
        }
    }
}
