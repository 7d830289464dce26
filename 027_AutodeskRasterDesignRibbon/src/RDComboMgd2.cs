/*
 * Class with only an empty constructor; it holds no state and does no work.
 */
using Autodesk.RasterDesign.Constants;
using Autodesk.RasterDesign.Ribbon;
using Autodesk.RasterDesign.ApplicationServices;
namespace Autodesk.RasterDesign.Ribbon
{
    public class RDComboMgd2
    {
        public RDComboMgd2()
        {

        }
    }
}
