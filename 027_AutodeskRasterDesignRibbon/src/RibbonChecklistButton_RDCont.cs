/*
 * Ribbon controls whose visible texts come from resource names. RDChecklistButton stores those
 * names and carries them across CopyFrom. In OnInitialized it loads a 16-pixel icon, resolves the
 * title, the tooltip and each item's text and tooltip, and subscribes to COLORTHEME so the icon is
 * reloaded when the theme changes. The subclasses only set resource-name prefixes, and RDLabelCont
 * ignores values pushed from RD properties.
 */
using System;


using System.ComponentModel;
using Autodesk.RasterDesign.Constants;

using Autodesk.RasterDesign.ApplicationServices;
using Autodesk.RasterDesign.Ribbon;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.Windows;
using Autodesk.AutoCAD.Windows.Data;
using Autodesk.AutoCAD.ApplicationServices;

namespace Autodesk.RasterDesign.Ribbon
{
    public class RDLabelCont : RDRibbonItem
    {
        #region RDCont Implement
        public override void SetUIContFromRDProperty(string varName, object value)
        {
        }
        #endregion
    }

    public class RDChecklistButton : Autodesk.Windows.RibbonChecklistButton
    {
        #region RDCont Implement

        public string IconName { get; set; }
        public string titleTextResName { get; set; }

        public string titleToolTipResName { get; set; }

        public string itemResName { get; set; }

        public string itemTooltipResName { get; set; }
        



        public override void CopyFrom(Autodesk.Windows.RibbonItem source)
        {
            // The source must be an RDChecklistButton. With any other type tmp is null and the
            // first copy throws.
            RDChecklistButton tmp = source as RDChecklistButton;
            this.IconName = tmp.IconName;
            this.titleTextResName = tmp.titleTextResName;
            this.titleToolTipResName = tmp.titleToolTipResName;
            this.itemResName = tmp.itemResName;
            this.itemTooltipResName = tmp.itemTooltipResName;

            base.CopyFrom(source);

            //Set rollover tooltip text.
            if (!string.IsNullOrEmpty(this.Text))
            {
                // The copied text becomes the default tooltip. OnInitialized replaces it when a
                // title tooltip resource resolves.
                this.ToolTip = new RDToolTip(this.Text);
    
            }
        }

        protected override void OnInitialized(object sender, System.EventArgs e)
        {
            // LoadImage returns null for an empty IconName, so an item without an icon name gets
            // no image.
            this.Image = RibbonArx.LoadImage(this.IconName, new System.Drawing.Size(16, 16));

            base.OnInitialized(sender, e);

            //Set custom text if available in the resxfile!
            string tmpText = null;
            // A missing or failing resource returns null, and the existing Text and ToolTip are
            // then kept.
            tmpText = RibbonArx.GetResourceString(this.titleTextResName);
            if (!string.IsNullOrEmpty(tmpText))
            {
                this.Text = tmpText;
            }

            tmpText = RibbonArx.GetResourceString(this.titleToolTipResName);
            if (!string.IsNullOrEmpty(tmpText))
            {
                this.ToolTip = new RDToolTip(tmpText);
            }

            if (!string.IsNullOrEmpty(this.itemResName))
            {
                // Per-item names are the prefix plus the index, for example
                // STR_SnapOverrideCont_Item0 for the first item. An item's tooltip starts as its
                // text and is replaced by the itemTooltipResName entry when that resolves. With no
                // itemResName, no item resources are read.
                for (int itemindx = 0; itemindx < this.Items.Count; itemindx++)
                {
                    var item = this.Items[itemindx];
                    tmpText = RibbonArx.GetResourceString(this.itemResName + itemindx.ToString());
                    if (!string.IsNullOrEmpty(tmpText))
                    {
                        item.Text = tmpText;
                        item.ToolTip = new RDToolTip(tmpText);
                    }

                    if (!string.IsNullOrEmpty(this.itemTooltipResName))
                    {
                        tmpText = RibbonArx.GetResourceString(this.itemTooltipResName + itemindx.ToString());
                        if (!string.IsNullOrEmpty(tmpText))
                        {
                            item.ToolTip = new RDToolTip(tmpText);
                        }
                    }

                }
            }


            // Each OnInitialized call adds another handler. The handler reloads the icon, which
            // picks the _dark file or the plain file through RibbonArx.isDark.
            SystemVariable systemVariable = Application.UIBindings.SystemVariables["COLORTHEME"];
            if (systemVariable != null) // Attach event handler
                systemVariable.PropertyChanged += new PropertyChangedEventHandler(UpdateCurrentImage);
        }

        /// <summary>
        /// The default parameters also let this handler be called with no arguments.
        /// </summary>
        private void UpdateCurrentImage(object sender = null, PropertyChangedEventArgs e = null)
        {
            Image = RibbonArx.LoadImage(IconName, new System.Drawing.Size(16, 16));
        }

        #endregion
    }

    public class RDChecklistButton_SnapOverride : RDChecklistButton
    {
        public RDChecklistButton_SnapOverride()
        {
            this.itemResName = "STR_SnapOverrideCont_Item";
            this.titleTextResName = "STR_SnapOverrideCont_Title";
            this.titleToolTipResName = "STR_SnapOverrideCont_TitleToolTip";
        }
    }

    /// <summary>
    /// This is the only subclass that also sets item tooltip resources.
    /// </summary>
    public class RDChecklistButton_Intersection : RDChecklistButton
    {
        public RDChecklistButton_Intersection()
        {
            this.itemResName = "STR_IntersectionCont_Item";
            this.itemTooltipResName = "STR_IntersectionCont_ItemToolTip";
            this.titleTextResName = "STR_IntersectionCont_Title";
            this.titleToolTipResName = "STR_IntersectionCont_TitleToolTip";
        }
    }

    public class RDChecklistButton_MergeOptions : RDChecklistButton
    {
        public RDChecklistButton_MergeOptions()
        {
            this.itemResName = "STR_MergeOptionsCont_Item";
            this.titleTextResName = "STR_MergeOptionsCont_Title";
            this.titleToolTipResName = "STR_MergeOptionsCont_TitleToolTip";
        }
    }
}
