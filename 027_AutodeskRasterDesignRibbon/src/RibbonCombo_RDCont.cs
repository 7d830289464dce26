/*
 * Ribbon combo boxes set up like RDChecklistButton, but with only an icon and a title tooltip from
 * resources. CopyFrom carries the names over, and OnInitialized loads the 16-pixel icon and
 * resolves the tooltip. A COLORTHEME handler reloads the icon when the theme changes, and the
 * subclasses only set the tooltip resource name.
 */
using System;


using System.ComponentModel;
using Autodesk.RasterDesign.Constants;
using Autodesk.RasterDesign.Ribbon;

using Autodesk.AutoCAD.Windows.Data;
using Autodesk.AutoCAD.ApplicationServices;

namespace Autodesk.RasterDesign.Ribbon
{
    public class RDRibbonCombo : Autodesk.Windows.RibbonCombo
    {
        #region RDCont Implement

        public string IconName { get; set; }
        public string titleToolTipResName { get; set; }

        public override void CopyFrom(Autodesk.Windows.RibbonItem source)
        {
            // The source must be an RDRibbonCombo. With any other type tmp is null and the next
            // line throws.
            RDRibbonCombo tmp = source as RDRibbonCombo;
            this.IconName = tmp.IconName;
            this.titleToolTipResName = tmp.titleToolTipResName;

            base.CopyFrom(source);
            
            //Set rollover tooltip text.
            if (!string.IsNullOrEmpty(this.Text))
            {
                // The copied text serves as the tooltip until OnInitialized finds a tooltip
                // resource.
                this.ToolTip = new RDToolTip(this.Text);
            }
        }

        protected override void OnInitialized(object sender, System.EventArgs e)
        {
            // An empty IconName gives a null image.
            this.Image = RibbonArx.LoadImage(this.IconName, new System.Drawing.Size(16, 16));

            base.OnInitialized(sender, e);

            //Set custom text if available in the resxfile!
            string tmpText = null;

            // A null or unresolved resource name keeps the tooltip that was set earlier.
            tmpText = RibbonArx.GetResourceString(titleToolTipResName);
            if (!string.IsNullOrEmpty(tmpText))
            {
                this.ToolTip = new RDToolTip(tmpText);
            }

            // A handler is added on each initialization, and it reloads the icon for the current
            // theme.
            SystemVariable systemVariable = Application.UIBindings.SystemVariables["COLORTHEME"];
            if (systemVariable != null) // Attach event handler
                systemVariable.PropertyChanged += new PropertyChangedEventHandler(UpdateCurrentImage);
        }

        private void UpdateCurrentImage(object sender = null, PropertyChangedEventArgs e = null)
        {
            Image = RibbonArx.LoadImage(IconName, new System.Drawing.Size(16, 16));
        }

        #endregion

    }

    public class RDRibbonCombo_ImageDetach : RDRibbonCombo
    {
        public RDRibbonCombo_ImageDetach()
        {
            this.titleToolTipResName = "STR_ImageDetachCont_TitleToolTip";
        }
    }

    public class RDRibbonCombo_PromptOptions : RDRibbonCombo
    {
        public RDRibbonCombo_PromptOptions()
        {
            this.titleToolTipResName = "STR_PromptOptionsCont_TitleToolTip";
        }
    }

    public class RDRibbonCombo_VToolsRemoval : RDRibbonCombo
    {
        public RDRibbonCombo_VToolsRemoval()
        {
            this.titleToolTipResName = "STR_VToolsRemovalCont_TitleToolTip";
        }
    }
}
