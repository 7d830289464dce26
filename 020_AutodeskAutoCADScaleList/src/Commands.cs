/*
 * Registers the scale-list commands in AutoCAD. "scalelistedit" reads the MEASUREMENT system
 * variable and shows a ScaleListForm modally. DefaultScaleListEditCmd shows the same form, but
 * with its first argument true and a measurement value supplied by the caller. "objectscale" hands
 * the whole command to the native objectScale routine when the editor uses the command-line
 * interface. Otherwise it turns ANNOALLVISIBLE on if it was 0, takes the pick-first selection or
 * prompts for one, and builds an ObjectScaleListForm from it. It then restores ANNOALLVISIBLE on
 * both the cancel path and the normal path.
 */
using System;
using System.Text;
using System.Windows.Forms;
using Autodesk.AutoCAD.DatabaseServices;
using System.Runtime.CompilerServices;



using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.ApplicationServices;
using Application = Autodesk.AutoCAD.ApplicationServices.Application;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Internal;
using System.Runtime.InteropServices;


namespace Autodesk.AutoCAD.ScaleList
{
    public class Commands
    {
        /// <summary>
        /// Native entry point exported by AcApp.crx and called with no arguments. It is used only
        /// on the command-line path of ObjectScaleCmd.
        /// </summary>
        [DllImport("AcApp.crx", EntryPoint = "objectScale")]
        private static extern void objectScale();

        /// <summary> 
        /// This function show the Dialog to edit the ScaleList.
        /// </summary>
        [CommandMethod("ScaleListCommands", "scalelistedit", "scalelistedit", CommandFlags.Transparent)]
        public static void ScaleListEditCmd()
        {
            // The system variable comes back as a boxed Int16. It must be unboxed as Int16 before
            // it widens to int, because a direct (int) cast of the boxed value would throw
            // InvalidCastException.
            int measurement = (Int16)Application.GetSystemVariable("MEASUREMENT");
            ScaleListForm dialog = new ScaleListForm(false, measurement);
            Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(null, dialog);

        }
        
        /// <summary>
        /// This method has no CommandMethod attribute, so it runs only when other code calls it
        /// with a measurement value.
        /// </summary>
        public static void DefaultScaleListEditCmd(int measurement)
        {
            ScaleListForm dialog = new ScaleListForm(true, measurement);
            Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(null, dialog);

        }

        /// This function show the Dialog to select the ScaleList for selected Entities.
        [CommandMethod("ScaleListCommands", "objectscale", "objectscale", CommandFlags.Transparent | CommandFlags.UsePickSet | CommandFlags.NoPaperSpace)]
        public static void ObjectScaleCmd()
        {
            Editor ed = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor;

            // In command-line mode the native routine handles everything, so none of the
            // ANNOALLVISIBLE changes or selection prompts below take place.
            if (ed.UseCommandLineInterface == true)
            {
                objectScale();
                return;
            }

            short original_annoallvisible = (Int16)Application.GetSystemVariable("ANNOALLVISIBLE");
            bool bAnnoAllVisibleChanged = false;
            SelectionSet new_ss;
            PromptSelectionResult psr;
            ObjectScaleListForm dialog;

            // The setting is changed only when it is 0, and bAnnoAllVisibleChanged records that.
            // Any nonzero value is left alone and is never written back.
            if (original_annoallvisible == 0)
            {
                bAnnoAllVisibleChanged = true;
                short new_annoallvisible = 1;
                Application.SetSystemVariable("ANNOALLVISIBLE", new_annoallvisible);
            }

            //Check if there is pick-first selection set
            psr = ed.SelectImplied();

            // The pick-first set is used only when it is OK and non-empty. An empty implied
            // selection falls through to an interactive prompt.
            if (psr.Status == PromptStatus.OK && psr.Value.Count > 0)
            {
                new_ss = psr.Value;
            }
            else
            {
                PromptSelectionOptions pso = new PromptSelectionOptions();
                pso.AllowSubSelections = true;
                pso.MessageForAdding = ScaleListStrings.GetString("IDS_SELECT_ANNOTATIVE_OBJECTS");
                pso.RejectObjectsFromNonCurrentSpace = true;
                pso.RejectObjectsOnLockedLayers = true;
                psr = ed.GetSelection(pso);
                // The prompt repeats for any status other than Cancel or OK, so the user leaves
                // only by selecting or cancelling.
                while (psr.Status != PromptStatus.Cancel && psr.Status != PromptStatus.OK)
                {
                    psr = ed.GetSelection(pso);
                }
                // On cancel, ANNOALLVISIBLE must be restored before the early return, or the
                // drawing would keep the forced value of 1.
                if (psr.Status == PromptStatus.Cancel)
                {
                    if (bAnnoAllVisibleChanged)
                    {
                        Application.SetSystemVariable("ANNOALLVISIBLE", original_annoallvisible);
                    }

                    return;
                }
                new_ss = psr.Value;               
            }

            dialog = new ObjectScaleListForm(new_ss);
            // The form's constructor examines the selection and sets bInvokeDialog. When it is
            // false, no dialog is shown, but the restore below still runs.
            if (dialog.bInvokeDialog == true) //if bInvokeDialog == false, we don't need to bring up the dialog
            {
                Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(null, dialog);
            }

            if (bAnnoAllVisibleChanged)
            {
                Application.SetSystemVariable("ANNOALLVISIBLE", original_annoallvisible);
            }

        }

    }

}
