/*
 * Three-choice radio group bound to ImageDetachMode. Its title and item values are resource names
 * that RDRadioButtonGroup resolves when it first builds its items.
 */
using Autodesk.RasterDesign.Constants;

namespace Autodesk.RasterDesign.Ribbon
{
    public class RDRadioButtonGroup_ImageDetach : RDRadioButtonGroup
    {

        public RDRadioButtonGroup_ImageDetach()
        {
            TitleText = "STR_ImageDetachCont_Title";
            TitleString0 = "STR_ImageDetachCont_Item0";
            TitleString1 = "STR_ImageDetachCont_Item1";
            TitleString2 = "STR_ImageDetachCont_Item2";
            VarName = "ImageDetachMode";
        }
        
    }
}
