/*
 * Toggle button bound to EnableSelectedMask, with EnableMaskActive as its dependent variable. It
 * runs the IENABLEMASK command in the active drawing whenever its value changes outside an ignored
 * update.
 */
using Autodesk.RasterDesign.Constants;

using Autodesk.AutoCAD.ApplicationServices;

namespace Autodesk.RasterDesign.Ribbon
{
    public class RDRibbonToggleButton_EnableMask : RDRibbonToggleButton
    {
        /// <summary>
        /// The trailing space submits the command the way pressing Enter does.
        /// </summary>
        private static string ENABLEMASK_COMMANDNAME = "IENABLEMASK ";

        public RDRibbonToggleButton_EnableMask()
        {
            VarName = "EnableSelectedMask";
            DependVarName = "EnableMaskActive";
        }

        public override void OnMainPropertyChanged()
        {
            if (!IgnoreValueChange)
            {
                Autodesk.AutoCAD.ApplicationServices.Document acDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
                acDoc.SendStringToExecute(ENABLEMASK_COMMANDNAME, true, false, true);
            }
        }
    }
}
