/*
 * Three-choice radio group bound to RemovalMode. Its title and item values are resource names that
 * RDRadioButtonGroup resolves when it first builds its items.
 */
using Autodesk.RasterDesign.Constants;

namespace Autodesk.RasterDesign.Ribbon
{
    public class RDRadioButtonGroup_VToolsRemoval : RDRadioButtonGroup
    {

        public RDRadioButtonGroup_VToolsRemoval()
        {
            TitleText = "STR_VToolsRemovalCont_Title";
            TitleString0 = "STR_VToolsRemovalCont_Item0";
            TitleString1 = "STR_VToolsRemovalCont_Item1";
            TitleString2 = "STR_VToolsRemovalCont_Item2";
            VarName = "RemovalMode";
        }

    }
}
