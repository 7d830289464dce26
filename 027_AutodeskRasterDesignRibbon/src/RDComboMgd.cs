/*
 * Holds one shared, eagerly created instance of each of five Raster Design ribbon control groups
 * in static fields, so every caller works with the same object.
 */
namespace Autodesk.RasterDesign.Ribbon
{
    public class RDComboMgd
    {
        public static RDRadioButtonGroup_ImageDetach instance_ImageDetach = new RDRadioButtonGroup_ImageDetach();
        public static RDRadioButtonGroup_PromptOption instance_PromptOption = new RDRadioButtonGroup_PromptOption();
        public static RDCheckBoxGroup_MergeOptions instance_MergeOptions = new RDCheckBoxGroup_MergeOptions();
        public static RDRadioButtonGroup_VToolsRemoval instance_VToolsRemoval = new RDRadioButtonGroup_VToolsRemoval();
        public static ImageInsertionCombo instance_ImageInsertCombo = new ImageInsertionCombo();
    }
}
