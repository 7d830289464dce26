/*
 * Integer-valued ribbon item bound to the HiliteColor variable; changes to its main property
 * trigger no action.
 */
using Autodesk.RasterDesign.Constants;

namespace Autodesk.RasterDesign.Ribbon
{
    public class RDButtonColorCont : RDRibbonItem_ValueInt
    {
        public RDButtonColorCont()
        {
            VarName = "HiliteColor";
        }

        public override void OnMainPropertyChanged()
        {

        }
    }
}
