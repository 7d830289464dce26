// Stand-in for the CAD system: the line weights (hundredths of a millimetre) and the inherited ones.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public enum LineWeight
    {
        ByLineWeightDefault = -3,
        ByBlock = -2,
        ByLayer = -1,
        LineWeight000 = 0,
        LineWeight025 = 25,
        LineWeight050 = 50,
    }
}
