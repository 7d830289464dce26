/*
 * Three-choice radio group that combines two variables into one radio index. Index 0 means the
 * delete-vector prompt is shown, index 1 means no prompt with DeleteVectorOption 0, and index 2
 * means no prompt with option 1. GetVarValueMethod reads both variables into the index, and
 * OnMainPropertyChanged writes the index back into them.
 */
using System;

using Autodesk.RasterDesign.Constants;
using Autodesk.RasterDesign.ApplicationServices;

namespace Autodesk.RasterDesign.Ribbon
{
    public class RDRadioButtonGroup_PromptOption : RDRadioButtonGroup
    {
        
        public RDRadioButtonGroup_PromptOption()
        {
            TitleText = "STR_PromptOptionsCont_Title";
            TitleString0 = "STR_PromptOptionsCont_Item0";
            TitleString1 = "STR_PromptOptionsCont_Item1";
            TitleString2 = "STR_PromptOptionsCont_Item2";
            VarName = "DisplayDeleteVectorPrompt";
            VarName1 = "DeleteVectorOption";
        }

        /// <summary>
        /// The base group registers a listener for VarName when it builds its items. This adds one
        /// for VarName1, so a change to either variable reaches the group.
        /// </summary>
        protected override void OnInit()
        {
            base.OnInit();
            if (!string.IsNullOrEmpty(VarName1))
            {
                AeciRibbonEventManager.addListener(this, VarName1);
            }
        }

        public string VarName1
        {
            get;
            set;
        }

        public override void OnMainPropertyChanged()
        {
            // Index 0 only turns the prompt on and leaves DeleteVectorOption as it was.
            if (VarValueInt == 0)
            {
                SetUIPropertyToRD(VarName, true);
            }
            else
            {
                
                // Example: index 2 writes option 1 and then prompt false. Reading these back gives
                // prompt false and option 1, which maps to index 2 again.
                if (VarValueInt == 1)
                {
                    SetUIPropertyToRD(VarName1, 0);
                }
                else
                {
                    SetUIPropertyToRD(VarName1, 1);
                }
                SetUIPropertyToRD(VarName, false);
            }
        }

        public override void GetVarValueMethod(bool getAll, string inVarName)
        {
            try
            {
                this.IgnoreValueChange = true;
                // The casts need a bool and an int. Any exception, including a failed cast, is
                // swallowed, and the radio keeps its previous index.
                bool displayVectorPrompt = (bool)AeciRibbonDataManager.getValue(VarName);
                int deleteVectorOption = (int)AeciRibbonDataManager.getValue(VarName1);

                int radioIndex = -1;
                if (displayVectorPrompt == true)
                {
                    radioIndex = 0;
                }
                else
                {
                    if (deleteVectorOption == 0)
                    {
                        radioIndex = 1;
                    }
                    else
                    {
                        radioIndex = 2;
                    }
                }

                // The UI is updated only when the computed index differs from the current one.
                if (radioIndex != VarValueInt)
                {
                    VarValueInt = radioIndex;
                    SetUIContFromRDProperty(VarName, VarValueInt);
                }
                this.IgnoreValueChange = false;
            }

            catch (Exception)
            {

            }

        }

    }
}
