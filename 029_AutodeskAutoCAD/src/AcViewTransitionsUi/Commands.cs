/*
 * Registers the AutoCAD command vtoptions, which shows OptionsForm as a modal dialog and disposes
 * it once the dialog closes.
 */
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.AcViewTransitionsUi
{
    public class Commands
    {
        /// <summary>
        /// The Transparent flag lets vtoptions run while another command is active.
        /// </summary>
        [CommandMethod("AcViewTransitionsCommands", "vtoptions", "vtoptions", CommandFlags.Transparent)]
        public void VtOptions()
        {
            using (OptionsForm dlg = new OptionsForm())
            {
                // Show the  WinForm dialog
                Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(dlg);
            }
        }
    }
}
